<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.WebForm2" %>
<html>
<head><title>Ex99</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:ImageButton id="ImageButton1" runat="server" ImageUrl="~/blank.gif"></asp:ImageButton><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
