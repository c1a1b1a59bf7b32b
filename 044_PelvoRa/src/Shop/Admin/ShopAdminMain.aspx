<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.Admin.ShopAdminMain" %>
<html>
<head><title>쇼핑 관리</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<h4>쇼핑 관리</h4>
<asp:HyperLink id="hyplnkOrderManage" runat="server">주문 관리</asp:HyperLink><br>
<asp:HyperLink id="hyplnkProductManage" runat="server" NavigateUrl="ShopProductManage.aspx">제품 관리</asp:HyperLink><br>
<a href="ProductOptionManageForm.aspx">옵션 관리</a><br>
<a href="/DesktopDefault.aspx?pageid=81">세일 이미지 설정</a><br>
<a href="/DesktopDefault.aspx?pageid=82&amp;kind=B">베스트 이미지 설정</a><br>
<a href="/DesktopDefault.aspx?pageid=82&amp;kind=R">추천 이미지 설정</a>
</body>
</html>
