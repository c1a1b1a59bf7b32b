<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter18.Ex02.Chap18_Ex02" %>
<html>
<head><title>Chap18_Ex02</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Button id="btnWithSchema" runat="server" Text="스키마 사용"></asp:Button>
<asp:Button id="btnNonSchema" runat="server" Text="스키마 사용 않함"></asp:Button>
</form>
</body>
</html>
