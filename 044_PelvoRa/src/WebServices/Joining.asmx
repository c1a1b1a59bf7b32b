<%@ WebService Language="C#" Class="PelvoRa.WebServices.Joining" %>
