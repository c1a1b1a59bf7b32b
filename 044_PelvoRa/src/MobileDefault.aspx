<%@ Page Language="C#" %>
<html>
<head>
<title>PelvoRa</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<p>PelvoRa 모바일</p>
<a href="DesktopDefault.aspx">데스크톱 화면</a>
</body>
</html>
