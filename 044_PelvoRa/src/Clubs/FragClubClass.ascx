<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.FragClubClass" %>
<h4>클럽 분류</h4>
<asp:DataList id="datlstClubClass" runat="server" RepeatDirection="Horizontal">
<ItemTemplate><img src='<%# DataBinder.Eval(Container.DataItem, "ImagePath") %>'> <a href='<%# _LinkPath + "&classId=" + DataBinder.Eval(Container.DataItem, "ID") %>'><%# DataBinder.Eval(Container.DataItem, "Name") %></a></ItemTemplate>
</asp:DataList>
