<%@ Application Inherits="Chapter02.Global" %>
