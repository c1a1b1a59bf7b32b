<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.WebmailLeftMenu" %>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td><asp:HyperLink id="hyplnkWrite" runat="server">메일 쓰기</asp:HyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkReadMail" runat="server">받은 편지함</asp:HyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkSentMailBox" runat="server">보낸 편지함</asp:HyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkWastebasketMailBox" runat="server">지운 편지함</asp:HyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkReceptionCheck" runat="server">수신 확인</asp:HyperLink></td></tr>
<tr><td><asp:HyperLink id="hyplnkDirectory" runat="server">주소록</asp:HyperLink></td></tr>
</table>
