<%@ Page Language="C#" AutoEventWireup="false" Inherits="Ex02.WebForm1" %>
