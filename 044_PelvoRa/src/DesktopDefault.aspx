<%@ Page Language="C#" AutoEventWireup="true" Inherits="PelvoRa.DesktopDefault" %>
<html>
<head>
<title>PelvoRa</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<asp:PlaceHolder id="PagePlaceHolder" runat="server" />
</form>
</body>
</html>
