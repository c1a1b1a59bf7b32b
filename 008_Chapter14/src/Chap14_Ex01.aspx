<%@ Page Language="C#" Inherits="Chapter14.Ex01.Chap14_Ex01" AutoEventWireup="false" %>
<html>
<body>
<form runat="server">
<asp:Button id="Button1" runat="server" Text="Button1" />
</form>
</body>
</html>
