<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter18.Ex04.Chap18_Ex04" %>
<html>
<head><title>Chap18_Ex04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server">
<Columns><asp:ButtonColumn Text="선택" CommandName="Select"></asp:ButtonColumn></Columns>
</asp:DataGrid><br>
<asp:DataGrid id="DataGrid2" runat="server">
<Columns><asp:ButtonColumn Text="선택" CommandName="Select"></asp:ButtonColumn></Columns>
</asp:DataGrid><br>
<asp:DataGrid id="DataGrid3" runat="server"></asp:DataGrid>
</form>
</body>
</html>
