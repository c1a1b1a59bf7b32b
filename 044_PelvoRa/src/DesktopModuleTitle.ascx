<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.DesktopModuleTitle" %>
<asp:HyperLink id="hyplnkEdit" runat="server">편집</asp:HyperLink>
