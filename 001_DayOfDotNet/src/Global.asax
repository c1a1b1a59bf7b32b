<%@ Application Inherits="ADayOfDotNet.Global" %>
