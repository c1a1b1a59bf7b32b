<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.Ex08.Chap08_Ex08" %>
<html>
<head><title>Chap08_Ex08</title></head>
<body>
</body>
</html>
