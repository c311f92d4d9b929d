<%@ Page Language="C#" AutoEventWireup="false" Inherits="testgoogleapi" %>
<!DOCTYPE html>
<html>
<head><title>eTimeTrackLite - Google API test</title></head>
<body></body>
</html>
