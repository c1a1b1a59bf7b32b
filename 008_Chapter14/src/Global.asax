<%@ Application Inherits="Chapter14.Global" %>
