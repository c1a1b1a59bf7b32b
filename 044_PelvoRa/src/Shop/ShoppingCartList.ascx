<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.ShoppingCartList" %>
