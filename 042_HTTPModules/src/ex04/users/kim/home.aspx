<%@ Page Language="C#" %>
<html>
<body>
<h3>kim 의 홈 페이지 (ex04/users/kim/home.aspx)</h3>
</body>
</html>
