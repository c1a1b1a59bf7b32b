<%@ Page Language="C#" Inherits="DayOfDotNet.CustomerOrderDataGrid" %>
<html>
<head><title>CustomerOrderDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="CustomerDataGrid" runat="server" AutoGenerateColumns="false" OnItemDataBound="CustomerDataGrid_OnItemDataBound">
	<Columns>
		<asp:BoundColumn HeaderText="Customer ID" DataField="CustomerID" />
		<asp:HyperLinkColumn HeaderText="Company" DataTextField="CompanyName" DataNavigateUrlField="CustomerID"
			DataNavigateUrlFormatString="OrderDetailDataGrid.aspx?customerid={0}" />
		<asp:BoundColumn HeaderText="Contact" DataField="ContactName" />
		<asp:TemplateColumn HeaderText="Orders" />
	</Columns>
</asp:DataGrid>
</form>
</body>
</html>
