<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.SubClubMenu" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<div>
<asp:Image id="imgClass" runat="server" /> <asp:Label id="lblClass" runat="server" /> &gt; <b><asp:Label id="lblClubName" runat="server" /></b>
| <asp:HyperLink id="hyplnkSubClubHome" runat="server">클럽 홈</asp:HyperLink>
| <asp:HyperLink id="hyplnkMemberList" runat="server">회원 목록</asp:HyperLink>
| <asp:HyperLink id="hyplnkJoinInfoModify" runat="server">가입정보 수정</asp:HyperLink>
| <asp:HyperLink id="hyplnkClubWithdrawal" runat="server">클럽 탈퇴</asp:HyperLink>
<asp:HyperLink id="hyplnkClubManagement" runat="server" Visible="false">| 클럽 관리</asp:HyperLink>
| <asp:DropDownList id="drpdnlstMenuList" runat="server" AutoPostBack="true" />
</div>
