<%@ Page Language="C#" Inherits="DayOfDotNet.BasicDataGrid" %>
<html>
<head><title>BasicDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="BookDataGrid" runat="server" CellPadding="4" BorderWidth="1" Font-Name="Verdana" Font-Size="XX-Small">
	<HeaderStyle Font-Bold="True" BackColor="Black" ForeColor="White" />
	<AlternatingItemStyle BackColor="LightGray" />
</asp:DataGrid>
</form>
</body>
</html>
