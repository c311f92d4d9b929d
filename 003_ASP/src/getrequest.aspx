<%@ Page Language="C#" AutoEventWireup="false" Inherits="getrequest" %>
