<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.FragAnnouncements" %>
<h4>클럽 공지사항</h4>
<asp:DataList id="datlstAnnouncment" runat="server">
<ItemTemplate><a href='<%# _frontUri + DataBinder.Eval(Container.DataItem, "GroupID") + ":" + DataBinder.Eval(Container.DataItem, "ID") %>'><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
- <%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Writer")) %> (<%# DataBinder.Eval(Container.DataItem, "RegDate", "{0:yyyy-MM-dd}") %>)</ItemTemplate>
</asp:DataList>
