<%@ Page language="c#" AutoEventWireup="false" Inherits="QuavoTo.WebForm1" %>
<html>
<body>
<asp:PlaceHolder id="PlaceHolder1" runat="server" />
</body>
</html>
