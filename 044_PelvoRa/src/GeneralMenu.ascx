<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.GeneralMenu" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<table border="0" cellspacing="0" cellpadding="2">
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink1" runat="server" NavigateUrl='<%# GetLink("메인페이지") %>'>홈</mwl:RollOverHyperLink></td></tr>
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink2" runat="server" NavigateUrl='<%# GetLink("강좌메인") %>'>강좌</mwl:RollOverHyperLink></td></tr>
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink3" runat="server" NavigateUrl='<%# GetLink("자료실리스트") %>'>자료실</mwl:RollOverHyperLink></td></tr>
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink4" runat="server" NavigateUrl='<%# GetLink("클럽메인") %>'>클럽</mwl:RollOverHyperLink></td></tr>
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink5" runat="server" NavigateUrl='<%# GetLink("쇼핑메인") %>'>쇼핑</mwl:RollOverHyperLink></td></tr>
<tr><td><mwl:RollOverHyperLink id="Rolloverhyperlink6" runat="server" NavigateUrl='<%# GetLink("마이페이지메인") %>'>마이페이지</mwl:RollOverHyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkAdmin" runat="server" Visible="false">관리</asp:HyperLink></td></tr>
</table>
