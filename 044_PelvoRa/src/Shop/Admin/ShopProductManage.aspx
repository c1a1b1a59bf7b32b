<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.Admin.ShopProductManage" %>
<html>
<head><title>제품 관리</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4>제품 관리</h4>
<asp:DropDownList id="drpdnlstTopCategory" runat="server" AutoPostBack="true" />
<asp:DropDownList id="drpdnlstIndexCategory" runat="server" AutoPostBack="true" />
<asp:HyperLink id="hyplnkNewWrite" runat="server" Enabled="false">새 제품</asp:HyperLink>
<asp:DataGrid id="datgrdProdList" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="5" DataKeyField="ID" CellPadding="3">
<Columns>
<asp:TemplateColumn HeaderText="제품">
<ItemTemplate><img src='/Shop/Images/Products/<%# GetImageName((System.Data.DataRowView)Container.DataItem) %>'> <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Name").ToString()) %> <%# DataBinder.Eval(Container.DataItem, "Price") %>원 (할인 <%# DataBinder.Eval(Container.DataItem, "DiscountPercent") %>%)</ItemTemplate>
<EditItemTemplate><asp:Label id="lblProdID" runat="server" Visible="false" />
이름 <asp:TextBox id="txtName" runat="server" MaxLength="40" /><br>
가격 <asp:TextBox id="txtPrice" runat="server" Columns="10" />원 할인율 <asp:TextBox id="txtDCPercent" runat="server" Columns="3" />% <asp:CheckBox id="chkboxAbsence" runat="server" Text="품절" /><br>
무게 <asp:TextBox id="txtWeight" runat="server" Columns="5" /> 보석 <asp:TextBox id="txtStone" runat="server" MaxLength="50" /> 브랜드 <asp:DropDownList id="drpdnlstBrand" runat="server" /><br>
설명<br><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /><br>
이미지(JPEG) 작은 <input type="file" id="fileImageS" runat="server"> 중간 <input type="file" id="fileImageM" runat="server"> 큰 <input type="file" id="fileImageL" runat="server"></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn EditText="수정" UpdateText="저장" CancelText="취소" />
<asp:ButtonColumn CommandName="Delete" Text="삭제" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
