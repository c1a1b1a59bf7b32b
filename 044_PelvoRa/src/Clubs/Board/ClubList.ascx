<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.ClubList" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<asp:Panel id="pnlHeader" runat="server" />
<mwl:PagerSkinGrid id="ClubGrid" runat="server" AllowPaging="true" AllowCustomPaging="true" PageSize="10"
	AutoGenerateColumns="false" Width="100%">
	<PagerStyle Mode="NumericPages" />
	<Columns>
		<asp:BoundColumn DataField="PID" Visible="false" />
		<asp:BoundColumn DataField="MID" Visible="false" />
		<asp:TemplateColumn><ItemTemplate><asp:CheckBox id="RowCheckbox" runat="server" /></ItemTemplate></asp:TemplateColumn>
		<asp:BoundColumn DataField="No" HeaderText="번호" />
		<asp:TemplateColumn HeaderText="제목"><ItemTemplate><asp:Label id="Space" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Space") %>' /><a href='<%# GetTarget(((DataGridItem)Container).Cells) %>'><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
			<asp:Image id="NewImage" runat="server" ImageUrl="/NewStudy/images/new.gif" AlternateText="new" Visible='<%# DataBinder.Eval(Container.DataItem, "IsNew") %>' />
			<asp:Image id="Image1" runat="server" ImageUrl="/NewStudy/images/file.gif" AlternateText="file" Visible='<%# DataBinder.Eval(Container.DataItem, "FileCount") %>' /></ItemTemplate></asp:TemplateColumn>
		<asp:BoundColumn DataField="Writer" HeaderText="글쓴이" />
		<asp:BoundColumn DataField="RegDate" HeaderText="날짜" />
		<asp:BoundColumn DataField="Viewed" HeaderText="조회" />
	</Columns>
</mwl:PagerSkinGrid>
<input type="hidden" id="ClubParams" runat="server" />
<input type="button" value="선택한 글 보기" onclick="MakeClubContentParam()" />
<input type="button" id="btnWriteNew" runat="server" value="글쓰기" />
<asp:HyperLink id="hyplnkEdit" runat="server" />
<br />
<asp:RadioButtonList id="rdobtnlstSearchType" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Value="Subject" Selected="true">제목</asp:ListItem>
	<asp:ListItem Value="Writer">글쓴이</asp:ListItem>
	<asp:ListItem Value="Content">내용</asp:ListItem>
</asp:RadioButtonList>
<input type="text" id="txtSearch" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtSearch" ErrorMessage="검색어를 넣어 주세요">*</asp:RequiredFieldValidator>
<asp:Button id="btnSearch" runat="server" Text="검색" />
<asp:Button id="btnPrevSearch" runat="server" Text="이전 검색" CausesValidation="false" />
<div id="dSqlCondition" style="position:absolute; visibility:hidden"><asp:Label id="lblSqlConditions" runat="server" /></div>
