<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.MyPage.MyPageLeftMenu" %>
<asp:HyperLink id="hyplnkAvatar" runat="server" NavigateUrl="/DesktopDefault.aspx?pageid=72">아바타</asp:HyperLink><br>
<asp:HyperLink id="hyplnkReadMail" runat="server">메일읽기</asp:HyperLink><br>
<asp:HyperLink id="hyplnkWriteMail" runat="server">메일쓰기</asp:HyperLink><br>
<asp:HyperLink id="hyplnkAvatarManage" runat="server">아바타설정</asp:HyperLink><br>
<asp:HyperLink id="hyplnkMessage" runat="server">메세지관리</asp:HyperLink>
