<%@ WebService Language="C#" Class="GWSDTAService370.ContractorWebService, GWSDTAService370" %>
