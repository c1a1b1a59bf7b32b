<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Templates.GeneralTemplate02" %>
<table class="GeneralTemplate02" width="100%" border="0" cellspacing="0" cellpadding="0">
<tr>
<td id="LeftPane" runat="server" visible="false" valign="top" width="180"></td>
<td id="ContentPane" runat="server" visible="false" valign="top"></td>
<td id="RightPane" runat="server" visible="false" valign="top" width="200"></td>
</tr>
</table>
