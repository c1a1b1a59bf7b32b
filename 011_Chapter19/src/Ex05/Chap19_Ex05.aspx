<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex05.Chap19_Ex05" %>
<html>
<head><title>Chap19_Ex05</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Repeater id="Repeater1" runat="server">
<ItemTemplate><asp:HyperLink id="hyplnkId" runat="server" NavigateUrl='<%# "?id=" + DataBinder.Eval(Container.DataItem, "id") %>' Text='<%# DataBinder.Eval(Container.DataItem, "item") %>'></asp:HyperLink><br></ItemTemplate>
</asp:Repeater>
</form>
</body>
</html>
