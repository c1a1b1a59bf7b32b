<%@ WebHandler Language="C#" Class="PelvoRa.NewStudy.DownloadBoard.GetDownloadFile" %>
