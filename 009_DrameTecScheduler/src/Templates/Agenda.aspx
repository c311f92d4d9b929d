<%@ Page Language="C#" AutoEventWireup="true" Inherits="DrameTec.Scheduler.Templates.Agenda" %>
<!DOCTYPE html>
<html>
<head><title>Agenda</title></head>
<body>
<%= EmbededScript %>
</body>
</html>
