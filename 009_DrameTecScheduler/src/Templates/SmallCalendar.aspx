<%@ Page Language="C#" AutoEventWireup="true" Inherits="DrameTec.Scheduler.Templates.SmallCalendar" %>
<!DOCTYPE html>
<html>
<head><title>SmallCalendar</title></head>
<body>
<%= EmbededScript %>
</body>
</html>
