<%@ Page Language="C#" %>
<html>
<head>
<title>PelvoRa - 접근 거부</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<p>이 페이지를 볼 권한이 없습니다.</p>
<a href="/">홈으로</a>
</body>
</html>
