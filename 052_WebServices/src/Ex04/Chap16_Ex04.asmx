<%@ WebService Language="C#" Class="WebServices.Ex04.Chap16_Ex04" %>
