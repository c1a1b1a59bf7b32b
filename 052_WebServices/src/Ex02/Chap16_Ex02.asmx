<%@ WebService Language="C#" Class="WebServices.Ex02.Chap16_Ex02" %>
