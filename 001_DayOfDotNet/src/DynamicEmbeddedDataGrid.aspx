<%@ Page Language="C#" Inherits="DayOfDotNet.DynamicEmbeddedDataGrid" %>
<html>
<head><title>DynamicEmbeddedDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="BookDataGrid" runat="server" AutoGenerateColumns="false" OnItemDataBound="BookDataGrid_OnItemDataBound">
	<Columns>
		<asp:BoundColumn HeaderText="ISBN" DataField="ISBN" />
		<asp:HyperLinkColumn HeaderText="Title" DataTextField="Title" DataNavigateUrlField="ISBN"
			DataNavigateUrlFormatString="DynamicEmbeddedDataGrid.aspx?isbn={0}" />
		<asp:BoundColumn HeaderText="Publisher" DataField="Publisher" />
		<asp:TemplateColumn HeaderText="Authors" />
	</Columns>
</asp:DataGrid>
</form>
</body>
</html>
