<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.NewStudy.CommonBoard.Main" %>
