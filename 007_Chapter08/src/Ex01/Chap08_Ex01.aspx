<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex01.Chap08_Ex01" %>
<html>
<head><title>Chap08_Ex01</title></head>
<body>
</body>
</html>
