<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.DownloadBoard.Write" %>
<html><body><form runat="server"></form></body></html>
