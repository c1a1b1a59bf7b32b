<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex05.Chap19_Ex05" %>
<html>
<head><title>Chap20_Ex05</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server" AllowSorting="True"></asp:DataGrid>
</form>
</body>
</html>
