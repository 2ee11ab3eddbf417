' Supplies the invoice reports a cash desk prints for transactions with a business (B2B) customer,
' as a singleton override of the base transaction service. Each of the three public overrides
' checks the transaction, then calls GetB2BInvoice. GetB2BInvoice loads the contract customer from
' the id and turns its delivery-note settings into at most one InvoiceReportView. The
' end-of-transaction path passes onDemand False, and the two on-demand paths pass True, which
' changes how ProductionMode is filled.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace B2BCustomerFeature
    Public Class GTransactionService
        Inherits TransactionService

        ''' <summary>
        ''' Message domain passed with every LocalizationEnum value when looking up localized text.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 3

        ''' <summary>
        ''' Created on first read of MyInstance and returned unchanged on every later read.
        ''' </summary>
        Private Shared _myInstance As GTransactionService

        Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Sub New()

        End Sub

        ''' <summary>
        ''' The constructor is private, so this property is the only way to get an instance.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance As GTransactionService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GTransactionService()
                End If
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, not an empty array, when there is no transaction or it has no B2B
        ''' customer id; otherwise returns GetB2BInvoice's array, which may be empty.
        ''' </summary>
        Public Overrides Function GetInvoiceReportsForEndTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As InvoiceReportView()
            If transaction Is Nothing OrElse String.IsNullOrEmpty(transaction.B2BCustomerId) Then
                Return Nothing
            End If

            Return GetB2BInvoice(transaction.B2BCustomerId, False)
        End Function

        ''' <summary>
        ''' Returns an empty array when the contract customer is not found or DeliveryNoteValid is
        ''' not True, and a one-element array otherwise.
        ''' </summary>
        Private Function GetB2BInvoice(ByVal B2BCustomerId As String, onDemand As Boolean) As InvoiceReportView()
            Dim list As New List(Of InvoiceReportView)()
            Dim contractCustomer As New GData.GContractCustomer()
            ' The B2B id is split into company code and code, which FindContractCustomer uses to
            ' fill contractCustomer.
            If GGlobal.MyGData.FindContractCustomer(GBasic.GGBasic.GetCompanyCodeFromId(B2BCustomerId), GBasic.GGBasic.GetCodeFromId(B2BCustomerId), contractCustomer) Then
                If contractCustomer.DeliveryNoteValid.Value = True Then
                    Dim invoiceReportView As New InvoiceReportView()
                    invoiceReportView.Id = "B2BCustomerInvoice"
                    invoiceReportView.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.B2BCustomerInvoice)

                    ' SmallDeliveryNote wins over BigDeliveryNote; if both are 0, delParam stays 0
                    ' and every flag test below gives False.
                    Dim delParam As GData.GDeclaration.EDeliveryNoteProperties
                    delParam = 0
                    If contractCustomer.SmallDeliveryNote <> 0 Then
                        delParam = contractCustomer.SmallDeliveryNote
                    Else
                        If contractCustomer.BigDeliveryNote <> 0 Then
                            delParam = contractCustomer.BigDeliveryNote
                        End If
                    End If

                    ' Or evaluates both sides. Example: SmallDeliveryNote 0 and BigDeliveryNote
                    ' 288 (256+32) give delParam 288; bit 256 is set, so even with onDemand False,
                    ' ProductionMode comes from ConvertDeliveryMode(288), AddresseeCapture is True
                    ' and KeycardSerialNumberDisplay is False because 288 And 64 is 0.
                    If onDemand = True Or (delParam And 256) = 256 Then
                        invoiceReportView.ProductionMode = HelperModule.ConvertDeliveryMode(delParam)
                    Else
                        invoiceReportView.ProductionMode = 0
                    End If

                    ' HasFlag tests bit 16384 the same way the And masks below test bits 64 and
                    ' 32.
                    invoiceReportView.WithConfirmation = delParam.HasFlag(CType(16384, GData.GDeclaration.EDeliveryNoteProperties))
                    invoiceReportView.KeycardSerialNumberDisplay = (delParam And 64) = 64
                    invoiceReportView.AddresseeCapture = (delParam And 32) = 32
                    invoiceReportView.CopiesQuantity = contractCustomer.DeliveryNoteCopyQuantity

                    list.Add(invoiceReportView)
                End If
            End If

            Return list.ToArray()
        End Function

        ''' <summary>
        ''' If there is no contract customer, delivery notes are not valid, or a big delivery note
        ''' is set, this calls GetB2BInvoice with onDemand True; that call still returns an empty
        ''' array when the customer is missing or invalid. If only a small delivery note is
        ''' configured, it returns Nothing.
        ''' </summary>
        Public Overrides Function GetInvoiceReportsOnDemandWithStandardFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            If transaction Is Nothing Then
                Return Nothing
            End If

            Dim contractCustomer = HelperModule.GetB2BCustomerFromTransaction(transaction)

            If contractCustomer Is Nothing OrElse contractCustomer.DeliveryNoteValid.Value = False OrElse contractCustomer.BigDeliveryNote <> 0 Then
                Return GetB2BInvoice(transaction.B2BCustomerId, True)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Mirrors the standard-format override, but a small delivery note, not a big one, allows
        ''' the report.
        ''' </summary>
        Public Overrides Function GetInvoiceReportsOnDemandWithReducedFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            If transaction Is Nothing Then
                Return Nothing
            End If

            Dim contractCustomer = HelperModule.GetB2BCustomerFromTransaction(transaction)

            If contractCustomer Is Nothing OrElse contractCustomer.DeliveryNoteValid.Value = False OrElse contractCustomer.SmallDeliveryNote <> 0 Then
                Return GetB2BInvoice(transaction.B2BCustomerId, True)
            Else
                Return Nothing
            End If
        End Function



#Region "Nested type: LocalizationEnum"

        ''' <summary>
        ''' Values are numbered in sequence from Addressee = 12, and blank lines do not break the
        ''' count. For example, Sender is 13 and HPage is 20.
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

#End Region
    End Class
End Namespace
