<%@ Page Language="C#" AutoEventWireup="false" Inherits="cdata" %>
