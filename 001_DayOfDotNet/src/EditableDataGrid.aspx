<%@ Page Language="C#" Inherits="DayOfDotNet.EditableDataGrid" %>
<html>
<head><title>EditableDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="BookDataGrid" runat="server" AutoGenerateColumns="false"
	OnEditCommand="DataGrid_OnEditCommand" OnCancelCommand="DataGrid_OnCancelCommand" OnUpdateCommand="DataGrid_OnUpdateCommand">
	<Columns>
		<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
		<asp:BoundColumn HeaderText="ISBN" DataField="ISBN" ReadOnly="true" />
		<asp:BoundColumn HeaderText="Title" DataField="Title" />
		<asp:TemplateColumn HeaderText="Details">
			<ItemTemplate>
				<%# DataBinder.Eval(Container.DataItem, "Publisher") %>,
				<%# DataBinder.Eval(Container.DataItem, "ReleaseDate", "{0:d}") %>,
				<%# DataBinder.Eval(Container.DataItem, "Price", "{0:0.00}") %><br>
				<%# DataBinder.Eval(Container.DataItem, "Description") %><br>
				<a href='<%# DataBinder.Eval(Container.DataItem, "AmazonLink") %>'><%# DataBinder.Eval(Container.DataItem, "AmazonLink") %></a>
			</ItemTemplate>
			<EditItemTemplate>
				<asp:DropDownList id="Publishers" runat="server" DataSource='<%# GetPublisherList() %>' DataTextField="Name" DataValueField="PublisherID"
					SelectedIndex='<%# GetSelectedPublisher((string)DataBinder.Eval(Container.DataItem, "Publisher")) %>' /><br>
				<asp:Calendar id="ReleaseDate" runat="server" SelectedDate='<%# DataBinder.Eval(Container.DataItem, "ReleaseDate") %>'
					VisibleDate='<%# DataBinder.Eval(Container.DataItem, "ReleaseDate") %>' />
				<asp:TextBox id="Price" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Price", "{0:0.00}") %>' /><br>
				<asp:TextBox id="Description" runat="server" TextMode="MultiLine" Text='<%# DataBinder.Eval(Container.DataItem, "Description") %>' /><br>
				<asp:TextBox id="AmazonLink" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "AmazonLink") %>' />
			</EditItemTemplate>
		</asp:TemplateColumn>
	</Columns>
</asp:DataGrid>
</form>
</body>
</html>
