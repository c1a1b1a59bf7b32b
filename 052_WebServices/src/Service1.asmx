<%@ WebService Language="C#" Class="WebServices.Service1" %>
