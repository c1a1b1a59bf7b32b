<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter04.WebForm1" %>
<html>
<head><title>WebForm1</title></head>
<body>
</body>
</html>
