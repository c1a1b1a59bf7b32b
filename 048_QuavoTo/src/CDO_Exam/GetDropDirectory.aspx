<%@ Page language="c#" AutoEventWireup="false" Inherits="QuavoTo.CDO_Exam.CdoGetDropDirectory" %>
