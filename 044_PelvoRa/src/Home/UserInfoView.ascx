<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.UserInfoView" %>
<%@ Register TagPrefix="avatar" TagName="AvatarPlugIn" Src="~/Avatar/AvatarPlugIn.ascx" %>
<asp:PlaceHolder id="PlaceHolder1" runat="server">
로그인하시면 아바타와 새 메일을 볼 수 있습니다.
</asp:PlaceHolder>
<asp:PlaceHolder id="PlaceHolder2" runat="server">
<avatar:AvatarPlugIn id="AvatarPlugIn1" runat="server" /><br>
새 메일 <%= _recivedNewMailCount %>통<br>
새 메세지 <%= _newMessageCount %>개
</asp:PlaceHolder>
