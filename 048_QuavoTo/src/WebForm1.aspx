<%@ Page language="c#" AutoEventWireup="false" Inherits="QuavoTo.WebForm1" %>
<html>
<body>
<form runat="server">
<asp:PlaceHolder id="PlaceHolder1" runat="server" />
</form>
</body>
</html>
