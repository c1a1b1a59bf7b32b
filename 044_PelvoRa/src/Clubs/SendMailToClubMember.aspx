<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.SendMailToClubMember" %>
<html>
<head><title>회원 전체 메일</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script type="text/javascript">
function AttachFileUploadCheck() {
	if (fileAttach.value == '') { alert('첨부할 파일을 고르세요.'); event.returnValue = false; return false; }
	return true;
}
</script>
</head>
<body>
<form enctype="multipart/form-data" runat="server">
<h4>회원 전체에게 메일 보내기</h4>
제목 <asp:TextBox id="txtSubject" runat="server" Columns="50" /><br>
<asp:RadioButtonList id="rdobtnlstFromat" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Selected="True">텍스트</asp:ListItem>
<asp:ListItem Value="1">HTML</asp:ListItem>
</asp:RadioButtonList>
<asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Rows="10" Columns="60" /><br>
첨부 (<asp:Label id="lblUploadedSize" runat="server">0</asp:Label> KB)<br>
<asp:ListBox id="lstboxAttached" runat="server" Rows="4">
<asp:ListItem Value="0">-- 첨부 파일 --</asp:ListItem>
</asp:ListBox>
<asp:Button id="btnFileDelete" runat="server" Text="빼기" /><br>
<input type="file" id="fileAttach" runat="server" />
<asp:Button id="btnFileAttach" runat="server" Text="첨부" /><br>
<asp:CheckBox id="chkboxUseAvatar" runat="server" Text="아바타 넣기" />
<asp:RadioButtonList id="rdobtnlstAvatarExp" runat="server" RepeatDirection="Horizontal" /><br>
<asp:Button id="btnSend" runat="server" Text="보내기" />
</form>
</body>
</html>
