<%@ Application Inherits="QuavoTo.Global" %>
