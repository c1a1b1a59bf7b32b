<%@ Application Inherits="Chapter19.Global" %>
