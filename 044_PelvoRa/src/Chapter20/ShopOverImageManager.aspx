<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.ShopOverImageManager" %>
<html>
<head>
<title>오버 이미지 관리</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form enctype="multipart/form-data" runat="server">
<asp:DataList id="datlstOverImages" runat="server" RepeatColumns="4">
<ItemTemplate>
<a href="javascript:opener.SetOverImage('<%# Container.DataItem %>');window.close();"><img src='/Shop/Images/<%# dirName %>/<%# Container.DataItem %>' border="0"></a><br><%# Container.DataItem %>
</ItemTemplate>
</asp:DataList>
<input type="file" id="fileOverImage" runat="server">
<asp:Button id="btnImageUpload" runat="server" Text="올리기" />
</form>
</body>
</html>
