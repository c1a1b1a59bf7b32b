<%@ WebHandler Language="C#" Class="PelvoRa.WebMail.DownloadMailAttach" %>
