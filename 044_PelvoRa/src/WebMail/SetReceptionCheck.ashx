<%@ WebHandler Language="C#" Class="PelvoRa.WebMail.SetReceptionCheck" %>
