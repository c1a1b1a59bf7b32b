<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex06.Chap08_Ex06" %>
<html>
<head><title>Chap08_Ex06</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:ImageButton id="ImageButton1" runat="server" ImageUrl="~/blank.gif"></asp:ImageButton><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
