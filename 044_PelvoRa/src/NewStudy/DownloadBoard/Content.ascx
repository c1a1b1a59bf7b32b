<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.Content" %>
<table width="100%" border="0" cellspacing="0" cellpadding="3">
<tr><td><asp:Label id="ContentID" runat="server" Text='<%# _ID %>' />. <b><%# _Subject %></b>
	<asp:HyperLink id="LinkToFile" runat="server" NavigateUrl='<%# _FilePath %>' Text="내려받기" /></td>
	<td align="right"><%# _WriterName %> | <%# _RegDate %></td></tr>
<tr><td colspan="2"><%# _Language %> | <%# _Target %> | <img src='/NewStudy/images/<%# _RatingImgPath %>' alt="평점" />
	투표 <%# _VoteCount %> | 의견 <%# _CommentCount %> | 내려받기 <%# _DownloadCount %></td></tr>
<tr><td colspan="2"><%# _Description %></td></tr>
<tr><td colspan="2"><a href='<%# GetLink("자료실평가") + "&id=" + _ID + "&" + ReturnParams %>'>의견/평가</a>
	<asp:HyperLink id="hyplnkEdit" runat="server" Text="고치기" />
	<a id="anchorImitationDelete" runat="server">지우기</a><asp:LinkButton id="lnkbtnDelete" runat="server" /></td></tr>
</table>
