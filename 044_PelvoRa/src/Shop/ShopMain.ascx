<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopMain" %>
<h4>베스트 상품</h4>
<asp:DataList id="datlstBestProd" runat="server" RepeatColumns="4" RepeatDirection="Horizontal">
<ItemTemplate><a href='<%# GetLink("쇼핑제품상세") + "&prodId=" + DataBinder.Eval(Container.DataItem, "ID") %>'><img src='/Shop/Images/Products/<%# PelvoRa.Shop.ShopMethods.GetImageSNameByIDataRecord((System.Data.IDataRecord)Container.DataItem) %>' border="0"><br><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Name").ToString()) %></a><br><%# DataBinder.Eval(Container.DataItem, "Price") %>원</ItemTemplate>
</asp:DataList>
<h4>추천 상품</h4>
<asp:DataList id="datlstRecomProd" runat="server" RepeatColumns="3" RepeatDirection="Horizontal">
<ItemTemplate><a href='<%# GetLink("쇼핑제품상세") + "&prodId=" + DataBinder.Eval(Container.DataItem, "ID") %>'><img src='/Shop/Images/Products/<%# PelvoRa.Shop.ShopMethods.GetImageSNameByIDataRecord((System.Data.IDataRecord)Container.DataItem) %>' border="0"><br><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Name").ToString()) %></a><br><%# DataBinder.Eval(Container.DataItem, "Price") %>원</ItemTemplate>
</asp:DataList>
