<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.ClubContentGroup" %>
<%@ Register TagPrefix="club" TagName="ClubContent" Src="ClubContent.ascx" %>
<asp:DataList id="GroupList" runat="server" Width="100%">
	<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Space") %><a href='<%# GetContentUri(DataBinder.Eval(Container.DataItem, "PID").ToString()) %>'><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
		<%# ((bool)DataBinder.Eval(Container.DataItem, "IsNew")) ? "<img src=\"/NewStudy/images/new.gif\" alt=\"new\" />" : "" %>
		- <%# DataBinder.Eval(Container.DataItem, "Writer") %>, <%# DataBinder.Eval(Container.DataItem, "RegDate") %>, 조회 <%# DataBinder.Eval(Container.DataItem, "Viewed") %></ItemTemplate>
</asp:DataList>
<asp:DataList id="ContentList" runat="server" Width="100%">
	<ItemTemplate><club:ClubContent runat="server" PID='<%# Container.DataItem %>' /></ItemTemplate>
</asp:DataList>
