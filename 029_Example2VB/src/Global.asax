<%@ Application Inherits="Example2VB.Global" %>
