''' <summary>
''' Gives the ReportClass base the fixed identity of ReducedInvoiceReport.rpt. ResourceName returns
''' the bare name, FullResourceName the name qualified with GCashDeskService, and NewGenerator True.
''' Because each setter has an empty body, code that assigns these properties leaves them unchanged.
''' </summary>
Public Class ReducedInvoiceReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "ReducedInvoiceReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "GCashDeskService.ReducedInvoiceReport.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
