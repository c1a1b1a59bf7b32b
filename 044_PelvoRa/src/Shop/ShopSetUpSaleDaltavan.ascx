<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShopSetUpSaleDaltavan" %>
<script language="javascript">
// 오버 이미지 관리 창(Chapter20/ShopOverImageManager.aspx)에서 고른 이미지로 다시 합성한다.
function OpenOverManagerWin()
{
	window.open('/Chapter20/ShopOverImageManager.aspx?kind=S', 'ShopOverImageManager', 'width=450,height=500,scrollbars=yes');
}
function SetOverImage(fileName)
{
	document.getElementById('<%= hiddenOverImage.ClientID %>').value = fileName;
	__doPostBack('<%= lnkbtnChangeOverImage.UniqueID %>', '');
}
</script>
<table border="0" cellpadding="3">
<tr><td>문자열</td><td><asp:TextBox id="txtAppendString" runat="server" Columns="10" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtAppendString" ErrorMessage="문자열을 넣으세요." />
<asp:RadioButtonList id="rdobtnlstStringPlace" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow"><asp:ListItem Value="1">할인율 앞에</asp:ListItem><asp:ListItem Value="0">할인율 뒤에</asp:ListItem></asp:RadioButtonList></td></tr>
<tr><td>색</td><td><asp:Table id="tablColors" runat="server" CellSpacing="1" /><asp:Label id="lblSelectedColor" runat="server" Width="30">&nbsp;</asp:Label>
<asp:TextBox id="txtSelectedColor" runat="server" Columns="15" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtSelectedColor" ErrorMessage="색을 고르세요." /></td></tr>
<tr><td>글꼴</td><td><asp:DropDownList id="drpdnlstStringFonts" runat="server" /> 크기 <asp:DropDownList id="drpdnlstStringFontSize" runat="server" /></td></tr>
<tr><td>오버 이미지</td><td><asp:ImageButton id="imgbtnOver" runat="server" /> (누른 곳에 문자열)
<asp:CheckBox id="chkboxOverHAuto" runat="server" Text="가로 가운데" /> <asp:CheckBox id="chkboxOverVAuto" runat="server" Text="세로 가운데" />
<input type="button" id="btnOpenOverManagerWin" runat="server" value="오버 이미지 바꾸기" onclick="OpenOverManagerWin()">
<asp:LinkButton id="lnkbtnChangeOverImage" runat="server" /><input type="hidden" id="hiddenOverImage" runat="server"></td></tr>
<tr><td>회전</td><td><asp:TextBox id="txtOverRotate" runat="server" Columns="4" />도
<asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtOverRotate" Type="Integer" MinimumValue="-360" MaximumValue="360" ErrorMessage="-360에서 360까지" /></td></tr>
<tr><td>투명도</td><td><asp:DropDownList id="drpdnlstOverAlpha" runat="server" />%</td></tr>
<tr><td>크기</td><td><asp:TextBox id="txtOverPercent" runat="server" Columns="4" />%
<asp:RangeValidator id="RangeValidator2" runat="server" ControlToValidate="txtOverPercent" Type="Integer" MinimumValue="1" MaximumValue="500" ErrorMessage="1에서 500까지" /></td></tr>
</table>
<asp:Button id="btnSubmit" runat="server" Text="합성" /> <asp:Button id="btnApply" runat="server" Text="적용" /> <asp:Button id="btnReset" runat="server" Text="원상태로" CausesValidation="false" /><br>
큰 이미지를 누르면 그 곳에 오버 이미지를 놓는다.<br>
<asp:ImageButton id="ImageButton1" runat="server" ImageUrl="/Shop/Images/SampleBaseL.gif" />
<asp:Image id="Image1" runat="server" ImageUrl="/Shop/Images/SampleBaseM.jpg" />
<asp:Image id="Image2" runat="server" ImageUrl="/Shop/Images/SampleBaseS.jpg" />
