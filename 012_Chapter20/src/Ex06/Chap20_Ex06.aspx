<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex06.Chap19_Ex06" %>
<html>
<head><title>Chap20_Ex06</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server" AutoGenerateColumns="False" ShowFooter="True">
<Columns>
<asp:TemplateColumn>
<ItemTemplate><asp:CheckBox id="chkboxSelect" runat="server"></asp:CheckBox></ItemTemplate>
<FooterTemplate><asp:Button id="btnCheckSelected" runat="server" CommandName="CheckSelected" Text="선택 행 보기"></asp:Button></FooterTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="id" HeaderText="ID"></asp:BoundColumn>
<asp:BoundColumn DataField="title" HeaderText="제목"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="저자">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "author") %></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
