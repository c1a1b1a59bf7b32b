<%@ Page Language="C#" Inherits="DayOfDotNet.UltraBasicDataGrid" %>
<html>
<head><title>UltraBasicDataGrid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="BookDataGrid" runat="server" />
</form>
</body>
</html>
