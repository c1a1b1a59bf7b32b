<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.ReviewsList" %>
<asp:DataList id="DataList1" runat="server" Width="100%">
	<ItemTemplate><%# Server.HtmlEncode(((System.Data.DataRow)Container.DataItem)["dcComment"].ToString()) %>
		(<%# ((System.Data.DataRow)Container.DataItem)["dcWriterName"] %> <%# ((System.Data.DataRow)Container.DataItem)["dcRegDate"] %>)</ItemTemplate>
</asp:DataList>
