<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Templates.ClubsTemplate01" %>
<asp:DropDownList id="drpdnlstMyClubs" runat="server" AutoPostBack="true" />
<table class="ClubsTemplate01" width="100%" border="0" cellspacing="0" cellpadding="0">
<tr>
<td id="ContentPane" runat="server" visible="false" valign="top"></td>
</tr>
</table>
