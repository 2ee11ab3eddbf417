''' <summary>
''' Binds the Crystal Reports engine to the layout embedded as GCashDeskService.Error_rpt.rpt, which
''' ReportClass loads by FullResourceName. The setters ignore any assigned value, so the resource
''' names and the NewGenerator flag always return the constants given here.
''' </summary>
Public Class Error_rpt
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "Error_rpt.rpt"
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
            Return "GCashDeskService.Error_rpt.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property
End Class
