<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Contacts" %>
<asp:DataGrid id="myDataGrid" runat="server" />
