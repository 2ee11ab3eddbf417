' Applies order-specific rules to cash desk transactions. Transactions in Capture or Print order
' mode may not be finished as a quote. At the end of a transaction, one "OrderInvoice" report is
' defined for those modes, unless the transaction belongs to a B2B customer whose delivery note is
' valid. The invoice report's addressee capture, production mode, confirmation and copy count all
' come from client configuration flags.
Imports GData
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace OrderFeature

  Public Class GTransactionService
    Inherits TransactionService

    Private Enum LocalizationEnum
      FunctionNotAllowed = 0
    End Enum

    ''' <summary>
    ''' Message domain for FindMessage, which supplies the refusal text.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 0

    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

#Region "Singleton"

    Private Sub New()
    End Sub

    Private Shared _myInstance As GTransactionService
    Public Shared ReadOnly Property MyInstance As GTransactionService
      Get
        If _myInstance Is Nothing Then _myInstance = New GTransactionService
        Return _myInstance
      End Get
    End Property

#End Region
    Public Overrides Function GetTransactionRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal [function] As TransactionFunctionEnum) As ValidationView
      Dim transactionOrderMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
      If transactionOrderMode = HelperModule.OrderModeEnum.Capture OrElse _
         transactionOrderMode = HelperModule.OrderModeEnum.Print Then
        ' Only FinishTransactionQuote is refused, with a localized message. All other functions
        ' and modes return Nothing.
        If [function] = TransactionFunctionEnum.FinishTransactionQuote Then
          Return New ValidationView(False, FindMessage(LocalizationEnum.FunctionNotAllowed))
        End If
      End If
      Return Nothing
    End Function

    Public Overrides Function GetInvoiceReportsForEndTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As InvoiceReportView()
      Dim b2BCustomer As GData.GContractCustomer

      ' The B2B check runs for transactions with no order id, or with an order id not containing
      ' "Quote". For example, an order id of "Quote12" skips it and goes on to build the invoice
      ' list.
      If transaction IsNot Nothing AndAlso (String.IsNullOrEmpty(transaction.OrderId) OrElse Not transaction.OrderId.Contains("Quote")) Then
        b2BCustomer = HelperModule.GetB2BCustomerFromTransaction(transaction)
        If b2BCustomer IsNot Nothing AndAlso b2BCustomer.DeliveryNoteValid.Value Then
          Return Nothing
        End If
      End If

      ' Outside Capture and Print modes, the list stays empty and an empty array is returned, not
      ' Nothing.
      Dim invoices As New List(Of InvoiceReportView)

      Select Case HelperModule.GetTransactionOrderMode(transaction)
        Case HelperModule.OrderModeEnum.Capture, HelperModule.OrderModeEnum.Print
          ' Define a normal delivery
          Dim invoice As New InvoiceReportView
          invoice.Id = "OrderInvoice"
          invoice.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.OrderInvoice)

          Dim deliveryMode As GData.GDeclaration.EDeliveryNoteProperties
          ' The big-invoice settings win unless they are None. Only then are the small-invoice
          ' settings used.
          If MyGClient.CConfig.BigOrderInvoice <> GData.GDeclaration.EDeliveryNoteProperties.None Then
            deliveryMode = MyGClient.CConfig.BigOrderInvoice
          Else
            deliveryMode = MyGClient.CConfig.SmallOrderInvoice
          End If

          ' The bitwise And keeps only the Addressee bit, so any non-zero result converts to True.
          invoice.AddresseeCapture = CBool(deliveryMode And GData.GDeclaration.EDeliveryNoteProperties.Addressee)

          ' Destination
          If deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.Destination) Then
            ' A production mode is derived from the flags only when Destination is set. Without
            ' it, production is Off.
            invoice.ProductionMode = HelperModule.ConvertDeliveryMode(deliveryMode)
          Else
            invoice.ProductionMode = InvoiceProductionModeEnum.Off
          End If

          invoice.WithConfirmation = deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.WithConfirmation)
          ' The copy count is taken as configured, with no range check here.
          invoice.CopiesQuantity = MyGClient.CConfig.OrderInvoiceCopyQuantity
          invoices.Add(invoice)
      End Select

      Return invoices.ToArray

    End Function

  End Class

End Namespace
