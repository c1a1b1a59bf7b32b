<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.UserJoinInfoModify" %>
<html>
<head><title>가입정보 수정</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4><asp:Label id="lblClubSubject" runat="server" /> 가입정보 수정</h4>
이름: <asp:Label id="lblUserName" runat="server" /><br>
공개할 정보: <asp:CheckBoxList id="chkboxlstOpenInfo" runat="server" RepeatDirection="Horizontal" /><br>
자기 소개<br>
<asp:TextBox id="txtSelfIntroduction" runat="server" TextMode="MultiLine" Rows="5" Columns="50" /><br>
<asp:Button id="btnModify" runat="server" Text="수정" />
</form>
</body>
</html>
