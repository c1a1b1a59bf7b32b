<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.WithdrawFormClub" %>
