<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter02.Ex04.Char02_04" %>
<html>
<head><title>chap02_04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server">Label1</asp:Label><br>
<asp:Label id="Label2" runat="server"></asp:Label>
</form>
</body>
</html>
