<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopLeftMenu" %>
<script language="JavaScript">
<!--
var topCategoryMenuCount = 0;
// 누른 분류의 하위 분류만 보인다.
function ShowCategoryIndex(no)
{
	for (var i = 1; i <= topCategoryMenuCount; i++)
		document.getElementById('categoryIndex' + i).style.display = (i == no) ? '' : 'none';
}
//-->
</script>
<asp:Repeater id="reptTop" runat="server">
<ItemTemplate><div><a href="javascript:ShowCategoryIndex(<%# DataBinder.Eval(Container.DataItem, "No") %>)"><b><%# DataBinder.Eval(Container.DataItem, "Name") %></b></a></div>
<div id='categoryIndex<%# DataBinder.Eval(Container.DataItem, "No") %>'>
<asp:Repeater id="reptCategoryIndex" runat="server">
<ItemTemplate>&nbsp;&nbsp;<a href='<%# GetProdListLink((int)DataBinder.Eval(Container.DataItem, "ID")) %>'><%# DataBinder.Eval(Container.DataItem, "Name") %></a><br></ItemTemplate>
</asp:Repeater>
</div></ItemTemplate>
</asp:Repeater>
