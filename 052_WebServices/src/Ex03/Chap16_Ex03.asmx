<%@ WebService Language="C#" Class="WebServices.Ex03.Chap16_Ex03" %>
