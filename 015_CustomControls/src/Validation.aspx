<%@ Page Language="C#" AutoEventWireup="true" Inherits="CustomControls.Validation" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Validators" Assembly="CustomControls" %>
<html>
<head><title>Validators</title>
<script>function CheckLength(source, args) { args.IsValid = args.Value.length >= 4; }</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<asp:TextBox id="Required1" runat="server" />
<cc:SimpleRequiredFieldValidator1 id="SimpleRequiredFieldValidator1" runat="server" ControlToValidate="Required1" ErrorMessage="SimpleRequiredFieldValidator1 : 입력하세요" /><br>
<asp:TextBox id="Required2" runat="server" />
<cc:SimpleRequiredFieldValidator2 id="SimpleRequiredFieldValidator2" runat="server" ControlToValidate="Required2" ErrorMessage="SimpleRequiredFieldValidator2 : 입력하세요" /><br>
<asp:TextBox id="Regex1" runat="server" />
<cc:SimpleRegexValidator1 id="SimpleRegexValidator1" runat="server" ControlToValidate="Regex1" ValidationExpression="\d+" ErrorMessage="SimpleRegexValidator1 : 숫자만 입력하세요" /><br>
<asp:TextBox id="Regex2" runat="server" />
<cc:SimpleRegexValidator2 id="SimpleRegexValidator2" runat="server" ControlToValidate="Regex2" ValidationExpression="\d+" ErrorMessage="SimpleRegexValidator2 : 숫자만 입력하세요" /><br>
<asp:TextBox id="Custom1" runat="server" />
<cc:SimpleCustomValidator1 id="SimpleCustomValidator1" runat="server" ControlToValidate="Custom1" OnServerValidate="CheckLength" ErrorMessage="SimpleCustomValidator1 : 4자 이상 입력하세요" /><br>
<asp:TextBox id="Custom2" runat="server" />
<cc:SimpleCustomValidator2 id="SimpleCustomValidator2" runat="server" ControlToValidate="Custom2" OnServerValidate="CheckLength" ClientValidationFunction="CheckLength" ErrorMessage="SimpleCustomValidator2 : 4자 이상 입력하세요" /><br>
<asp:Button id="Check" runat="server" Text="검사" />
</form>
</body>
</html>
