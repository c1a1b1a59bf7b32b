<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopProdDetail" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<script language="javascript">
<!--
// 상품평 쓰기 창을 연다. 그 창은 AddNewReview(글)를 부른다.
function OpenReviewWrite(prodName)
{
	window.open('/Shop/ShopReviewWrite.aspx?prodName=' + encodeURIComponent(prodName), 'ShopReviewWrite', 'width=420,height=320');
}
//-->
</script>
<table border="0" cellpadding="3">
<tr><td rowspan="6" valign="top"><asp:Image id="imgProduct" runat="server" /></td><td colspan="2"><b><asp:Label id="lblName" runat="server" /></b></td></tr>
<tr><td>가격</td><td><asp:Label id="lblPrice" runat="server" />원</td></tr>
<tr><td>무게</td><td><asp:Label id="lblWeight" runat="server" /></td></tr>
<tr><td>보석</td><td><asp:Label id="lblStone" runat="server" /></td></tr>
<tr><td>옵션</td><td><asp:Repeater id="reptOptions" runat="server"><ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Subject") %> <asp:DropDownList id="drpdnOptionDefList" runat="server" /><br></ItemTemplate></asp:Repeater></td></tr>
<tr><td>수량</td><td><asp:DropDownList id="drpdnlstQuantity" runat="server" /> <asp:ImageButton id="imgbtnAddShoppingCart" runat="server" AlternateText="장바구니에 담기" /></td></tr>
</table>
<p><asp:Label id="lblDescription" runat="server" /></p>
<h4>상품평</h4>
<mwl:PagerSkinGrid id="pagskngrdReviews" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="5">
<Columns>
<asp:BoundColumn DataField="UserName" HeaderText="작성자" />
<asp:TemplateColumn HeaderText="상품평"><ItemTemplate><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Comments").ToString()) %></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="RegDate" HeaderText="날짜" DataFormatString="{0:yyyy-MM-dd}" />
</Columns>
</mwl:PagerSkinGrid>
<table><tr><td id="tdReviewPager" runat="server"></td></tr></table>
<asp:HyperLink id="hyplnkWriteReview" runat="server">상품평 쓰기</asp:HyperLink>
<input type="hidden" id="hiddenNewReview" runat="server">
<asp:LinkButton id="lnkbtnWriteReview" runat="server" />
