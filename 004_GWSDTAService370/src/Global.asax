<%@ Application Inherits="GWSDTAService370.Global" Language="C#" %>
