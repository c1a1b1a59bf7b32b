<%@ Page Language="C#" AutoEventWireup="true" Inherits="Example2.WebForm1" %>
<html>
<head><title>WebForm1</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="btnAddRow" runat="server" Text="Add Row"></asp:Button>
<asp:Button id="btnUndo" runat="server" Text="Undo"></asp:Button>
<asp:Button id="btnConfirm" runat="server" Text="Confirm"></asp:Button><br>
<asp:DataGrid id="dgAuthors" runat="server"></asp:DataGrid>
</form>
</body>
</html>
