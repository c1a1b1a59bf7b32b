<%@ Page Language="C#" Inherits="DayOfDotNet.OrderDetailDataGrid" %>
<html>
<head><title>OrderDetailDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="OrderDataGrid" runat="server" AutoGenerateColumns="false" OnItemDataBound="OrderDataGrid_OnItemDataBound">
	<Columns>
		<asp:BoundColumn HeaderText="Order ID" DataField="OrderID" />
		<asp:TemplateColumn HeaderText="Order Lines" />
	</Columns>
</asp:DataGrid>
</form>
</body>
</html>
