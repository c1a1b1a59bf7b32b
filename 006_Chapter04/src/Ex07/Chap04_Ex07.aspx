<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter04.Ex07.Chap04_Ex07" %>
<html>
<head><title>Chap04_Ex07</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:PlaceHolder id="PlaceHolder1" runat="server"></asp:PlaceHolder>
</form>
</body>
</html>
