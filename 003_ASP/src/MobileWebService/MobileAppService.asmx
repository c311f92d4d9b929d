<%@ WebService Language="C#" Class="MobileWebService.MobileAppService" %>
