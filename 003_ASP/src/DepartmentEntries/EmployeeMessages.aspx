<%@ Page Language="C#" AutoEventWireup="false" Inherits="DepartmentEntries_EmployeeMessages" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Employee messages</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
