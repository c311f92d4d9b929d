<%@ Page Language="C#" AutoEventWireup="true" Inherits="DrameTec.Scheduler.Templates.Days" %>
<!DOCTYPE html>
<html>
<head><title>Days</title></head>
<body>
<%= EmbededScript %>
</body>
</html>
