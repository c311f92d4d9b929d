<%@ Page Language="C#" AutoEventWireup="false" Inherits="DepartmentEntries_ViewMobileLocationInMaps" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>eTimeTrackLite - Mobile location</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
