<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.ClubContentBody" %>
<%@ Register TagPrefix="club" TagName="ClubContentGroup" Src="ClubContentGroup.ascx" %>
<asp:Panel id="pnlHeader" runat="server" />
<asp:DataList id="BodyList" runat="server" Width="100%">
	<ItemTemplate><club:ClubContentGroup runat="server" GroupInfo='<%# Container.DataItem %>' /></ItemTemplate>
</asp:DataList>
