<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubSubMain" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<asp:PlaceHolder id="placehdrClubSubMain" runat="server" />
