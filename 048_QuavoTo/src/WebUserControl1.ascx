<%@ Control language="c#" AutoEventWireup="false" Inherits="QuavoTo.WebUserControl1" %>
