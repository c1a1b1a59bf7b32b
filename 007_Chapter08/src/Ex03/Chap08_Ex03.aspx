<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex03.Chap08_Ex03" %>
<html>
<head><title>Chap08_Ex03</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:TextBox id="TextBox1" runat="server"></asp:TextBox>
<asp:Button id="Button1" runat="server" Text="Button"></asp:Button><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
