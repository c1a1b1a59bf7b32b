<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex07.Chap08_Ex07" %>
<html>
<head><title>Chap08_Ex07</title></head>
<body>
</body>
</html>
