<%@ WebService Language="C#" Class="WebServices.Ex05.Chap16_Ex05" %>
