<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.DownloadWrite" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
<table width="100%" border="0" cellspacing="0" cellpadding="3">
<tr><td>제목</td><td><input type="text" id="txtSubject" runat="server" size="60" maxlength="100" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtSubject" ErrorMessage="제목을 넣어 주세요">*</asp:RequiredFieldValidator></td></tr>
<tr><td>분류</td><td><asp:DropDownList id="ddlistCategory" runat="server" /></td></tr>
<tr><td>언어</td><td><asp:RadioButtonList id="rdobtnLanguage" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Selected="true">C#.NET</asp:ListItem>
	<asp:ListItem>VB.NET</asp:ListItem>
	<asp:ListItem>Managed C++</asp:ListItem>
	<asp:ListItem>Mixed</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>대상</td><td><select id="selTarget" runat="server"><option>초급자</option><option>중급자</option><option>고급자</option></select></td></tr>
<tr><td>설명</td><td><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Columns="60" Rows="8" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtDescription" ErrorMessage="설명을 넣어 주세요">*</asp:RequiredFieldValidator></td></tr>
<tr><td>파일</td><td><input type="file" id="filUpload" runat="server" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="filUpload" ErrorMessage="올릴 파일을 골라 주세요">*</asp:RequiredFieldValidator></td></tr>
</table>
<asp:Button id="btnOk" runat="server" Text="올리기" />
