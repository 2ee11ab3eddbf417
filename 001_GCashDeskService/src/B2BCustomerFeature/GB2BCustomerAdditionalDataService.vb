Imports Skidata.CashDeskServices

Namespace B2BCustomerFeature
  ''' <summary>
  ''' The B2B customer additional data service of the cash desk. The plug-in only registers it; it
  ''' adds nothing to the base behaviour.
  ''' </summary>
  Public Class GB2BCustomerAdditionalDataService
    Inherits B2BCustomerAdditionalDataService

    Private Sub New()

    End Sub

    '@ PUBLIC PROPERTIES *******************************************************

    Private Shared _myInstance As GB2BCustomerAdditionalDataService
    Public Shared ReadOnly Property MyInstance() As GB2BCustomerAdditionalDataService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GB2BCustomerAdditionalDataService
        End If
        Return _myInstance
      End Get
    End Property

  End Class
End Namespace
