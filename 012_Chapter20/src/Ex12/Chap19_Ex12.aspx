<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex12.Chap19_Ex12" %>
<html>
<head><title>Chap19_Ex12</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:RadioButtonList id="RadioButtonList1" runat="server">
<asp:ListItem Value="1" Selected="True">가로</asp:ListItem>
<asp:ListItem Value="2">세로</asp:ListItem>
<asp:ListItem Value="3">코드</asp:ListItem>
</asp:RadioButtonList>
필드 수 <asp:DropDownList id="DropDownList1" runat="server">
<asp:ListItem Value="1">1</asp:ListItem>
<asp:ListItem Value="2">2</asp:ListItem>
<asp:ListItem Value="3">3</asp:ListItem>
<asp:ListItem Value="4" Selected="True">4</asp:ListItem>
</asp:DropDownList>
<asp:Button id="Button1" runat="server" Text="적용"></asp:Button>
<asp:DataGrid id="DataGrid1" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="title" HeaderText="제목"></asp:BoundColumn>
<asp:TemplateColumn></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
