<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubCreate" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<asp:PlaceHolder id="placehdrInput" runat="server">
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>클럽 이름</td><td><asp:TextBox id="txtClubName" runat="server" MaxLength="50" /></td></tr>
<tr><td>분류</td><td><asp:DropDownList id="drpdnlstClass" runat="server" /></td></tr>
<tr><td>공개 형태</td><td><asp:RadioButtonList id="rdobtnlstPublicType" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">Free</asp:ListItem>
<asp:ListItem Value="1" Selected="True">공개</asp:ListItem>
<asp:ListItem Value="2">비공개</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>소개</td><td><asp:TextBox id="txtIntro" runat="server" TextMode="MultiLine" Rows="5" Columns="50" /></td></tr>
</table>
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtClubName" ErrorMessage="클럽 이름을 넣으세요." Display="None" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="rdobtnlstPublicType" ErrorMessage="공개 형태를 고르세요." Display="None" />
<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="txtIntro" ErrorMessage="소개를 넣으세요." Display="None" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
<asp:Button id="btnSubmit" runat="server" Text="만들기" />
<asp:Button id="btnCancel" runat="server" Text="취소" CausesValidation="false" />
</asp:PlaceHolder>
<asp:PlaceHolder id="placehdrSuccessMessage" runat="server" Visible="false">
클럽을 만들었습니다.
<asp:Button id="btnToClubMain" runat="server" Text="클럽 메인으로" CausesValidation="false" />
</asp:PlaceHolder>
