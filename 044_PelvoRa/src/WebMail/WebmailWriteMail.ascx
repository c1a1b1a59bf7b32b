<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.WebmailWriteMail" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<script type="text/javascript">
function AttachFileUploadCheck() {
	if (fileAttach.value == "") {
		alert("업로드할 파일을 선택하세요.");
		if (window.event) window.event.returnValue = false;
	}
}
</script>
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
<table border="0" cellspacing="0" cellpadding="3" width="100%">
<tr><td>받는 사람</td><td><asp:TextBox id="txtTo" runat="server" Columns="50" />
	<asp:DropDownList id="drpdnlstAddrBookTo" runat="server" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtTo" ErrorMessage="받는 사람을 넣어 주세요" Display="None" /></td></tr>
<tr><td>참조</td><td><asp:TextBox id="txtCC" runat="server" Columns="50" />
	<asp:DropDownList id="drpdnlstAddrBookCc" runat="server" /></td></tr>
<tr><td>숨은 참조</td><td><asp:TextBox id="txtBcc" runat="server" Columns="50" />
	<asp:DropDownList id="drpdnlstAddrBookBcc" runat="server" /></td></tr>
<tr><td>제목</td><td><asp:TextBox id="txtSubject" runat="server" Columns="60" MaxLength="200" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtSubject" ErrorMessage="제목을 넣어 주세요" Display="None" /></td></tr>
<tr><td>형식</td><td><asp:RadioButtonList id="rdobtnlstFromat" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Value="0" Selected="true">텍스트</asp:ListItem>
	<asp:ListItem Value="1">HTML</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>내용</td><td><asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Columns="60" Rows="15" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="txtMessage" ErrorMessage="내용을 넣어 주세요" Display="None" /></td></tr>
<tr><td>아바타</td><td><asp:CheckBox id="chkboxUseAvatar" runat="server" Text="아바타 넣기" />
	<asp:RadioButtonList id="rdobtnlstAvatarExp" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>첨부 파일</td><td><input type="file" id="fileAttach" runat="server" />
	<asp:Button id="btnFileAttach" runat="server" Text="붙이기" CausesValidation="false" />
	<asp:Button id="btnFileDelete" runat="server" Text="빼기" CausesValidation="false" /><br />
	<asp:ListBox id="lstboxAttached" runat="server" Rows="5">
		<asp:ListItem Value="00">첨부한 파일</asp:ListItem>
	</asp:ListBox><br />
	올린 크기 <asp:Label id="lblUploadedSize" runat="server">0</asp:Label>KB</td></tr>
<tr><td></td><td><asp:CheckBox id="chkboxSaveSentBox" runat="server" Text="보낸 편지함에 저장" /></td></tr>
</table>
<asp:Button id="btnSend" runat="server" Text="보내기" />
