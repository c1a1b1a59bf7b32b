<%@ Application Inherits="PelvoRa.Global" %>
