<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubMangement" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>클럽 이름</td><td><asp:TextBox id="txtClubSubject" runat="server" MaxLength="50" /></td></tr>
<tr><td>시삽</td><td><asp:Label id="lblSysop" runat="server" /> 시삽 ID <asp:TextBox id="txtSysopID" runat="server" MaxLength="12" /></td></tr>
<tr><td>부시삽 ID (;로 구분)</td><td><asp:TextBox id="txtViceSysops" runat="server" MaxLength="50" /></td></tr>
<tr><td>개설일</td><td><asp:Label id="lblCreatedDate" runat="server" /></td></tr>
<tr><td>분류</td><td><asp:DropDownList id="drpdnlstClass" runat="server" /></td></tr>
<tr><td>공개 형태</td><td><asp:RadioButtonList id="rdobtnlstType" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">Free</asp:ListItem>
<asp:ListItem Value="1">공개</asp:ListItem>
<asp:ListItem Value="2">비공개</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>소개</td><td><asp:TextBox id="txtClubIntorduction" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
<tr><td>홈 화면</td><td><asp:RadioButtonList id="rdobtnlstSkinType" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">아래 HTML</asp:ListItem>
</asp:RadioButtonList>
<asp:TextBox id="txtClubSkin" runat="server" TextMode="MultiLine" Rows="8" Columns="60" /></td></tr>
<tr><td>게시판 1</td><td><asp:TextBox id="txtBoardSubject01" runat="server" MaxLength="50" /><asp:RadioButtonList id="rdobtnlstBoardType01" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem>일반</asp:ListItem><asp:ListItem>공지사항</asp:ListItem><asp:ListItem>가입인사</asp:ListItem><asp:ListItem>탈퇴인사</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>게시판 2</td><td><asp:TextBox id="txtBoardSubject02" runat="server" MaxLength="50" /><asp:RadioButtonList id="rdobtnlstBoardType02" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem>일반</asp:ListItem><asp:ListItem>공지사항</asp:ListItem><asp:ListItem>가입인사</asp:ListItem><asp:ListItem>탈퇴인사</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>게시판 3</td><td><asp:TextBox id="txtBoardSubject03" runat="server" MaxLength="50" /><asp:RadioButtonList id="rdobtnlstBoardType03" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem>일반</asp:ListItem><asp:ListItem>공지사항</asp:ListItem><asp:ListItem>가입인사</asp:ListItem><asp:ListItem>탈퇴인사</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>게시판 4</td><td><asp:TextBox id="txtBoardSubject04" runat="server" MaxLength="50" /><asp:RadioButtonList id="rdobtnlstBoardType04" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem>일반</asp:ListItem><asp:ListItem>공지사항</asp:ListItem><asp:ListItem>가입인사</asp:ListItem><asp:ListItem>탈퇴인사</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>게시판 5</td><td><asp:TextBox id="txtBoardSubject05" runat="server" MaxLength="50" /><asp:RadioButtonList id="rdobtnlstBoardType05" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem>일반</asp:ListItem><asp:ListItem>공지사항</asp:ListItem><asp:ListItem>가입인사</asp:ListItem><asp:ListItem>탈퇴인사</asp:ListItem></asp:RadioButtonList></td></tr>
</table>
<asp:Button id="btnCommit" runat="server" Text="저장" />
<h4>클럽 파일</h4>
<asp:ListBox id="lstboxClubFiles" runat="server" Rows="5" />
<asp:Button id="btnFileDelete" runat="server" Text="지우기" /><br>
<input type="file" id="fileForUpload" runat="server" />
<asp:Button id="btnFileUpload" runat="server" Text="올리기" />
<h4>회원</h4>
<a href="javascript:OpenClubPage('waitinguserlist.aspx', <%= _clubId %>)">가입 승인</a> |
<a href="javascript:OpenClubPage('SendMailToClubMember.aspx', <%= _clubId %>)">전체 메일</a> |
<asp:LinkButton id="lnkbtnRemoveClub" runat="server" OnClientClick="return confirm('클럽을 없애시겠습니까?');">클럽 없애기</asp:LinkButton>
