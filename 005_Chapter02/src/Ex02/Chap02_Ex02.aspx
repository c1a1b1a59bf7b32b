<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter02.Ex02.Chap02_Ex02" %>
<html>
<head><title>Chap02_Ex02</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server">Label1</asp:Label><br>
<asp:Label id="Label2" runat="server"></asp:Label>
</form>
</body>
</html>
