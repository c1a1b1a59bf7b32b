<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter04.Ex04.Chap04_Ex04" %>
<html>
<head><title>Chap04_Ex04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="lblStack" runat="server"></asp:Label><br>
<asp:Label id="lblQueue" runat="server"></asp:Label>
</form>
</body>
</html>
