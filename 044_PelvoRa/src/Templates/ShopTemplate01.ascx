<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Templates.ShopTemolate01" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<div>
<mwl:RollOverHyperLink id="Rolloverhyperlink1" runat="server" NavigateUrl='<%# GetLink("메인페이지") %>'>홈</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink2" runat="server" NavigateUrl='<%# GetLink("쇼핑메인") %>'>쇼핑홈</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink3" runat="server" NavigateUrl='<%# GetLink("쇼핑장바구니") %>'>장바구니</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink4" runat="server" NavigateUrl='<%# GetLink("마이페이지메인") %>'>마이페이지</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink5" runat="server" NavigateUrl='<%# GetLink("메일메인") %>'>메일</mwl:RollOverHyperLink>
<mwl:RollOverHyperLink id="Rolloverhyperlink6" runat="server" NavigateUrl='<%# GetLink("클럽메인") %>'>클럽</mwl:RollOverHyperLink>
</div>
<table class="ShopTemplate01" width="100%" border="0" cellspacing="0" cellpadding="0">
<tr>
<td id="ContentPane" runat="server" visible="false" valign="top"></td>
</tr>
</table>
