<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex05.Chap08_Ex05" %>
<html>
<head><title>Chap08_Ex05</title></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<input id="File1" type="file" runat="server"><br>
<input id="File2" type="file" runat="server"><br>
<asp:Button id="Button1" runat="server" Text="업로드"></asp:Button><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
