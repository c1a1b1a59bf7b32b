<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter04.Ex05.Chap04_Ex05" %>
<html>
<head><title>Chap04_Ex05</title></head>
<body>
<form id="Form1" method="post" runat="server">
정규식 : <asp:TextBox id="txtExpr" runat="server"></asp:TextBox>
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtExpr" ErrorMessage="정규식을 입력하세요."></asp:RequiredFieldValidator><br>
문자열 : <asp:TextBox id="txtString" runat="server"></asp:TextBox>
<asp:Button id="Button1" runat="server" Text="검사"></asp:Button><br>
<asp:Label id="Label1" runat="server"></asp:Label>
</form>
</body>
</html>
