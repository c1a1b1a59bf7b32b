<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.DailyPlanCalendar" %>
<style type="text/css">
.planExist { background-color:#ffe8a0; }
</style>
<script language="javascript">
<!--
var hiddenIdentity;
function OpenDailyPlanInut(date)
{
	window.open("/MyPage/DailyPlanInput.aspx?date=" + date + "&identity=" + hiddenIdentity.value, "dailyPlanInput", "width=360,height=300");
}
function makeCursorHand(obj)
{
	obj.style.cursor = "pointer";
}
function showHide(key)
{
	var tip = document.getElementById("dailyPlanTip");
	if (key == 0)
	{
		tip.style.display = "none";
		return;
	}
	tip.innerHTML = document.getElementById("hidden_div_" + key).innerHTML;
	tip.style.display = "block";
}
//-->
</script>
<input type="hidden" id="hiddenCurentPageIdentity" runat="server">
<asp:Calendar id="calDailyPlan" runat="server" SelectionMode="None" Width="100%" />
<div id="dailyPlanTip" style="display:none; border:1px solid #999999; background-color:#ffffee; padding:4px"></div>
