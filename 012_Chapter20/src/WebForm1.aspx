<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.WebForm1" %>
<html>
<head><title>WebForm1</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Label1" runat="server" Width="200px" Height="50px" BorderWidth="1px">가운데 정렬</asp:Label>
</form>
</body>
</html>
