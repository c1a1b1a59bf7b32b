<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex02.Chap08_Ex02" %>
<html>
<head><title>Chap08_Ex02</title></head>
<body>
</body>
</html>
