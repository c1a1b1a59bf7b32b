<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.MyPageMain" %>
<%@ Register TagPrefix="pelvora" TagName="AvatarPlugIn" Src="~/Avatar/AvatarPlugIn.ascx" %>
<%@ Register TagPrefix="pelvora" TagName="DailyPlanCalendar" Src="~/MyPage/DailyPlanCalendar.ascx" %>
<table border="0" cellspacing="0" cellpadding="4" width="100%">
<tr>
<td valign="top" width="120"><pelvora:AvatarPlugIn id="AvatarPlugIn1" runat="server" /></td>
<td valign="top">
<b><%# _userName %></b>님의 마이페이지 (새 메세지 <%# _newMessageCount %>개)<br><br>
<b>오늘의 일정</b><br>
<asp:Label id="lblTodayPlan" runat="server" /><br><br>
<b>메일</b>
<table border="1" cellspacing="0" cellpadding="2">
<tr><td>받은편지함</td><td>안 읽은 메일 <%# _recivedNewMailCount %> / 전체 <%# _recivedEntireMailCount %></td></tr>
<tr><td>보낸편지함</td><td>안 읽은 메일 <%# _sentNewMailCount %> / 전체 <%# _sentEntireMailCount %></td></tr>
<tr><td>휴지통</td><td>안 읽은 메일 <%# _wastebasketNewMailCount %> / 전체 <%# _wastebasketEntireMailCount %></td></tr>
</table>
</td>
<td valign="bottom" width="80">
<div style="position:relative; width:20px; height:177px; border:1px solid #999999">
<div style="position:absolute; left:0; bottom:0; width:20px; height:<%# _spaceGraphHeight %>px; background-color:#83a8d6"></div>
</div>
사용 <%# _userUsedSpace %>KB<br>남음 <%# _userFreeSpace %>KB<br>전체 <%# _userEntireSpace %>KB
</td>
</tr>
<tr>
<td colspan="2" valign="top"><pelvora:DailyPlanCalendar id="DailyPlanCalendar1" runat="server" /></td>
<td valign="top"><b>내 클럽</b>
<asp:DataList id="datlstMyClubs" runat="server">
<ItemTemplate><a id="aClub" runat="server"><%# DataBinder.Eval(Container.DataItem, "Subject") %></a></ItemTemplate>
</asp:DataList>
</td>
</tr>
</table>
