<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.ClubMainFragment" %>
<a href='<%# _Target %>'><asp:Image id="imgTitle" runat="server" /></a>
<asp:DataList id="datlstSimple" runat="server" Width="100%">
	<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Subject") %> - <%# DataBinder.Eval(Container.DataItem, "Writer") %></ItemTemplate>
</asp:DataList>
