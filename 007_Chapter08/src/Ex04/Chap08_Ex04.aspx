<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex04.Chap08_Ex04" %>
<html>
<head><title>Chap08_Ex04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:TextBox id="TextBox1" runat="server"></asp:TextBox>
<asp:Button id="Button1" runat="server" Text="Button"></asp:Button><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
