<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.WebForm2" %>
<html>
<head><title>WebForm2</title></head>
<body>
<form id="Form1" method="post" runat="server">
<table><tr><td valign="top">
<asp:ImageButton id="ImageButton1" runat="server" ImageUrl="Image/SampleBaseL.jpg"></asp:ImageButton><br>
<asp:Image id="Image1" runat="server" ImageUrl="Image/ProdImgM_00004.jpg"></asp:Image>
<asp:Image id="Image2" runat="server" ImageUrl="Image/ProdImgS_00010.jpg"></asp:Image>
</td><td valign="top">
<asp:ImageButton id="imgbtnOver" runat="server" ImageUrl="Image/Sale/Over1.gif"></asp:ImageButton><br>
<input id="btnOpenOverManagerWin" type="button" value="대비 이미지 관리" runat="server" onclick="window.open('OverImageManager.aspx', 'OverImageManager', 'width=400,height=500,scrollbars=yes')">
<input id="hiddenOverImage" type="hidden" runat="server">
<asp:LinkButton id="lnkbtnChangeOverImage" runat="server">대비 이미지 변경</asp:LinkButton><br>
문자 위치 <asp:RadioButtonList id="rdobtnlstStringPlace" runat="server">
<asp:ListItem Value="1">앞</asp:ListItem>
<asp:ListItem Value="2" Selected="True">뒤</asp:ListItem>
</asp:RadioButtonList>
추가 문자 <asp:TextBox id="txtAppendString" runat="server">% 할인</asp:TextBox><br>
글꼴 <asp:DropDownList id="drpdnlstStringFonts" runat="server"></asp:DropDownList>
크기 <asp:DropDownList id="drpdnlstStringFontSize" runat="server"></asp:DropDownList><br>
색상 <asp:Table id="tablColors" runat="server"></asp:Table>
<asp:Label id="lblSelectedColor" runat="server" Width="20px">&nbsp;</asp:Label>
<asp:TextBox id="txtSelectedColor" runat="server">Red</asp:TextBox><br>
대비 <asp:DropDownList id="drpdnlstOverAlpha" runat="server"></asp:DropDownList>%<br>
회전 <asp:TextBox id="txtOverRotate" runat="server">0</asp:TextBox>
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtOverRotate" ErrorMessage="회전 각도를 입력하세요."></asp:RequiredFieldValidator>
<asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="txtOverRotate" Type="Integer" MinimumValue="-360" MaximumValue="360" ErrorMessage="회전 각도는 -360에서 360 사이입니다."></asp:RangeValidator><br>
크기 <asp:TextBox id="txtOverPercent" runat="server">100</asp:TextBox>%
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtOverPercent" ErrorMessage="크기 비율을 입력하세요."></asp:RequiredFieldValidator>
<asp:RangeValidator id="RangeValidator2" runat="server" ControlToValidate="txtOverPercent" Type="Integer" MinimumValue="10" MaximumValue="500" ErrorMessage="크기 비율은 10에서 500 사이입니다."></asp:RangeValidator><br>
<asp:CheckBox id="chkboxOverHAuto" runat="server" Text="문자 가로 가운데"></asp:CheckBox>
<asp:CheckBox id="chkboxOverVAuto" runat="server" Text="문자 세로 가운데"></asp:CheckBox><br>
<asp:Button id="btnSubmit" runat="server" Text="적용"></asp:Button>
</td></tr></table>
</form>
</body>
</html>
