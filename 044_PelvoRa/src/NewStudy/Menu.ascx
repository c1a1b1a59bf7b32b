<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.Menu" %>
<table border="0" cellspacing="0" cellpadding="2">
<tr><td><a href='<%# GetLink("강좌메인") %>'>강좌 홈</a></td></tr>
<tr><td><a href='<%# GetLink("강좌게시판_목록") + "&firstAcc=true" %>'>강좌 게시판</a></td></tr>
<tr><td><a href='<%# GetLink("자료실리스트") %>'>자료실</a></td></tr>
<tr><td><asp:ImageButton id="imgbtnLogout" runat="server" ImageUrl="/NewStudy/images/logout.gif" AlternateText="로그아웃" /></td></tr>
</table>
