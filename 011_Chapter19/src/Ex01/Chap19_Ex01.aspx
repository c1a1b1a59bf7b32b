<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex01.Chap19_Ex01" %>
<html>
<head><title>Chap19_Ex01</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:TextBox id="TextBox1" runat="server" Text="<%# publicVariable %>"></asp:TextBox><br>
<asp:Label id="Label1" runat="server" Text="<%# PublicProperty %>"></asp:Label><br>
<asp:Label id="Label2" runat="server" Text="<%# GetString() %>"></asp:Label><br>
<asp:Button id="Button1" runat="server" Text="DataBind"></asp:Button>
<asp:Button id="Button2" runat="server" Text="PostBack"></asp:Button>
</form>
</body>
</html>
