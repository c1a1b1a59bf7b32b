<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.GetClubHTMLContent" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body><asp:Label id="lblContent" runat="server" /></body>
</html>
