<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.OverImageManager" %>
<html>
<head><title>OverImageManager</title></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<asp:DataList id="datlstOverImages" runat="server">
<ItemTemplate><a href="#" onclick="opener.document.getElementById('hiddenOverImage').value='<%# Container.DataItem %>';opener.__doPostBack('lnkbtnChangeOverImage','');window.close();return false;"><img src="Image/Sale/<%# Container.DataItem %>" border="0"><br><%# Container.DataItem %></a></ItemTemplate>
</asp:DataList>
<input id="fileOverImage" type="file" runat="server">
<asp:Button id="btnImageUpload" runat="server" Text="업로드"></asp:Button>
</form>
</body>
</html>
