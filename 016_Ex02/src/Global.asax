<%@ Application Inherits="Ex02.Global" %>
