<%@ WebService Language="C#" Class="WebServices.Ex07.Chap16_Ex07" %>
