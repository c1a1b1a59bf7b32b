<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopProdList" %>
<asp:DataList id="datlstProducts" runat="server" RepeatColumns="4" RepeatDirection="Horizontal">
<ItemTemplate><a href='<%# GetLink("쇼핑제품상세") + "&prodId=" + DataBinder.Eval(Container.DataItem, "ID") %>'><img src='/Shop/Images/Products/<%# PelvoRa.Shop.ShopMethods.GetImageSNameByDataRowView((System.Data.DataRowView)Container.DataItem) %>' border="0"><br><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Name").ToString()) %></a><br><%# DataBinder.Eval(Container.DataItem, "Price") %>원<%# (bool)DataBinder.Eval(Container.DataItem, "Absence") ? " (품절)" : "" %></ItemTemplate>
</asp:DataList>
<table width="100%"><tr><td id="tdPager" runat="server" align="center"></td></tr></table>
