<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.LoginBox" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<asp:PlaceHolder id="NotLoginedHolder" runat="server">
<table border="0" cellspacing="0" cellpadding="2">
<tr><td>ID</td><td><input type="text" id="txtLoginID1" runat="server" maxlength="12" size="12" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtLoginID1" ErrorMessage="ID를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>비밀번호</td><td><input type="password" id="txtLoginPassword1" runat="server" maxlength="20" size="12" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtLoginPassword1" ErrorMessage="비밀번호를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td colspan="2"><mwl:RollOverImageButton id="rolingbtnLogin" runat="server" AlternateText="로그인" />
<mwl:RollOverHyperLink id="rolhypJoining" runat="server" NavigateUrl='<%# GetLink("회원가입") %>'>회원가입</mwl:RollOverHyperLink></td></tr>
</table>
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
</asp:PlaceHolder>
<asp:PlaceHolder id="LoginedHolder" runat="server">
<img src='<%# _userDir %>/Welcome.gif' alt="환영합니다"><br>
<a href='<%# GetLink("회원가입") %>'>정보 변경</a>
<mwl:RollOverImageButton id="rolingbtnLogout" runat="server" AlternateText="로그아웃" />
</asp:PlaceHolder>
