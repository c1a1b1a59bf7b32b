<%@ Page Language="C#" Inherits="DayOfDotNet.SortingDataGrid1" %>
<html>
<head><title>SortingDataGrid1</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server" AllowSorting="true" OnSortCommand="SortCommand_OnClick" />
</form>
</body>
</html>
