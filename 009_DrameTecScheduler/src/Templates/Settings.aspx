<%@ Page Language="C#" AutoEventWireup="true" Inherits="DrameTec.Scheduler.Templates.Settings" %>
<!DOCTYPE html>
<html>
<head><title>Settings</title></head>
<body>
<%= EmbededScript %>
</body>
</html>
