<%@ Application Inherits="Chapter04.Global" %>
