<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter04.Ex02.Chap04_Ex02" %>
<html>
<head><title>Chap04_Ex02</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
