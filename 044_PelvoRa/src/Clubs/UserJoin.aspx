<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.UserJoin" %>
<html>
<head><title>클럽 가입</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4><asp:Label id="lblClubSubject" runat="server" /> 가입</h4>
이름: <asp:Label id="lblUserName" runat="server" /><br>
공개할 정보: <asp:CheckBoxList id="chkboxlstOpenInfo" runat="server" RepeatDirection="Horizontal" /><br>
자기 소개<br>
<asp:TextBox id="txtSelfIntroduction" runat="server" TextMode="MultiLine" Rows="5" Columns="50" /><br>
<asp:Button id="btnJoin" runat="server" Text="가입" />
</form>
</body>
</html>
