' Supplies one lazily created instance of a touch screen service, whose touch screen right is
' built from whether the global device reports that a touch screen is used.
Imports Skidata.CashDeskServices
Public Class GTouchScreenService
    Inherits Skidata.Services.TouchScreenService
    Private Shared _myInstance As GTouchScreenService
    ''' <summary>
    ''' The private constructor makes callers obtain the instance through MyInstance.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared ReadOnly Property MyInstance() As GTouchScreenService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GTouchScreenService
            End If
            Return _myInstance
        End Get
    End Property

    Public Overrides Function GetTouchScreenRight() As Skidata.Services.ValidationView
        Return New Skidata.Services.ValidationView(GGlobal.MyGDevice.TouchScreenIsUsed)
    End Function
End Class
