<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.ReceptionCheck" %>
<script type="text/javascript">
function __webmailReceptionSetCheckAllBox() {
	var all = true;
	for (var i = 0; i < __WebmailReceptionCheckBoxArr.length; i++)
		if (!__WebmailReceptionCheckBoxArr[i].checked) all = false;
	checkAllBox.checked = all;
}
function __webmailReceptionCheckAll(box) {
	for (var i = 0; i < __WebmailReceptionCheckBoxArr.length; i++)
		__WebmailReceptionCheckBoxArr[i].checked = box.checked;
}
</script>
<h4>수신 확인</h4>
<asp:DataGrid id="datgrdReceptionCheck" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" Width="100%">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="ID" Visible="false" />
<asp:TemplateColumn>
<HeaderTemplate><input type="checkbox" id="chkboxAllReceptionSelect" onclick="__webmailReceptionCheckAll(this)" /></HeaderTemplate>
<ItemTemplate><asp:CheckBox id="chkboxCheck" runat="server" /></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="Subject" HeaderText="제목" />
<asp:BoundColumn DataField="To" HeaderText="받는 사람" />
<asp:BoundColumn DataField="SentDate" HeaderText="보낸 때" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
<asp:BoundColumn DataField="ReceptionDate" HeaderText="읽은 때" DataFormatString="{0:yyyy-MM-dd HH:mm}" />
</Columns>
</asp:DataGrid>
<asp:Button id="btnDelete" runat="server" Text="삭제" />
