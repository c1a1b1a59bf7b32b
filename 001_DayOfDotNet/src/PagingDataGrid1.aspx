<%@ Page Language="C#" Inherits="DayOfDotNet.PagingDataGrid1" %>
<html>
<head><title>PagingDataGrid1</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server" AllowPaging="true" PageSize="2" AllowSorting="true"
	OnPageIndexChanged="DataGrid_PageIndexChanged" OnSortCommand="SortCommand_OnClick">
	<PagerStyle Mode="NumericPages" />
</asp:DataGrid>
</form>
</body>
</html>
