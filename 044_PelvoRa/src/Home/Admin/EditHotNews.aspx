<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.Admin.EditHotNews" %>
<html>
<head>
<title>PelvoRa - 새 소식 편집</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<p>새 소식 (HTML)</p>
<asp:TextBox id="txtNewsContent" runat="server" TextMode="MultiLine" Rows="15" Columns="80" /><br>
<asp:Button id="btnSave" runat="server" Text="저장" />
</form>
</body>
</html>
