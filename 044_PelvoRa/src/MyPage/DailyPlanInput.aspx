<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.DailyPlanInput" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<html>
<head>
<title>일정</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
<script language="javascript">
<!--
var openerIdentity, dailyPlanNote, destObjKey;
// Shows the saved (true) or deleted (false) plan on the calendar of the opener, if it still shows that month.
function SetOpener(exist)
{
	if (opener && !opener.closed && opener.hiddenIdentity && opener.hiddenIdentity.value == openerIdentity)
	{
		var cell = opener.document.getElementById("disp_div_" + destObjKey).parentNode;
		cell.className = exist ? "planExist" : "";
		opener.document.getElementById("hidden_div_" + destObjKey).innerHTML = exist ? dailyPlanNote : "일정 없음";
	}
	self.close();
}
//-->
</script>
</head>
<body>
<form runat="server">
<asp:Label id="lblDate" runat="server" /><br>
<textarea id="txtNote" runat="server" rows="8" cols="40"></textarea>
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtNote" ErrorMessage="일정을 입력하세요." Display="Dynamic" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" /><br>
<asp:Button id="btnSave" runat="server" Text="저장" />
<asp:Button id="btnDelete" runat="server" Text="삭제" Visible="false" CausesValidation="false" />
<input type="button" value="닫기" onclick="self.close()">
</form>
</body>
</html>
