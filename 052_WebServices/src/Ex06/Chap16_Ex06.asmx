<%@ WebService Language="C#" Class="WebServices.Ex06.Chap16_Ex06" %>
