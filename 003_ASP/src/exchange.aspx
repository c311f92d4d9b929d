<%@ Page Language="C#" AutoEventWireup="false" Inherits="exchange" %>
