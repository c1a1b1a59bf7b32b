<%@ Page Language="C#" AutoEventWireup="true" Inherits="CustomControls.Templates" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.TemplatedControls" Assembly="CustomControls" %>
<html>
<head><title>TemplatedControls</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Events" runat="server" EnableViewState="false" />
<cc:TemplatedControl1 id="TemplatedControl1" runat="server" Message="TemplatedControl1">
<MyTemplate><h3><%# Container.Message %></h3></MyTemplate>
</cc:TemplatedControl1>
<cc:TemplatedControl2 id="TemplatedControl2" runat="server" Message="TemplatedControl2" ItemCount="3">
<ItemTemplate><%# Container.Index %>: <%# Container.Message %><br></ItemTemplate>
<AlternatingTemplate><i><%# Container.Index %>: <%# Container.Message %></i><br></AlternatingTemplate>
</cc:TemplatedControl2>
<cc:TemplatedControl3 id="TemplatedControl3" runat="server">
<ItemTemplate>TemplatedControl3 <%# Container.DataItem %><br></ItemTemplate>
<AlternatingTemplate><i>TemplatedControl3 <%# Container.DataItem %></i><br></AlternatingTemplate>
</cc:TemplatedControl3>
<cc:TemplatedControl4 id="TemplatedControl4" runat="server">
<ItemTemplate>TemplatedControl4 <%# Container.DataItem %><br></ItemTemplate>
<AlternatingTemplate><i>TemplatedControl4 <%# Container.DataItem %></i><br></AlternatingTemplate>
</cc:TemplatedControl4>
<cc:TemplatedControl5 id="TemplatedControl5" runat="server">
<ItemTemplate>TemplatedControl5 <%# Container.DataItem %><br></ItemTemplate>
<AlternatingTemplate><i>TemplatedControl5 <%# Container.DataItem %></i><br></AlternatingTemplate>
</cc:TemplatedControl5>
<cc:TemplatedControl6 id="TemplatedControl6" runat="server" OnItemCommand="TemplatedControl6_ItemCommand" OnItemCreated="TemplatedControl6_ItemCreated" OnItemDataBound="TemplatedControl6_ItemDataBound" OnSelectedIndexChanged="TemplatedControl6_SelectedIndexChanged">
<ItemTemplate>TemplatedControl6 <%# Container.DataItem %> <asp:Button id="Select" runat="server" CommandName="Select" Text="Select" /><br></ItemTemplate>
<AlternatingTemplate><i>TemplatedControl6 <%# Container.DataItem %></i> <asp:Button id="Select" runat="server" CommandName="Select" Text="Select" /><br></AlternatingTemplate>
</cc:TemplatedControl6>
</form>
</body>
</html>
