<%@ Control Language="C#" AutoEventWireup="true" Inherits="PelvoRa.MyPage.UserMessageContent" %>
<table border="0" cellspacing="0" cellpadding="2" width="100%">
<tr><td><asp:Label id="lblSendUserID" runat="server" /> (<asp:Label id="lblName" runat="server" />) <asp:HyperLink id="hyplnkEmail" runat="server" /></td>
<td align="right"><asp:Label id="lblRecivedDate" runat="server" /> <asp:LinkButton id="lnkbtnDelete" runat="server" CausesValidation="false">삭제</asp:LinkButton></td></tr>
<tr><td colspan="2"><asp:Label id="lblContent" runat="server" /></td></tr>
</table>
