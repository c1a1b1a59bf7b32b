<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.Lacture.ContentBody" %>
<%@ Register TagPrefix="lac" TagName="LactureContentGroup" Src="LactureContentGroup.ascx" %>
<asp:Panel id="pnlHeader" runat="server" />
<asp:DataList id="BodyList" runat="server" Width="100%">
	<ItemTemplate><lac:LactureContentGroup runat="server" GroupInfo='<%# Container.DataItem %>' /></ItemTemplate>
</asp:DataList>
