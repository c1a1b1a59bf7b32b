<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.GoAwayMember" %>
<html>
<head><title>강제 탈퇴</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4><asp:Label id="lblName" runat="server" /></h4>
<asp:TextBox id="txtSelfintroduction" runat="server" TextMode="MultiLine" Rows="5" Columns="50" ReadOnly="true" /><br>
<asp:Button id="btnGoAway" runat="server" Text="강제 탈퇴" OnClientClick="return confirm('이 회원을 탈퇴시키겠습니까?');" />
</form>
</body>
</html>
