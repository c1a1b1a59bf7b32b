<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Announcements" %>
<asp:DataList id="myDataList" runat="server" Width="100%">
<ItemTemplate>
<b><%# DataBinder.Eval(Container.DataItem, "Title") %></b>
<span><%# DataBinder.Eval(Container.DataItem, "CreatedDate", "{0:yyyy-MM-dd}") %></span><br>
<%# DataBinder.Eval(Container.DataItem, "Description") %>
</ItemTemplate>
</asp:DataList>
