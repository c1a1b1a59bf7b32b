<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.VoteWrite" %>
<b><%# _subject %></b> 평가하기<br />
<asp:RadioButtonList id="RadioButtonList1" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Value="5" Selected="true">아주 좋음</asp:ListItem>
	<asp:ListItem Value="4">좋음</asp:ListItem>
	<asp:ListItem Value="3">보통</asp:ListItem>
	<asp:ListItem Value="2">별로</asp:ListItem>
	<asp:ListItem Value="1">나쁨</asp:ListItem>
</asp:RadioButtonList>
<asp:Button id="btnVote" runat="server" Text="평가" />
