<%@ Application Inherits="WebServices.Global" %>
