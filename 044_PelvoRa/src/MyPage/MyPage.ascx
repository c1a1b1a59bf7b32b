<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.UserMessageManage" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<%@ Register TagPrefix="pelvora" TagName="UserMessageContent" Src="~/MyPage/UserMessageContent.ascx" %>
<table border="0" cellspacing="0" cellpadding="3" width="100%">
<tr><td>받는 사람 ID <asp:TextBox id="txtReciveUserID" runat="server" MaxLength="12" />
<asp:DropDownList id="drpdnlstAddressBook" runat="server" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtReciveUserID" ErrorMessage="받는 사람 ID를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td><asp:TextBox id="txtMessage" runat="server" TextMode="MultiLine" Rows="3" Columns="50" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtMessage" ErrorMessage="메세지를 입력하세요." Display="Dynamic" />
<asp:Button id="btnSend" runat="server" Text="보내기" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" /></td></tr>
<tr><td><asp:PlaceHolder id="placehdrTopPager" runat="server" /></td></tr>
<tr><td>
<mwl:PagerSkinGrid id="pgrskngrdMessageList" runat="server" AllowPaging="true" AllowCustomPaging="true" EnableExportPager="true" AutoGenerateColumns="false" ShowHeader="false" Width="100%">
<Columns><asp:TemplateColumn><ItemTemplate><pelvora:UserMessageContent runat="server" content='<%# Container.DataItem %>' /></ItemTemplate></asp:TemplateColumn></Columns>
</mwl:PagerSkinGrid>
</td></tr>
<tr><td><asp:PlaceHolder id="placehdrBottomPager" runat="server" /></td></tr>
</table>
