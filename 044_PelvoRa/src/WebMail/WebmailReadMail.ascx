<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.WebmailReadMail" %>
<script type="text/javascript">
function __webmailSetCheckAllBox() {
	var all = true;
	for (var i = 0; i < __WebmailReadListCheckBoxArr.length; i++)
		if (!__WebmailReadListCheckBoxArr[i].checked) all = false;
	document.getElementById("chkboxAllMailSelect").checked = all;
}
function __webmailCheckAll(box) {
	for (var i = 0; i < __WebmailReadListCheckBoxArr.length; i++)
		__WebmailReadListCheckBoxArr[i].checked = box.checked;
}
</script>
<asp:PlaceHolder id="placehdrMailList" runat="server">
<h4><asp:Label id="lblMailBoxType1" runat="server" /></h4>
<asp:DataGrid id="datgrdMailList" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" PageSize="10" Width="100%">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="ID" Visible="false" />
<asp:TemplateColumn>
<HeaderTemplate><input type="checkbox" id="chkboxAllMailSelect" onclick="__webmailCheckAll(this)" /></HeaderTemplate>
<ItemTemplate><asp:CheckBox id="chkboxCheck" runat="server" /></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="No" HeaderText="번호" />
<asp:TemplateColumn>
<ItemTemplate><img src="/WebMail/images/<%# DataBinder.Eval(Container.DataItem, "FileAttach") %>" alt="" /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="제목">
<ItemTemplate><asp:LinkButton id="lnkbtnSubject" runat="server" CommandName="ViewContent" Text='<%# DataBinder.Eval(Container.DataItem, "Subject") %>' /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="보낸 사람">
<ItemTemplate><a href="<%# GetWriteMailLink(Container.DataItem) %>" title="<%# DataBinder.Eval(Container.DataItem, "FromAddress") %>"><%# DataBinder.Eval(Container.DataItem, "From") %></a></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="MailSize" HeaderText="크기(KB)" />
<asp:BoundColumn DataField="RegDate" HeaderText="날짜" />
</Columns>
</asp:DataGrid>
<asp:Button id="btnToWastebasket" runat="server" Text="휴지통으로" />
<asp:Button id="btnDeleteAll" runat="server" Text="삭제" />
<asp:Button id="btnDeleteWastebasket" runat="server" Text="휴지통 비우기" Visible="false" />
</asp:PlaceHolder>
<asp:PlaceHolder id="placehdrMailContent" runat="server" Visible="false">
<h4><asp:Label id="lblMailBoxType2" runat="server" /></h4>
<table border="0" cellspacing="0" cellpadding="3" width="100%">
<tr><td>제목</td><td><asp:Label id="lblSubject" runat="server" /></td></tr>
<tr><td>보낸 사람</td><td><asp:HyperLink id="hyplnkFrom" runat="server" /> <asp:HyperLink id="hyplnkAddAddressBook" runat="server">주소록에 추가</asp:HyperLink></td></tr>
<tr><td>받는 사람</td><td><asp:Label id="lblTo" runat="server" /></td></tr>
<tr><td>날짜</td><td><asp:Label id="lblRegDate" runat="server" /></td></tr>
<tr><td>첨부 파일</td><td><asp:Repeater id="repeatFiles" runat="server">
<ItemTemplate><a href="<%# DataBinder.Eval(Container.DataItem, "FileLink") %>"><%# DataBinder.Eval(Container.DataItem, "FileName") %></a> (<%# DataBinder.Eval(Container.DataItem, "FileSize") %>KB)<br /></ItemTemplate>
</asp:Repeater></td></tr>
<tr><td colspan="2"><asp:Label id="lblContent" runat="server" /></td></tr>
</table>
<input type="button" id="btnReplyMail" runat="server" value="답장" />
<input type="button" id="btnDeleteMail" runat="server" value="삭제" />
<asp:Button id="btnToRecivedBoxMail" runat="server" Text="받은 편지함으로" />
<asp:LinkButton id="lnkbtnToMailList" runat="server">목록으로</asp:LinkButton>
</asp:PlaceHolder>
