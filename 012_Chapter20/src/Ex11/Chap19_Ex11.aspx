<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex11.Chap19_Ex11" %>
<html>
<head><title>Chap19_Ex11</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="datgrdParent" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="title" HeaderText="제목"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="주문">
<ItemTemplate><asp:DataGrid id="datgrdChild" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:ButtonColumn Text="선택" CommandName="Select"></asp:ButtonColumn>
<asp:BoundColumn DataField="id" HeaderText="ID"></asp:BoundColumn>
<asp:BoundColumn DataField="prodId" HeaderText="상품 ID"></asp:BoundColumn>
<asp:BoundColumn DataField="purchaseDate" HeaderText="구입일"></asp:BoundColumn>
</Columns>
</asp:DataGrid></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
