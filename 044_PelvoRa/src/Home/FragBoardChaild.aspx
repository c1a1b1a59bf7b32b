<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.FragBoardChaild" %>
<html>
<head>
<title>PelvoRa</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<table border="0" cellspacing="0" cellpadding="5" width="100%" height="100%">
<tr><td id="tdSubject" runat="server" height="20"></td></tr>
<tr><td id="tdContent" runat="server" valign="top"></td></tr>
</table>
</body>
</html>
