<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.Lacture.LactureListEdit" %>
<html>
<head><title>게시판 설정</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>제목</td><td><asp:TextBox id="txtSubject" runat="server" MaxLength="50" /></td></tr>
<tr><td>테이블</td><td><asp:TextBox id="txtDBTable" runat="server" MaxLength="50" /></td></tr>
<tr><td>머리 표시</td><td><asp:RadioButtonList id="rdobtnlstSubjectDiepMethod" runat="server" RepeatDirection="Horizontal">
	<asp:ListItem Value="0" Selected="true">제목</asp:ListItem>
	<asp:ListItem Value="1">이미지</asp:ListItem>
	<asp:ListItem Value="2">HTML</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>이미지</td><td><asp:TextBox id="txtImagePath" runat="server" MaxLength="80" /></td></tr>
<tr><td>HTML</td><td><asp:TextBox id="txtHtml" runat="server" TextMode="MultiLine" Columns="50" Rows="4" /></td></tr>
<tr><td>게시판 종류</td><td><asp:RadioButtonList id="rdobtnlstType" runat="server" RepeatDirection="Horizontal">
	<asp:ListItem Value="0" Selected="true">누구나 쓰기</asp:ListItem>
	<asp:ListItem Value="1">권한 있는 역할만 쓰기</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>관리 역할</td><td><asp:CheckBoxList id="chkboxlstRoles" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr><td>목록 페이지</td><td><asp:TextBox id="txtListPage" runat="server" MaxLength="50" /></td></tr>
<tr><td>내용 페이지</td><td><asp:TextBox id="txtContetPage" runat="server" MaxLength="50" /></td></tr>
<tr><td>쓰기 페이지</td><td><asp:TextBox id="txtWritePage" runat="server" MaxLength="50" /></td></tr>
<tr><td>수정 페이지</td><td><asp:TextBox id="txtEditPage" runat="server" MaxLength="50" /></td></tr>
<tr><td>답변 페이지</td><td><asp:TextBox id="txtReplyPage" runat="server" MaxLength="50" /></td></tr>
</table>
<asp:LinkButton id="lnkbtnUpdate" runat="server">저장</asp:LinkButton>
<asp:HyperLink id="hyplnkCancel" runat="server">취소</asp:HyperLink>
</form>
</body>
</html>
