<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter08.WebForm1" %>
<html>
<head><title>Ex98</title></head>
<body>
</body>
</html>
