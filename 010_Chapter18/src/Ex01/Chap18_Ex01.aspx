<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter18.Ex01.Chap18_Ex01" %>
<html>
<head><title>Chap18_Ex01</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="btnEx01" runat="server" Text="SqlClient"></asp:Button>
<asp:Button id="btnEx02" runat="server" Text="OLE DB"></asp:Button><br>
<asp:DataGrid id="DataGrid1" runat="server"></asp:DataGrid>
</form>
</body>
</html>
