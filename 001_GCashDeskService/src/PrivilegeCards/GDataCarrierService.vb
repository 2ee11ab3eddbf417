' Answers the platform's request for the applications on a data carrier in the privilege cards
' context. It returns Nothing for a missing carrier or carrier id. Otherwise it fetches the most
' recently read permission data for the login, product operation and carrier from
' GLastReadPermissionData. No application list is returned on any path.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace PrivilegeCards
  Public Class GDataCarrierService
    Inherits DataCarrierService

    Private Enum LocalizationEnum
      PrivilegeCards = 0
    End Enum

    ''' <summary>
    ''' Message domain used by FindMessage for the privilege cards text.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 21
    Private Const _cApplicationId As String = "PrivilegeCards"

    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

#Region "Singleton"

    Private Sub New()
    End Sub

    Private Shared _myInstance As GDataCarrierService
    ''' <summary>
    ''' Shared singleton, created on the first read of MyInstance and reused after that.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance As GDataCarrierService
      Get
        If _myInstance Is Nothing Then _myInstance = New GDataCarrierService
        Return _myInstance
      End Get
    End Property

#End Region
    Public Overrides Function GetApplications(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As Skidata.CashDeskServices.ShiftView, ByVal transaction As Skidata.CashDeskServices.TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal dataCarrier As Skidata.CashDeskServices.DataCarrierView) As Skidata.CashDeskServices.DataCarrierApplicationView()

      ' Without a carrier, or with an empty carrier id, there is nothing to look up.
      If dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) Then
        Return Nothing
      End If

      ' The permission data is the last one read for this login, product operation and carrier.
      Dim gApplications As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)

      ' No permission data
      If String.IsNullOrEmpty(gApplications.SerialNumberAndChipId) Then
        ' An empty serial number and chip id means no permission data was read.
        Return Nothing
      End If

      Return Nothing

    End Function

  End Class
End Namespace
