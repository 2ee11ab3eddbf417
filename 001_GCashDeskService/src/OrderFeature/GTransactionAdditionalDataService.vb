' Adjusts transaction-level attributes for order transactions, and maps a transaction to its order
' number. In Capture mode, it takes the B2B customer service's attribute types and fills the
' "Voucher" attribute with the order's number, then locks it. It also offers a lookup that turns a
' numeric transaction id into a formatted order id through its sale operation.
Imports GData
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace OrderFeature

  Public Class GTransactionAdditionalDataService
    Inherits TransactionAdditionalDataService

#Region "Singleton"

    Private Sub New()
    End Sub

    Private Shared _myInstance As GTransactionAdditionalDataService
    Public Shared ReadOnly Property MyInstance As GTransactionAdditionalDataService
      Get
        If _myInstance Is Nothing Then _myInstance = New GTransactionAdditionalDataService
        Return _myInstance
      End Get
    End Property

#End Region
    Public Overrides Function GetTransactionAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As AttributeTypeView()

      ' Only Capture-mode transactions get attributes. Everything else falls to Nothing at the
      ' end.
      If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then

        Dim attributes As AttributeTypeView()
        attributes = B2BCustomerFeature.GTransactionAdditionalDataService.MyInstance.GetTransactionAttributeTypes(login, shift, transaction)
        If attributes IsNot Nothing Then

          For Each currentAttribute As AttributeTypeView In attributes
            ' The list is returned at the first "Voucher" attribute whose order is found. If none
            ' is found, Nothing is returned even when the B2B service gave attributes.
            If currentAttribute.Id = "Voucher" Then
              Dim order As OrderView = OrderServiceManager.MyInstance.GetOrder(login, transaction.OrderId)
              If Not order Is Nothing Then
                Dim prefix As GBasic.GBString
                ' The child code part of the order id is preferred. When it is empty, the full
                ' order id becomes the default.
                prefix = GBasic.GGBasic.GetChildCodeFromId(order.Id)
                currentAttribute.DefaultValue = IIf(String.IsNullOrEmpty(prefix.Value), order.Id, prefix.Value)
                currentAttribute.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly
                Return attributes
              End If
            End If
          Next currentAttribute
        End If
      End If

      Return Nothing

    End Function

    ''' <summary>
    ''' transactionId must be numeric text, since CInt raises an exception otherwise.
    ''' </summary>
    Public Function GetNotFormatedOrderNumberForTransaction(ByVal transactionId As String) As String

      Dim gsOperation As New GSale.GSOperation
      ' The order id is built only when the sale operation exists and carries both an order
      ' company code and an order code. Otherwise the result is Nothing.
      If MyGSale.FindSOperationTransaction(CInt(transactionId), gsOperation) AndAlso Not String.IsNullOrEmpty(gsOperation.OrderCompanyCode.Value) AndAlso Not String.IsNullOrEmpty(gsOperation.OrderCode.Value) Then
        Return GBasic.GGBasic.FormatId(gsOperation.OrderCompanyCode, gsOperation.OrderCode)
      End If
      Return Nothing

    End Function
  End Class

End Namespace
