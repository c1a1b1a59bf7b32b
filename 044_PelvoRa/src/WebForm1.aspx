<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebForm1" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<html>
<head>
<title>WebForm1</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<asp:TextBox id="TextBox1" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox1" ErrorMessage="TextBox1을 입력하세요." /><br>
<asp:TextBox id="TextBox2" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="TextBox2" ErrorMessage="TextBox2를 입력하세요." /><br>
<asp:Button id="Button1" runat="server" Text="Button" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
</form>
</body>
</html>
