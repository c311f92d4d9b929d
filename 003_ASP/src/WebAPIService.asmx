<%@ WebService Language="C#" Class="WebAPIService" %>
