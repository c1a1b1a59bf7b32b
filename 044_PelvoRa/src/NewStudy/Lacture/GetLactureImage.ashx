<%@ WebHandler Language="C#" Class="PelvoRa.NewStudy.Lacture.GetLactureImage" %>
