<%@ WebHandler Language="C#" Class="PelvoRa.Clubs.Board.GetClubImage" %>
