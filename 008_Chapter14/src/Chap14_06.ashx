<%@ WebHandler Language="C#" Class="Chapter14.Ex06.HttpHandler1" %>
