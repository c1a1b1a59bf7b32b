<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.Admin.EditFragBoard" %>
<html>
<head>
<title>PelvoRa - 새 글 모듈 설정</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<p>게시판 <asp:DropDownList id="drpdnlstBoardSelect" runat="server" /></p>
<asp:RadioButtonList id="rdobtnlstFragBoardType" runat="server">
<asp:ListItem Value="0">제목 (글은 팝업 창에)</asp:ListItem>
<asp:ListItem Value="1">제목, 글쓴이, 날짜</asp:ListItem>
<asp:ListItem Value="2">제목, 글쓴이, 날짜, 내용</asp:ListItem>
</asp:RadioButtonList>
<asp:CheckBox id="chkboxOpenWindowAtStart" runat="server" Text="처음 열 때 첫 글을 팝업 창에 보이기" /><br>
<asp:Button id="btnSave" runat="server" Text="저장" />
<asp:Button id="btnRemoveSetting" runat="server" Text="설정 지우기" />
</form>
</body>
</html>
