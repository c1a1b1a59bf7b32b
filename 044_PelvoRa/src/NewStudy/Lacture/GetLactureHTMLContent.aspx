<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.Lacture.GetLactureHTMLContent" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body><asp:PlaceHolder id="PlaceHolder1" runat="server" /></body>
</html>
