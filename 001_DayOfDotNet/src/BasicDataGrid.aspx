<%@ Page Language="C#" Inherits="DayOfDotNet.BasicDataGrid" %>
<html>
<head><title>BasicDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="BookDataGrid" runat="server" />
</form>
</body>
</html>
