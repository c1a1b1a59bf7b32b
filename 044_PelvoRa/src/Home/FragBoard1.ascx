<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.FragBoard1" %>
<%@ Register TagPrefix="portal" TagName="Title" Src="~/DesktopModuleTitle.ascx" %>
<table border="0" cellspacing="0" cellpadding="2" width="100%">
<tr><td><b><asp:Label id="lblSubject" runat="server" /></b> <portal:Title id="DesktopModuleTitle1" runat="server" /></td>
<td align="right"><asp:HyperLink id="hyplnkMore" runat="server">더보기</asp:HyperLink></td></tr>
<tr><td colspan="2"><asp:DataList id="datlstSkinBoard" runat="server" Width="100%" /></td></tr>
</table>
