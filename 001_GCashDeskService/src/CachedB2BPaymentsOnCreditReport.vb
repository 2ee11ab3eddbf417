' Acts as a cache-aware factory for B2BPaymentsOnCreditReport. CreateReport builds a fresh report,
' and the remaining members give the caching layer fixed answers: cacheable, logon info not
' shared, no custom key, and the timeout from CachedReportConstants.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedB2BPaymentsOnCreditReport
	Inherits Component
	Implements ICachedReport

	Public Sub New()
		MyBase.New()
	End Sub

	Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport 
		Dim document As B2BPaymentsOnCreditReport = New B2BPaymentsOnCreditReport
		' Passing on this component's Site gives the new report the same container services.
		document.Site = MyBase.Site
		Return document
	End Function

	Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
		' Returns Nothing, so no extra key part is supplied.
		Return Nothing
	End Function

	''' <summary>
	''' Setters here and below discard values, so the getters' fixed results always apply.
	''' </summary>
	Public Overridable Property IsCacheable As Boolean Implements ICachedReport.IsCacheable
		Get
			Return True
		End Get
		Set
		End Set
	End Property

	Public Overridable Property ShareDBLogonInfo As Boolean Implements ICachedReport.ShareDBLogonInfo
		Get
			Return False
		End Get
		Set
		End Set
	End Property

	Public Overridable Property CacheTimeOut As TimeSpan Implements ICachedReport.CacheTimeOut
		Get
			Return CachedReportConstants.DEFAULT_TIMEOUT
		End Get
		Set
		End Set
	End Property
End Class
