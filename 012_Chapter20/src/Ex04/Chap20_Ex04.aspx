<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex04.Chap20_Ex04" %>
<html>
<head><title>Chap20_Ex04</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:RadioButtonList id="RadioButtonList1" runat="server" AutoPostBack="True">
<asp:ListItem Value="1" Selected="True">숫자</asp:ListItem>
<asp:ListItem Value="2">이전/다음</asp:ListItem>
</asp:RadioButtonList>
<asp:DataGrid id="DataGrid1" runat="server" AllowPaging="True" AllowCustomPaging="True">
<PagerStyle Mode="NumericPages"></PagerStyle>
</asp:DataGrid>
</form>
</body>
</html>
