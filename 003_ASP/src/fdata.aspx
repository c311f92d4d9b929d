<%@ Page Language="C#" AutoEventWireup="false" Inherits="fdata" %>
