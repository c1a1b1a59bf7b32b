<%@ Page Language="C#" AutoEventWireup="true" Inherits="CustomControls.Default" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Start" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex01" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex02" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex05" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex06" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex07" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex08" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex09" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex10" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex11" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex12" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex13" Assembly="CustomControls" %>
<%@ Register TagPrefix="cc" Namespace="CustomControls.Ex14" Assembly="CustomControls" %>
<html>
<head><title>CustomControls</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="Events" runat="server" EnableViewState="false" />
<cc:ControlStart1 id="ControlStart1" runat="server" />
<cc:ControlStart2 id="ControlStart2" runat="server" Text="ControlStart2" /><br>
<cc:ControlStart3 id="ControlStart3" runat="server" Text="ControlStart3" FontBold="true" FontItlic="true" FontSize="Large" FontColor="Blue" />
<cc:HelloControl id="HelloControl" runat="server" />
<cc:HelloWebControl id="HelloWebControl" runat="server" Text="HelloWebControl" />
<cc:ViewLifeCycle id="ViewLifeCycle" runat="server" /><br>
<cc:WebControlStart1 id="WebControlStart1" runat="server" /><br>
<cc:WebControlStart2 id="WebControlStart2" runat="server" /><br>
<cc:WebControlStart3 id="WebControlStart3" runat="server" /><br>
<cc:WebControlStart4 id="WebControlStart4" runat="server" /><br>
<cc:WebCustomControl1 id="WebCustomControl1" runat="server" Text="WebCustomControl1" /><br>
<cc:Ex01_Control id="Ex01" runat="server" />
<cc:Ex02_Control id="Ex02" runat="server" Text="<h3>Ex02_Control</h3>" />
<cc:Ex05_Control id="Ex05" runat="server" Text="Ex05_Control" FontBold="true" FontSize="Small" FontColor="Red" />
<cc:Ex06_Control id="Ex06" runat="server" /><br>
<cc:Ex07_Control id="Ex07" runat="server" /><br>
<cc:Ex08_Control id="Ex08" runat="server" />
<cc:Ex09_Control id="Ex09" runat="server" OnAddCalculated="Ex09_AddCalculated" OnSubCalculated="Ex09_SubCalculated" />
<cc:Ex10_Control id="Ex10" runat="server" OnItemCommand="Ex10_ItemCommand" OnIndexChanged="Ex10_IndexChanged" /><br>
<cc:Ex11_Control id="Ex11" runat="server" OnTextChanged="Ex11_TextChanged" /><br>
<cc:Ex12_Control id="Ex12" runat="server" OnTextChanged="Ex12_TextChanged" OnIndexChanged="Ex12_IndexChanged" /><br>
<cc:Ex13_Control id="Ex13" runat="server" OnClick="Ex13_Click" />
<cc:Ex14_Control id="Ex14" runat="server" OnAddCalculated="Ex14_AddCalculated" OnSubCalculated="Ex14_SubCalculated" />
</form>
</body>
</html>
