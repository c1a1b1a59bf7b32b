<%@ WebHandler Language="C#" Class="Chapter14.Ex08.Chap14_08" %>
