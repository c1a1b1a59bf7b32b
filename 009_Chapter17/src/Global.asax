<%@ Application Inherits="Chapter17.Global" %>
