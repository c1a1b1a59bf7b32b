<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex06.Chap19_Ex06" %>
<html>
<head><title>Chap19_Ex06</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Table id="Table1" runat="server"></asp:Table>
</form>
</body>
</html>
