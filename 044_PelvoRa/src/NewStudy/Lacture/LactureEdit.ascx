<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.Lacture.LactureEdit" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<asp:Panel id="pnlHeader" runat="server" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
<table width="100%" border="0" cellspacing="0" cellpadding="3">
<tr><td>제목</td><td><asp:TextBox id="txtSubject" runat="server" Columns="60" MaxLength="100" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtSubject" ErrorMessage="제목을 넣어 주세요">*</asp:RequiredFieldValidator></td></tr>
<tr><td>형식</td><td><asp:RadioButtonList id="rdobtnFormat" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Value="0" Selected="true">텍스트</asp:ListItem>
	<asp:ListItem Value="1">HTML</asp:ListItem>
</asp:RadioButtonList></td></tr>
<tr><td>내용</td><td><asp:TextBox id="txtContent" runat="server" TextMode="MultiLine" Columns="60" Rows="15" />
	<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtContent" ErrorMessage="내용을 넣어 주세요">*</asp:RequiredFieldValidator></td></tr>
<tr><td>아바타</td><td><asp:CheckBox id="chkboxUseAvatar" runat="server" Text="아바타 보이기" />
	<asp:RadioButtonList id="rdobtnlstAvatarExp" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow" /></td></tr>
<tr><td>첨부 파일<br />(HTML 본문에서 $$파일이름$$)</td><td>
	<input type="file" id="File1" runat="server" /><br />
	<input type="file" id="File2" runat="server" /><br />
	<input type="file" id="File3" runat="server" /><br />
	<input type="file" id="File4" runat="server" /><br />
	<input type="file" id="File5" runat="server" /><br />
	<input type="file" id="File6" runat="server" /><br />
	<input type="file" id="File7" runat="server" /><br />
	<input type="file" id="File8" runat="server" /><br />
</td></tr>
<tr><td></td><td><asp:CheckBox id="chkBox" runat="server" Checked="true" Text="전에 올린 첨부 파일 남기기" /></td></tr>
</table>
<input type="submit" id="btnWriteAndList" runat="server" value="고치고 목록으로" />
<input type="submit" id="btnWriteAndBefore" runat="server" value="고치고 돌아가기" />
