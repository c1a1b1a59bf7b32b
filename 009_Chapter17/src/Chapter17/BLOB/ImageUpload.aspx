<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter17.BLOB.ImageUpload" %>
<html>
<head><title>ImageUpload</title></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<input type="file" id="fileImage" runat="server">
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="fileImage" ErrorMessage="파일을 선택하세요"></asp:RequiredFieldValidator><br>
<asp:Button id="btnUpload" runat="server" Text="업로드"></asp:Button>
<asp:DataList id="DataList1" runat="server">
<ItemTemplate>
<%# DataBinder.Eval(Container.DataItem, "name") %><br>
<img src='../../GetImage?id=<%# DataBinder.Eval(Container.DataItem, "id") %>'>
</ItemTemplate>
</asp:DataList>
</form>
</body>
</html>
