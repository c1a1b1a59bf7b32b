<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.Board.ClubContent" %>
<%@ Register TagPrefix="av" TagName="AvatarPlugIn" Src="~/Avatar/AvatarPlugIn.ascx" %>
<table width="100%" border="1" cellspacing="0" cellpadding="3">
<tr><td colspan="2"><b><asp:Label id="lblSubject" runat="server" /></b></td></tr>
<tr><td>글쓴이 <asp:Label id="lblWriter" runat="server" />, <asp:Label id="lblRegDate" runat="server" />, 조회 <asp:Label id="lblViewed" runat="server" /></td>
	<td rowspan="2" valign="top" width="120"><av:AvatarPlugIn id="Avatarplugin1" runat="server" /></td></tr>
<tr><td valign="top"><asp:Label id="lblContent" runat="server" /></td></tr>
<tr><td colspan="2">첨부 파일: <asp:PlaceHolder id="plachdrFiles" runat="server" /></td></tr>
<tr><td colspan="2">
	<asp:Button id="btnEdit" runat="server" Text="수정" CommandName="Edit" />
	<asp:Button id="btnReply" runat="server" Text="답변" CommandName="Reply" />
	<input type="button" id="btnImitationDelete" runat="server" value="삭제" />
	<asp:LinkButton id="lnkbtnDelete" runat="server" CommandName="Delete" />
	<input type="button" id="btnToList" runat="server" value="목록" />
</td></tr>
</table>
