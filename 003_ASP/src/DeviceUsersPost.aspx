<%@ Page Language="C#" AutoEventWireup="false" Inherits="DeviceUsersPost" %>
