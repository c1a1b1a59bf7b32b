<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex10.Chap19_Ex10" %>
<html>
<head><title>Chap20_Ex10</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="Button1" runat="server" Text="PostBack"></asp:Button>
<asp:Button id="Button2" runat="server" Text="DataBind"></asp:Button>
<asp:DataGrid id="DataGrid1" runat="server"></asp:DataGrid>
</form>
</body>
</html>
