<%@ Control Language="C#" Inherits="header" %>
<div class="header">
    <strong>eTimeTrackLite</strong>
    <a href="<%= ResolveUrl("~/Main.aspx") %>">Home</a>
    <a href="<%= ResolveUrl("~/LogOut.aspx") %>">Log out</a>
</div>
