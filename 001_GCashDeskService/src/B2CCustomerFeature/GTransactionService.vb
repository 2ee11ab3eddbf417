' Extends the cash desk transaction service so that a product operation added while a customer is
' chosen as sale attribute is stamped with that customer. AddProductOperation reads the customer
' from the GProductAdditionalDataService singleton. It then writes the customer's company code and
' code into the stored sale operation, rebuilds the operation label and saves it. In every other
' case the base implementation runs, so the customer must be set through SetSaleAttribute before
' the operation is added.
Imports Skidata.CashDeskServices
Imports GBasic
Imports GSale
Imports Skidata.Services
Imports GGCLient

Namespace B2CCustomerFeature
    Public Class GTransactionService
        Inherits TransactionService


#Region "Localization"

        ''' <summary>
        ''' Message domain used with LocalizationEnum values when looking up texts through
        ''' MyGMessage.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 3

        ''' <summary>
        ''' Numbering starts at 12 and each later member adds one, e.g. Sender is 13 and
        ''' HDeliveryNote is 14; inserting or moving a member shifts every following message number.
        ''' </summary>
        Private Enum LocalizationEnum
            Addressee = 12
            Sender
            HDeliveryNote
            HOrder
            HDate
            HB2BCustomer
            HB2CCustomer
            HReference
            HPage
            DReference
            DDesignation
            DTicketNumber
            DStart
            DEnd
            DQuantity
            DUnitPrice
            DUnitPriceWithoutTax
            DTax
            DAmount
            DAmountWithoutTax
            TaxesCalculation
            HTax
            HTotalTaxFree
            HTotalTax
            FTotalTaxFree
            FTotalTax
            FTotalTTC
            FTotal
            PaymentDetail
            HPaymentType
            HAmount
            BankReference
            ValidateInvoiceAddressee
            AddresseeName
            AddresseeAddress1
            AddresseeAddress2
            AddresseeAddress3
            AddresseeZipCode
            AddresseeTown
            AddresseeComment
            Product
            Quantity
            UnitPrice
            Tax
            Amount
            PPrinterLabel
            PUserLabel
            TransactionNumber
            HOrderInvoice
            Delivery
            HomeDelivery
            AlreadyCancelled
            IssuingErrorsAlreadyCancelled
            AdditionalProductCannotBeCancelled
            IssuingProductCannotBeRemoved
            DisplayToPayMessage
            DisplayToRefundMessage
            ProductOperationCannotBeCancelled
            Transaction
            ProductOperationCannotBeRemoved
            CancellationsCannotBeRemoved
            AdditionalProductCannotBeRemoved
            CancellationsCannotBeCancelled
            ProductOperationAlreadyCancelledByIssuingErrors
            NegativeProductOperationCannotBeCancelled
            TransactionReportTitle
            CapitalCompany
            SiretCompany
            ActivityCompany
            TaxIdCompany
            DepositProductOperationCannotBeRemoved
            DepositProductOperationCannotBeCancelled
        End Enum

        Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
            Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

#End Region

        ''' <summary>
        ''' Private, so the class is only reached through MyInstance.
        ''' </summary>
        Private Sub New()
            MyBase.New()

        End Sub

#Region "Singleton implementation"

        Private Shared _myInstance As GTransactionService

        Public Shared ReadOnly Property MyInstance() As GTransactionService
            Get
                ' Created on first access; the same instance is returned every time after that.
                If (_myInstance Is Nothing) Then
                    _myInstance = New GTransactionService()
                End If
                Return _myInstance
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Adds a product operation to a transaction.
        ''' </summary>
        ''' <param name="login">The current user's login data</param>
        ''' <param name="shift">The current user's shift data</param>
        ''' <param name="transaction">The current transaction data</param>
        ''' <param name="productOperation">The product-operation to add to transaction</param>
        ''' <returns>Results containing the status of transaction after product operation is added</returns>
        ''' <remarks>
        ''' If there is a B2CCustomer from Sale Attribute, the b2c customer is updated in product-operation.
        ''' </remarks>
        Public Overrides Function AddProductOperation(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidationView
            ' With no operation, in modification mode, or with no customer chosen, the base
            ' implementation handles the call.
            If (productOperation Is Nothing OrElse HelperModule.IsProductAttributesModification(productOperation) OrElse GProductAdditionalDataService.MyInstance.B2CCustomerFromSaleAttribute Is Nothing) Then
                Return MyBase.AddProductOperation(login, shift, transaction, productOperation)
            End If

            ' The sale operation is loaded from the database for this product operation; when none
            ' is found, the code falls through to the base implementation at the end.
            Dim lSOperation As GSOperation = HelperModule.GetSOperationFromDatabase(login, shift, transaction, productOperation)
            If (Not lSOperation Is Nothing) Then
                ' The chosen customer's company code and code are copied as values into the stored
                ' operation.
                lSOperation.ClientCompanyCode.Value = GProductAdditionalDataService.MyInstance.B2CCustomerFromSaleAttribute.CompanyCode.Value
                lSOperation.ClientCode.Value = GProductAdditionalDataService.MyInstance.B2CCustomerFromSaleAttribute.Code.Value
                Dim lTicket As GData.GTicket = HelperModule.GetTicketFrom(productOperation)
                Dim lGPriceGroup As GData.GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)
                Dim lGClient As GClient = Nothing
                ' The client is reloaded from those codes for the label; if it cannot be found,
                ' the label simply omits the client part.
                If (Not String.IsNullOrEmpty(lSOperation.ClientCode.Value)) Then
                    lGClient = New GClient
                    If (Not MyGClient.FindClient(lSOperation.ClientCompanyCode, lSOperation.ClientCode, lGClient)) Then
                        lGClient = Nothing
                    End If
                End If
                'Prepare Label
                lSOperation.Label.Value = MyGData.GetLabel(lTicket)
                ' The label is rebuilt from the ticket label, then the optional price group label,
                ' then the validity label, then the optional client label, each joined by " - ".
                If Not lGPriceGroup Is Nothing Then
                    lSOperation.Label.Value &= " - " & MyGData.GetLabel(lGPriceGroup)
                End If
                lSOperation.Label.Value &= " - " & MakeValidityLabel(lSOperation)
                If Not lGClient Is Nothing Then
                    lSOperation.Label.Value &= " - " & MyGData.GetLabel(lGClient)
                End If
                ' Update receives True only when BeginPersistenceWasCalled is False; a failed
                ' update returns a failed result carrying the current exception text.
                If (Not lSOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)) Then
                    Return New ValidationView(False, GetExceptionString())
                End If
                ' Success here skips the base implementation entirely.
                Return New ValidationView(True)
            End If
            'Return base implementation result
            Return MyBase.AddProductOperation(login, shift, transaction, productOperation)
        End Function

    End Class
End Namespace
