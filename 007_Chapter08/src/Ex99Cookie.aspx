<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.WebForm3" %>
<html>
<head><title>Ex99Cookie</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="Button1" runat="server" Text="Button"></asp:Button>
</form>
</body>
</html>
