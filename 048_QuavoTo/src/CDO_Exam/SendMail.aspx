<%@ Page language="c#" AutoEventWireup="false" ValidateRequest="false" Inherits="QuavoTo.CDO_Exam.CdoSeneMail" %>
<html>
<body>
<form runat="server">
받는 사람 <asp:TextBox id="txtTo" runat="server" /><br>
보내는 사람 <asp:TextBox id="txtFrom" runat="server" /><br>
제목 <asp:TextBox id="txtSubject" runat="server" /><br>
<asp:RadioButtonList id="rdobtnlstBodyCreationMethod" runat="server">
<asp:ListItem>URL의 페이지로 MHTML 본문 만들기</asp:ListItem>
<asp:ListItem>HTML 본문</asp:ListItem>
</asp:RadioButtonList>
<asp:TextBox id="txtBody" runat="server" TextMode="MultiLine" /><br>
<asp:Button id="btnSend" runat="server" Text="보내기" />
</form>
</body>
</html>
