<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.Home01" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<table border="0" cellspacing="0" cellpadding="3" width="100%">
<tr><td>
<mwl:RollOverHyperLink id="RollOverHyperLink1" runat="server" NavigateUrl='<%# GetLink("강좌메인") %>'>강좌</mwl:RollOverHyperLink> |
<mwl:RollOverHyperLink id="Rolloverhyperlink2" runat="server" NavigateUrl='<%# GetLink("자료실리스트") %>'>자료실</mwl:RollOverHyperLink> |
<mwl:RollOverHyperLink id="Rolloverhyperlink3" runat="server" NavigateUrl='<%# GetLink("클럽메인") %>'>클럽</mwl:RollOverHyperLink> |
<mwl:RollOverHyperLink id="Rolloverhyperlink4" runat="server" NavigateUrl='<%# GetLink("쇼핑메인") %>'>쇼핑</mwl:RollOverHyperLink> |
<mwl:RollOverHyperLink id="Rolloverhyperlink5" runat="server" NavigateUrl='<%# GetLink("메일메인") %>'>메일</mwl:RollOverHyperLink> |
<mwl:RollOverHyperLink id="Rolloverhyperlink6" runat="server" NavigateUrl='<%# GetLink("마이페이지메인") %>'>마이페이지</mwl:RollOverHyperLink>
<asp:HyperLink id="hyplnkAdmin" runat="server" Visible="false">관리</asp:HyperLink>
</td></tr>
<tr><td><b>새 소식</b> <asp:HyperLink id="hyplnkEdit" runat="server" Visible="false" NavigateUrl="/Home/Admin/EditHotNews.aspx">편집</asp:HyperLink></td></tr>
<tr><td><div id="HotNewsContent" runat="server"></div></td></tr>
</table>
<asp:PlaceHolder id="LoginHolder" runat="server" />
