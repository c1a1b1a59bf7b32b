<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.DownloadList" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<%@ Register TagPrefix="dnb" TagName="Content" Src="Content.ascx" %>
찾은 자료 <asp:Label id="lblSearchedCount" runat="server" />개
<asp:DropDownList id="drpdnlstPagePerCount" runat="server" AutoPostBack="true">
	<asp:ListItem Value="5">5개씩</asp:ListItem>
	<asp:ListItem Value="10">10개씩</asp:ListItem>
	<asp:ListItem Value="20">20개씩</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList id="drpdnlstPage" runat="server" AutoPostBack="true" /> 쪽
<asp:PlaceHolder id="plhdlPager" runat="server" />
<mwl:PagerSkinGrid id="DownloadGrid" runat="server" AllowPaging="true" AllowCustomPaging="true" PageSize="5"
	AutoGenerateColumns="false" ShowHeader="false" Width="100%">
	<PagerStyle Mode="NumericPages" />
	<Columns>
		<asp:TemplateColumn><ItemTemplate><dnb:Content id="ContentItem" runat="server" content='<%# Container.DataItem %>' ReturnParams='<%# _curentParams %>' /></ItemTemplate></asp:TemplateColumn>
	</Columns>
</mwl:PagerSkinGrid>
<asp:DataList id="DownloadContent" runat="server" />
<asp:DropDownList id="drpdnlstCategory" runat="server" />
<asp:DropDownList id="drpdnlstSort" runat="server">
	<asp:ListItem Value="dnRegDate DESC">최근 자료순</asp:ListItem>
	<asp:ListItem Value="dnDownloadCount DESC">내려받기순</asp:ListItem>
	<asp:ListItem Value="dnRating DESC">평점순</asp:ListItem>
	<asp:ListItem Value="dnSubject">제목순</asp:ListItem>
</asp:DropDownList>
<asp:TextBox id="txtSearchWord" runat="server" />
<asp:Button id="btnSearch" runat="server" Text="찾기" />
<asp:HyperLink id="hyplnkUpload" runat="server" Text="자료 올리기" />
