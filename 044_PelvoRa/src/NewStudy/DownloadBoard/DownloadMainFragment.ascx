<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.DownloadMainFragment" %>
<asp:Image id="imgTitle" runat="server" ImageUrl="/NewStudy/images/DownloadTitle.gif" AlternateText="새 자료" />
<asp:DataList id="datlstSimple" runat="server" Width="100%">
	<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Subject") %> - <%# DataBinder.Eval(Container.DataItem, "Writer") %></ItemTemplate>
</asp:DataList>
