<%@ Page Language="C#" %>
<!DOCTYPE html>
<html>
<head><title>eTimeTrackLite - BlockUnBlockUsersFromDevice</title></head>
<body>
    <h1>eTimeTrackLite</h1>
    <p><a href="../LogOut.aspx">Log out</a></p>
</body>
</html>
