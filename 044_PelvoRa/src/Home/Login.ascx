<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.Login" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>ID</td><td><asp:TextBox id="txtLoginID" runat="server" MaxLength="12" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtLoginID" ErrorMessage="ID를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>비밀번호</td><td><asp:TextBox id="txtLoginPassword" runat="server" TextMode="Password" MaxLength="20" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtLoginPassword" ErrorMessage="비밀번호를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnLogin" runat="server" Text="로그인" /></td></tr>
</table>
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
