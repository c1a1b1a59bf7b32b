<%@ Page Language="C#" %>
<html>
<body>
<h3>에러가 발생했습니다.</h3>
</body>
</html>
