<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Templates.MyPageTemplate01" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<div>
<mwl:RollOverHyperLink id="Rolloverhyperlink1" runat="server" NavigateUrl='<%# GetLink("메인페이지") %>'>홈</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink2" runat="server" NavigateUrl='<%# GetLink("마이페이지메인") %>'>마이페이지</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink3" runat="server" NavigateUrl='<%# GetLink("메일읽기") %>'>받은편지함</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink4" runat="server" NavigateUrl='<%# GetLink("메일쓰기") %>'>메일쓰기</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink5" runat="server" NavigateUrl='<%# GetLink("유저아바타설정") %>'>아바타설정</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink6" runat="server" NavigateUrl='<%# GetLink("사용자메세지관리") %>'>메세지관리</mwl:RollOverHyperLink>
</div>
<table class="MyPageTemplate01" width="100%" border="0" cellspacing="0" cellpadding="0">
<tr>
<td id="LeftPane" runat="server" visible="false" valign="top" width="180"></td>
<td id="ContentPane" runat="server" visible="false" valign="top"></td>
</tr>
</table>
