<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex04.Chap19_Ex04" %>
<html>
<head><title>Chap19_Ex04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:ListBox id="ListBox1" runat="server" SelectionMode="Multiple"></asp:ListBox><br>
<asp:CheckBoxList id="CheckBoxList1" runat="server"></asp:CheckBoxList><br>
<asp:Button id="Button1" runat="server" Text="저장"></asp:Button>
</form>
</body>
</html>
