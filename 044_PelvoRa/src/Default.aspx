<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.CDefault" %>
