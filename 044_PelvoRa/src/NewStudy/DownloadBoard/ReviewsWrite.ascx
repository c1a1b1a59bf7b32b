<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.ReviewsWrite" %>
<b><%# _subject %></b>에 의견 쓰기<br />
<asp:TextBox id="txtComment" runat="server" TextMode="MultiLine" Columns="60" Rows="4" />
<asp:Button id="btnWrite" runat="server" Text="의견 쓰기" />
