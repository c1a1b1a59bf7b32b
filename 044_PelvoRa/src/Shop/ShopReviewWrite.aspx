<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopReviewWrite" %>
<html>
<head><title>상품평 쓰기</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
<!--
// 글을 상품 페이지(opener)에 넘기고 창을 닫는다.
function WriteReview()
{
	opener.AddNewReview(document.getElementById('txtReview').value);
	self.close();
}
//-->
</script>
</head>
<body>
상품: <asp:Label id="lblProductName" runat="server" /><br>
작성자: <asp:Label id="lblUserName" runat="server" /><br>
<textarea id="txtReview" rows="6" cols="45"></textarea><br>
<input type="button" value="쓰기" onclick="WriteReview()">
</body>
</html>
