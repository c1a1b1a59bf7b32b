<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Avatar.AvatarPlugIn" %>
<div id="divBox" runat="server">
<table id="tableOuter" runat="server" cellspacing="0" cellpadding="1" bgcolor="#83a8d6"><tr><td>
<table id="tableInner" runat="server" cellspacing="0" cellpadding="0" bgcolor="#bababa"><tr>
<td id="cellInner" runat="server" bgcolor="#ffffff" width="100" height="120" valign="top"><div style="position:relative"><asp:PlaceHolder id="plachdrDiv" runat="server" /></div></td>
</tr></table>
</td></tr></table>
<asp:Label id="lblCaption" runat="server" />
</div>
