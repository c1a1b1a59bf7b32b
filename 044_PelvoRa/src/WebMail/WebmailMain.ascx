<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.WebmailMain" %>
<h4><%# _userName %>(<%# _userId %>)님의 메일</h4>
<table border="1" cellspacing="0" cellpadding="3">
<tr><th>메일함</th><th>안 읽은 메일</th><th>전체 메일</th></tr>
<tr><td>받은 편지함</td><td id="recived"><%# _recivedNewMailCount %></td><td><%# _recivedEntireMailCount %></td></tr>
<tr><td>보낸 편지함</td><td id="sent"><%# _sentNewMailCount %></td><td><%# _sentEntireMailCount %></td></tr>
<tr><td>지운 편지함</td><td id="wastebasket"><%# _wastebasketNewMailCount %></td><td><%# _wastebasketEntireMailCount %></td></tr>
</table>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td valign="bottom" style="height:177px;width:20px;border:1px solid #999"><div style="width:20px;height:<%# _spaceGraphHeight %>px;background-color:#6688cc"></div></td>
<td id="space">전체 공간 <%# _userEntireSpace %>KB<br />사용한 공간 <%# _userUsedSpace %>KB<br />남은 공간 <%# _userFreeSpace %>KB</td></tr>
</table>
