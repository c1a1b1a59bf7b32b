<%@ Page language="c#" AutoEventWireup="false" Inherits="QuavoTo.UseMailMessage.AspNetMail" %>
