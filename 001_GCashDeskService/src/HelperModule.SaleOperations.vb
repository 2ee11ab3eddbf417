' Converts cash-desk service views (login, shift, transaction, product and payment operations)
' into GSale.GSOperation records, and turns stored payment records back into payment views. Both
' operation conversions work the same way: they take an internal reference from the view's Id or
' from the stored operation sequence, stamp the current cash state, then fill user, company, B2B
' customer, voucher and order data by splitting composite ids into company code and code. Product
' conversion also re-links an operation to its main operation and builds a display label from
' ticket, price group, validity and B2C customer. Cash movement labels are assembled separately,
' and a mandatory term payment is computed for contract customers who do not pay at the desk. All
' paths read the shared GGlobal.MyGSale and GGlobal.MyGData state.
Imports GBasic
Imports GCashDeskService.B2BCustomerFeature

Partial Friend Module HelperModule

#Region "GSALE"
    ''' <summary>
    ''' Builds one sale operation from a product line. Returns Nothing when the transaction or
    ''' product operation is missing. Throws ApplicationException when no reference can be assigned
    ''' or the referenced main operation is not stored.
    ''' </summary>
    Friend Function GetGSOperationFrom(login As Skidata.CashDeskServices.LoginView, shift As Skidata.CashDeskServices.ShiftView, transaction As Skidata.CashDeskServices.TransactionView, productOperation As Skidata.CashDeskServices.ProductOperationView) As GSale.GSOperation
        If transaction Is Nothing OrElse productOperation Is Nothing Then Return Nothing

        Dim tmp_LastOperation As New GSale.GSOperation
        Dim InternalRef As Double
        ' A non-numeric Id means the line has no stored reference yet. It then gets the reference
        ' of the operation that FindNextOperation fills in, plus one, so if that operation has
        ' reference 41 this line gets 42.
        If Double.TryParse(productOperation.Id, InternalRef) = False Then
            If GGlobal.MyGSale.FindNextOperation(tmp_LastOperation) = False Then
                Throw New ApplicationException(GetExceptionString())
            Else
                InternalRef = tmp_LastOperation.InternalRef + 1
            End If
        End If

        Dim tmp_GSOperation As New GSale.GSOperation
        tmp_GSOperation.InternalRef = InternalRef
        ' Integer.Parse throws FormatException when the transaction Id is not integer text.
        tmp_GSOperation.TransactionCode = Integer.Parse(transaction.Id)

        ' There are five base types, chosen by the refund flag, the cancellation read from a card
        ' and OrderVoucher. Operations linked to a main operation get their link type later.
        If productOperation.Type = Skidata.CashDeskServices.ProductOperationTypeEnum.BasketRefund Then
            If productOperation.OrderVoucher Then
                tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.FridgeClear
            Else
                tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Basket
            End If
        ElseIf productOperation.Type = Skidata.CashDeskServices.ProductOperationTypeEnum.Cancellation Then
            tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.CANCEL_WITH_REFUND
        Else
            If productOperation.OrderVoucher Then
                tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Order
            Else
                tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.TicketSales
            End If
        End If

        '<NEW INCLUDE COMPANY CODE - PAYMENT>
        tmp_GSOperation.CompanyCode.Value = login.CompanyId
        '</NEW INCLUDE COMPANY CODE - PAYMENT>

        tmp_GSOperation.SCashState_InternalRef = GGlobal.MyGSale.SCashState.InternalRef

        ' User mode takes the code from the login's user id, and Supervisor mode from the login
        ' service's supervisor id. Any other mode leaves UserCode at its default.
        If login.LoginMode = Skidata.CashDeskServices.LoginModeEnum.User Then
            tmp_GSOperation.UserCode.Value = GGBasic.GetCodeFromId(login.UserId).Value
        ElseIf login.LoginMode = Skidata.CashDeskServices.LoginModeEnum.Supervisor Then
            tmp_GSOperation.UserCode.Value = GGBasic.GetCodeFromId(GLoginService.MyInstance.SupervisorId).Value
        End If

        '<NEW B2B CUSTOMER AND ORDER AND VOUCHER BEGIN>
        tmp_GSOperation.ContractCustomerCode.Value = GGBasic.GetCodeFromId(transaction.B2BCustomerId).Value

        ' Voucher and order numbers are looked up by transaction id in two separate
        ' additional-data services. The order number is then split into its code and its company
        ' code.
        tmp_GSOperation.Voucher.Value = B2BCustomerFeature.GTransactionAdditionalDataService.MyInstance.GetVoucherNumberForTransaction(transaction.Id)

        Dim OrderNumber As String = OrderFeature.GTransactionAdditionalDataService.MyInstance.GetNotFormatedOrderNumberForTransaction(transaction.Id)
        tmp_GSOperation.OrderCode.Value = GGBasic.GetCodeFromId(OrderNumber).Value
        tmp_GSOperation.OrderCompanyCode.Value = GGBasic.GetCompanyCodeFromId(OrderNumber).Value
        '<NEW B2B CUSTOMER AND ORDER END>

        '<NEW VALIDITY DATE BEGIN>
        tmp_GSOperation.ClientCompanyCode.Value = GGBasic.GetCompanyCodeFromId(productOperation.B2CCustomerId).Value
        tmp_GSOperation.ClientCode.Value = GGBasic.GetCodeFromId(productOperation.B2CCustomerId).Value

        Dim B2CCustomer As GGCLient.GClient = Nothing
        ' The B2C customer is looked up only when a client code exists. A failed lookup sets it
        ' back to Nothing, so the label built below leaves the customer out.
        If String.IsNullOrEmpty(tmp_GSOperation.ClientCode.Value) = False Then
            B2CCustomer = New GGCLient.GClient
            If GGlobal.MyGClient.FindClient(tmp_GSOperation.ClientCompanyCode, tmp_GSOperation.ClientCode, B2CCustomer) = False Then
                B2CCustomer = Nothing
            End If
        End If
        '<NEW VALIDITY DATE END>

        If String.IsNullOrEmpty(productOperation.MainProductOperationId) = False _
            AndAlso Double.TryParse(productOperation.MainProductOperationId, InternalRef) Then
            ' InternalRef is reused here and now holds the parsed main operation id. The
            ' operation's own reference was already stored above, so it is not affected.
            tmp_GSOperation.MainInternalRef = InternalRef

            Dim MainGSOperation = New GSale.GSOperation
            ' A main id that points to no stored operation is an error, not a silent unlink.
            If GGlobal.MyGSale.FindSOperation(InternalRef, MainGSOperation) = False Then
                Throw New ApplicationException(GetExceptionString())
            End If

            ' For products that are not parent-child ids, a link always points at the top of a
            ' chain. If main 10 is itself a link whose MainInternalRef is 5, this operation gets
            ' MainInternalRef 5 and CautionInternalRef 10. Otherwise MainInternalRef is 10.
            If tmp_GSOperation.MainInternalRef > 0 Then
                If GGBasic.IsParentChildId(productOperation.ProductId) = False Then
                    Dim operation As New GSale.GSOperation
                    If GGlobal.MyGSale.IsLinkOperation(MainGSOperation.OperationType) AndAlso GGlobal.MyGSale.FindSOperation(MainGSOperation.MainInternalRef, operation) Then
                        tmp_GSOperation.MainInternalRef = operation.InternalRef
                    Else
                        tmp_GSOperation.MainInternalRef = MainGSOperation.InternalRef
                    End If

                    tmp_GSOperation.CautionInternalRef = InternalRef

                    ' OperationType still holds the base type at this point. A cancellation
                    ' inherits the cash desk code and control ticket number of its main operation.
                    If GGlobal.MyGSale.IsCancelOperation(tmp_GSOperation.OperationType) Then
                        Dim tmp_LastCloseOperation As New GSale.GSOperation
                        tmp_GSOperation.CashDeskCode.Value = MainGSOperation.CashDeskCode.Value
                        tmp_GSOperation.NumControlTicket = MainGSOperation.NumControlTicket
                    End If
                End If
            End If

            ' The base type is replaced by a link type. Refunds become DepositFridgeClose or
            ' LinkRefund, and every other type, cancellation included, becomes DepositFridge or
            ' LinkSales. As a result, the cancel check at the end of the method only matches
            ' operations that have no main.
            If productOperation.Type = Skidata.CashDeskServices.ProductOperationTypeEnum.BasketRefund Then
                If productOperation.OrderVoucher Then
                    tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.DepositFridgeClose
                Else
                    tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.LinkRefund
                End If
            Else
                If productOperation.OrderVoucher Then
                    tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.DepositFridge
                Else
                    tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.LinkSales
                End If
            End If

            ' Quantity per main product is kept as LinkQuantity, separate from the line's own
            ' Quantity set below.
            tmp_GSOperation.LinkQuantity = productOperation.QuantityPerMainProduct
        End If

        tmp_GSOperation.Quantity = productOperation.Quantity
        ' The ticket may be Nothing. In that case the ticket fields keep their defaults and the
        ' tax rate is forced to 0 below.
        Dim ticket As GData.GTicket = GetTicketFrom(productOperation)
        If ticket IsNot Nothing Then
            tmp_GSOperation.TicketCompanyCode.Value = ticket.CompanyCode.Value
            tmp_GSOperation.TicketCode.Value = ticket.Code.Value
            tmp_GSOperation.TicketMinUnit = ticket.MinUnit
            tmp_GSOperation.TicketLabel = ticket.Label
        End If
        tmp_GSOperation.Usage = GGBasic.GetValidityUnitFromId(productOperation.ProductId)

        '<GROCERY BEGIN>
        If productOperation.VariableValue <> 0 Then
            ' Zero means no grocery unit count is given. Values outside the Int16 range make
            ' Convert.ToInt16 throw OverflowException.
            tmp_GSOperation.NumberOfUnit = Convert.ToInt16(productOperation.VariableValue)
        End If
        '<GROCERY END>

        tmp_GSOperation.PriceGroupCode.Value = GGBasic.GetCodeFromId(productOperation.PriceCategoryId).Value
        Dim priceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

        ' Main currency and transaction currency are both the product's currency, so the plain
        ' fields and the currency fields below hold equal amounts.
        tmp_GSOperation.MainCurrencyCode.Value = GGBasic.GetCodeFromId(productOperation.CurrencyId).Value
        tmp_GSOperation.CurrencyCode.Value = GGBasic.GetCodeFromId(productOperation.CurrencyId).Value
        tmp_GSOperation.TicketPrice.Value = Convert.ToDouble(productOperation.UnitPrice)
        tmp_GSOperation.CurrencyTicketPrice.Value = Convert.ToDouble(productOperation.UnitPrice)
        tmp_GSOperation.Amount.Value = Convert.ToDouble(productOperation.Amount)
        ' The amount label that follows is negated for basket refunds: an Amount of 25 is
        ' formatted as -25 in the product's currency, while Amount itself keeps its sign.
        tmp_GSOperation.CurrencyAmount.Value = tmp_GSOperation.Amount.Value

        '<RENEWAL BEGIN>
        tmp_GSOperation.Amountlabel.Value = FormatCurrency(Convert.ToDouble(CInt(IIf(productOperation.Type = Skidata.CashDeskServices.ProductOperationTypeEnum.BasketRefund, -1, 1)) * productOperation.Amount), productOperation.CurrencyId)
        '<RENEWAL END>

        ' <VALIDITY PERIODS BEGIN >
        tmp_GSOperation.StartValidityDate.Value = productOperation.ValidityStartDate
        ' With NoValidityEndDate set, the end date stays null, and MakeValidityLabel then shows
        ' only the start.
        If productOperation.NoValidityEndDate = False Then
            tmp_GSOperation.EndValidityDate.Value = productOperation.ValidityEndDate
        End If
        ' <VALIDITY PERIODS END >

        If productOperation.Deposit = True Then
            ' The deposit flag stays True when validation returns no view or a True value. Only an
            ' explicit False from validation clears it.
            Dim validationView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.ValidateDeposit(login, shift, transaction, productOperation)
            tmp_GSOperation.Deposit.Value = (validationView Is Nothing OrElse validationView.Value)

            ' <VALIDITY PERIODS BEGIN >
        Else
            tmp_GSOperation.Deposit.Value = False
            ' <VALIDITY PERIODS END >
        End If

        If ticket Is Nothing Then
            tmp_GSOperation.TaxRate.Value = 0
        Else
            ' The tax rate is taken for the ticket's tax code as of the current time. A missing
            ' rate gives 0 instead of an error.
            If GGlobal.MyGData.FindTaxRate(ticket.CompanyCode,
            ticket.TaxCode,
            New GBasic.GBDate(Now),
            tmp_GSOperation.TaxRate) = False Then
                tmp_GSOperation.TaxRate.Value = 0
            End If
        End If

        ' The label reads ticket, then price group, validity text and B2C customer, joined by " -
        ' ". The price group and customer parts are added only when those objects exist.
        tmp_GSOperation.Label.Value = GGlobal.MyGData.GetLabel(ticket)
        If priceGroup IsNot Nothing Then
            tmp_GSOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(priceGroup)
        End If
        tmp_GSOperation.Label.Value &= " - " & MakeValidityLabel(tmp_GSOperation)

        If B2CCustomer IsNot Nothing Then
            tmp_GSOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(B2CCustomer)
        End If

        ' This runs only for operations still holding a cancel type, which means ones without a
        ' main. The cash desk code is copied from an already stored operation with the same
        ' reference, if there is one.
        If GGlobal.MyGSale.IsCancelOperation(tmp_GSOperation.OperationType) Then
            Dim tmp_CAUTIONGSOperation As New GSale.GSOperation
            If GGlobal.MyGSale.FindSOperation(tmp_GSOperation.InternalRef, tmp_CAUTIONGSOperation) Then
                tmp_GSOperation.CashDeskCode.Value = tmp_CAUTIONGSOperation.CashDeskCode.Value
            End If
        End If

        Return tmp_GSOperation
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing. Deposits get the localized deposit prefix and only the
    ''' start date. Other operations add " -&gt; end" only when an end date is set and falls on a
    ''' different calendar day, so a start and end on the same day show the start alone.
    ''' </summary>
    Friend Function MakeValidityLabel(gsOperation As GSale.GSOperation) As String
        Dim strValidityLabel As String = String.Empty
        If gsOperation IsNot Nothing Then
            If gsOperation.Deposit.Value = True Then
                strValidityLabel &= FindMessage(LocalizationEnum.Deposit) & " - "
            End If
            strValidityLabel &= DateToString(gsOperation.StartValidityDate)
            If gsOperation.Deposit.Value = False AndAlso gsOperation.EndValidityDate.DateIsNull = False AndAlso DateDiff(DateInterval.Day, gsOperation.StartValidityDate.Value, gsOperation.EndValidityDate.Value) <> 0 Then
                strValidityLabel &= " -> " & gsOperation.EndValidityDate.DateFormatString()
            End If
        End If
        Return strValidityLabel
    End Function

    ''' <summary>
    ''' MakeTransactionLabel
    ''' </summary>
    ''' <param name="login">logged login</param>
    ''' <param name="contractCustomer">b2b customer, add transaction label info if the b2b customer is with order entry = true 
    ''' and if exist in gsoperation the voucher code</param>
    ''' <param name="Voucher">voucher number</param>
    ''' <param name="Order">order number, this parameter is used in order process, with imort order by ref type</param>
    ''' <param name="OrderPayment">order (payment) number, this parameter is used in order process, with imort payment order by ref type</param>
    ''' <param name="tmpSOperation">operation, add transaction label info if the operation is a cash movement back up</param>
    Friend Sub MakeTransactionLabel(login As Skidata.CashDeskServices.LoginView, contractCustomer As GData.GContractCustomer, _
                                    Voucher As GBasic.GBString, Order As GGCLient.GOrder, OrderPayment As GGCLient.GPaymentOrder, ByRef tmpSOperation As GSale.GSOperation)
        ' Only CashMovement operations are relabelled; all others are left unchanged. The label is
        ' the operation date and time, four spaces, "Adjustment" in User mode or "Transaction"
        ' otherwise, the transaction code, a colon and the amount label.
        If tmpSOperation IsNot Nothing AndAlso tmpSOperation.OperationType = GSale.GDeclaration.EOperation.CashMovement Then
            tmpSOperation.Label.Value = tmpSOperation.OperationDate.DateTimeFormatString & "    "

            'cash movement label 
            If login.LoginMode = Skidata.CashDeskServices.LoginModeEnum.User Then
                tmpSOperation.Label.Value &= FindMessage(LocalizationEnum.Adjustment)
            Else
                tmpSOperation.Label.Value &= FindMessage(LocalizationEnum.Transaction)
            End If
            tmpSOperation.Label.Value &= " " & Trim(Str(tmpSOperation.TransactionCode)) & Skidata.Internationalization.LocalizedText.Colon & " " & tmpSOperation.Amountlabel.Value

            'contract customer label (used with voucher)
            If contractCustomer IsNot Nothing AndAlso contractCustomer.Code.Value.Length > 0 Then
                tmpSOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(contractCustomer)
                If Voucher IsNot Nothing AndAlso Not String.IsNullOrEmpty(Voucher.Value) Then
                    tmpSOperation.Label.Value &= " (" & Voucher.Value & ")"
                End If
            End If

            'order label (import LinkOrders.ORDERS_BY_CODE or LinkOrders.ORDERS_BY_REF)
            If Order IsNot Nothing AndAlso Not String.IsNullOrEmpty(Order.Code.Value) Then
                ' An order with a code takes precedence, and the payment order is used only when
                ' there is none. The client name and code are added only when the client is found
                ' with a code, but the order text and number are always appended.
                Dim client As New GGCLient.GClient
                If GGlobal.MyGClient.FindClient(Order.CompanyCode, Order.Client_Code, client) AndAlso client IsNot Nothing AndAlso client.Code.Value.Length > 0 Then
                    tmpSOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(client) & " (" & client.Code.Value & ")"
                End If
                tmpSOperation.Label.Value &= " - " & FindMessage(LocalizationEnum.OrderTransactionLabel) & " (" & Order.Code.Value & ")"

                'order (payment) label (import LinkOrders.PAYMENTSORDERS_BY_REF)
            ElseIf OrderPayment IsNot Nothing AndAlso Not String.IsNullOrEmpty(OrderPayment.Code.Value) Then
                Dim client As New GGCLient.GClient
                If GGlobal.MyGClient.FindClient(OrderPayment.CompanyCode, OrderPayment.Client_Code, client) AndAlso client IsNot Nothing AndAlso client.Code.Value.Length > 0 Then
                    tmpSOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(client) & " (" & client.Code.Value & ")"
                End If
                tmpSOperation.Label.Value &= " - " & FindMessage(LocalizationEnum.OrderPaymentTransactionLabel) & " (" & OrderPayment.Code.Value & ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares the stored value with the date parsed back from its date-only text. If they are
    ''' equal, the value has no time part and only the date is returned. Otherwise hours and minutes
    ''' are appended. A null date gives an empty string.
    ''' </summary>
    Private Function DateToString(ByRef BDate As GBasic.GBDate) As String
        If BDate.DateIsNull = False Then
            Dim dateString As String = BDate.DateFormatString
            If DateDiff(DateInterval.Second, BDate.Value, CDate(dateString)) = 0 Then
                Return dateString
            Else
                Return dateString & BDate.FormatString(" hh:nn")
            End If
        Else
            Return String.Empty
        End If
    End Function

#Region "PAYMENT"

    ''' <summary>
    ''' Builds one payment or refund operation from a payment line. The internal reference rule
    ''' matches product conversion: the numeric Id if there is one, else the next reference after
    ''' the last stored one, and ApplicationException when none is found.
    ''' </summary>
    Friend Function GetGSOperationFrom(login As Skidata.CashDeskServices.LoginView, transaction As Skidata.CashDeskServices.TransactionView, paymentOperation As Skidata.CashDeskServices.PaymentOperationView) As GSale.GSOperation
        If paymentOperation Is Nothing Then Return Nothing

        Dim tmp_LastOperation As New GSale.GSOperation
        Dim InternalRef As Double
        If Double.TryParse(paymentOperation.Id, InternalRef) = False Then
            If GGlobal.MyGSale.FindNextOperation(tmp_LastOperation) = False Then
                Throw New ApplicationException(GetExceptionString())
            Else
                InternalRef = tmp_LastOperation.InternalRef + 1
            End If
        End If

        Dim tmp_GSOperation As New GSale.GSOperation
        tmp_GSOperation.InternalRef = InternalRef

        tmp_GSOperation.TransactionCode = Integer.Parse(transaction.Id)

        tmp_GSOperation.SCashState_InternalRef = GGlobal.MyGSale.SCashState.InternalRef


        If login.LoginMode = Skidata.CashDeskServices.LoginModeEnum.User Then
            tmp_GSOperation.UserCode.Value = GGBasic.GetCodeFromId(login.UserId).Value
        ElseIf login.LoginMode = Skidata.CashDeskServices.LoginModeEnum.Supervisor Then
            tmp_GSOperation.UserCode.Value = GGBasic.GetCodeFromId(GLoginService.MyInstance.SupervisorId).Value
        End If

        tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Payment

        ' The sign chooses the type: a negative amount gives Refund, and zero or positive gives
        ' Payment.
        If paymentOperation.Amount < 0 Then
            tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Refund
        End If

        '<NEW INCLUDE COMPANY CODE - PAYMENT>
        tmp_GSOperation.CompanyCode.Value = login.CompanyId

        '<NEW B2B CUSTOMER AND ORDER AND VOUCHER BEGIN>
        tmp_GSOperation.ContractCustomerCode.Value = GGBasic.GetCodeFromId(transaction.B2BCustomerId).Value

        tmp_GSOperation.Voucher.Value = B2BCustomerFeature.GTransactionAdditionalDataService.MyInstance.GetVoucherNumberForTransaction(transaction.Id)

        Dim OrderNumber As String = OrderFeature.GTransactionAdditionalDataService.MyInstance.GetNotFormatedOrderNumberForTransaction(transaction.Id)
        tmp_GSOperation.OrderCode.Value = GGBasic.GetCodeFromId(OrderNumber).Value
        tmp_GSOperation.OrderCompanyCode.Value = GGBasic.GetCompanyCodeFromId(OrderNumber).Value
        '<NEW B2B CUSTOMER AND ORDER END>

        tmp_GSOperation.ClientCompanyCode = GGBasic.GetCompanyCodeFromId(paymentOperation.B2CCustomerId)
        tmp_GSOperation.ClientCode = GGBasic.GetCodeFromId(paymentOperation.B2CCustomerId)

        Dim paymentType As GData.GPaymentType = GetPaymentTypeFrom(paymentOperation)
        ' When the payment type is known, the label is the localized Payment or Refund word plus
        ' the type label. Otherwise codes are split from PaymentTypeId and the view's own
        ' StringRepresentation becomes the label.
        If paymentType IsNot Nothing Then
            tmp_GSOperation.PaymentTypeCode.Value = paymentType.Code.Value
            tmp_GSOperation.TicketCompanyCode.Value = paymentType.CompanyCode.Value
            tmp_GSOperation.TicketLabel.Value = GGlobal.MyGData.GetLabel(paymentType)
            If tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Payment Then
                tmp_GSOperation.Label.Value = FindMessage(LocalizationEnum.Payment)
            ElseIf tmp_GSOperation.OperationType = GSale.GDeclaration.EOperation.Refund Then
                tmp_GSOperation.Label.Value = FindMessage(LocalizationEnum.Refund)
            End If
            tmp_GSOperation.Label.Value &= " " & GGlobal.MyGData.GetLabel(paymentType)
        Else
            tmp_GSOperation.PaymentTypeCode.Value = GGBasic.GetCodeFromId(paymentOperation.PaymentTypeId).Value
            tmp_GSOperation.TicketCompanyCode.Value = GGBasic.GetCompanyCodeFromId(paymentOperation.PaymentTypeId).Value
            tmp_GSOperation.Label.Value = paymentOperation.StringRepresentation
        End If

        ' The currency comes from the child part of PaymentTypeId, falling back to the main
        ' currency. It formats the amount label and supplies the currency code when the service
        ' returns no payment type view.
        Dim currency = GetGCurrency(GGBasic.FormatId(GGBasic.GetChildCompanyCodeFromId(paymentOperation.PaymentTypeId), GGBasic.GetChildCodeFromId(paymentOperation.PaymentTypeId)))
        If currency Is Nothing Then
            currency = GGlobal.MyGData.MainCurrency
        End If

        tmp_GSOperation.MainCurrencyCode.Value = GGlobal.MyGData.MainCurrency.Code.Value

        Dim CurrencyCode As String = String.Empty

        Dim _PaymentType As Skidata.CashDeskServices.PaymentTypeView = GPaymentOperationService.MyInstance.GetPaymentType(login, paymentOperation.PaymentTypeId)
        If _PaymentType IsNot Nothing Then
            tmp_GSOperation.CurrencyCode.Value = GGBasic.GetCodeFromId(_PaymentType.CurrencyId).Value
        Else
            tmp_GSOperation.CurrencyCode.Value = currency.Code.Value
        End If

        ' CurrencyAmount keeps the amount in the payment currency. Amount and Difference hold the
        ' main-currency values supplied by the view.
        tmp_GSOperation.CurrencyAmount.Value = paymentOperation.Amount
        tmp_GSOperation.Amount.Value = Convert.ToDouble(paymentOperation.AmountInMainCurrency)
        tmp_GSOperation.Difference.Value = Convert.ToDouble(paymentOperation.AmountDifferenceInMainCurrency)
        tmp_GSOperation.Amountlabel.Value = currency.FormatCurr(tmp_GSOperation.CurrencyAmount.Value)

        Return tmp_GSOperation
    End Function

    ''' <summary>
    ''' The reverse of payment conversion: only Payment and Refund records produce a view.
    ''' PaymentTypeId is rebuilt from four parts (ticket company, payment type code, company code
    ''' and currency code), and main-currency amounts are rounded to the main currency precision.
    ''' </summary>
    Friend Function GetPaymentOperationViewFrom(gsOperation As GSale.GSOperation) As Skidata.CashDeskServices.PaymentOperationView
        If gsOperation.OperationType <> GSale.GDeclaration.EOperation.Payment AndAlso gsOperation.OperationType <> GSale.GDeclaration.EOperation.Refund Then
            Return Nothing
        End If

        Dim paymentOperation As New Skidata.CashDeskServices.PaymentOperationView

        paymentOperation.Id = gsOperation.InternalRef.ToString
        ' The B2C customer id is set only when a client code is stored.
        If gsOperation.ClientCode.Value.Length > 0 Then
            paymentOperation.B2CCustomerId = GGBasic.FormatId(gsOperation.ClientCompanyCode, gsOperation.ClientCode)
        End If
        paymentOperation.PaymentTypeId = GGBasic.FormatId(gsOperation.TicketCompanyCode, gsOperation.PaymentTypeCode, gsOperation.CompanyCode, gsOperation.CurrencyCode)
        paymentOperation.Amount = gsOperation.CurrencyAmount.Value

        paymentOperation.AmountInMainCurrency = GGlobal.MyGBasic.RoundDoubleWithPrecisionSym_Decimal(gsOperation.Amount.Value, GGlobal.MyGData.MainCurrency.CurrencyPrecision.Value)

        paymentOperation.AmountDifferenceInMainCurrency = GGlobal.MyGBasic.RoundDoubleWithPrecisionSym_Decimal(gsOperation.Difference.Value, GGlobal.MyGData.MainCurrency.CurrencyPrecision.Value)

        ' The label word follows the amount sign, matching the forward conversion: zero or
        ' positive gives Payment and negative gives Refund. Views built here are never mandatory.
        paymentOperation.StringRepresentation = GGlobal.MyGMessage.FindMessage(6, IIf(paymentOperation.Amount >= 0, LocalizationEnum.Payment, LocalizationEnum.Refund)) & " " & gsOperation.TicketLabel.Value
        paymentOperation.MandatoryPayment = False

        Return paymentOperation
    End Function

    ''' <summary>
    ''' Returns at most one mandatory term payment. Nothing is returned when there is no transaction
    ''' or B2B customer id, the customer is unknown or pays at the cash desk, no term payment type
    ''' is configured, the customer's payment group is not found, or the computed amount is zero.
    ''' </summary>
    Friend Function GetMandatoryPaymentOperations(login As Skidata.CashDeskServices.LoginView, shift As Skidata.CashDeskServices.ShiftView, transaction As Skidata.CashDeskServices.TransactionView) As Skidata.CashDeskServices.PaymentOperationView()
        'La funzione restituisce l'importo del TermPayment, mandatorio se
        ' - nella cassa è configurato il TermPayment
        If transaction Is Nothing OrElse String.IsNullOrEmpty(transaction.B2BCustomerId) Then Return Nothing
        Dim contractCustomer As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)
        If contractCustomer Is Nothing OrElse contractCustomer.CashDeskPayment.Value Then Return Nothing

        Dim TermPayment As GData.GPaymentType = GetGPaymentType(GGBasic.FormatId(GGlobal.MyGData.GDConfig.TermPayment_CompanyCode, GGlobal.MyGData.GDConfig.TermPayment_Code))
        If TermPayment Is Nothing Then Return Nothing
        ' The term payment's default currency, or the main currency when that is not found, is
        ' passed as both currencies to the calculation.
        Dim ZKTEND_Currency As GData.GCurrency = GetGCurrency(GGBasic.FormatId(TermPayment.DefaultCurrency_CompanyCode, TermPayment.DefaultCurrency))
        If ZKTEND_Currency Is Nothing Then ZKTEND_Currency = GGlobal.MyGData.MainCurrency

        Dim voucherEntry As Boolean = False
        ' Voucher mode applies only to order-entry customers whose transaction has at least one
        ' voucher operation. The loop stops at the first one found.
        If contractCustomer.OrderEntry.Value Then
            Dim gsOperations As List(Of GSale.GSOperation) = Nothing
            If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(transaction.Id, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.SOTM_Normal, gsOperations) AndAlso gsOperations IsNot Nothing AndAlso gsOperations.Count > 0 Then
                For Each gsOperation In gsOperations
                    If GGlobal.MyGSale.IsVoucherOperation(gsOperation.OperationType) Then
                        voucherEntry = True
                        Exit For
                    End If
                Next
            End If
        End If

        ' The dictionary holds the tickets included in the customer's payment group. It stays
        ' empty when the customer has no group code, and the calculation still runs.
        Dim dict As New Dictionary(Of GBasic.GTicketCodeUsage, GData.GTicket)
        If contractCustomer.PaymentGroup_Code.Value.Length > 0 Then
            Dim Group As New GData.GGroup
            If GGlobal.MyGData.FindGroup(contractCustomer.PaymentGroup_CompanyCode, contractCustomer.PaymentGroup_Type, contractCustomer.PaymentGroup_Code, Group) = False Then
                Return Nothing
            End If
            Group.GetIncludedTickets(dict)
        End If

        ' Nothing initialises a Double to 0. The calculation methods fill both values by
        ' reference.
        Dim mountTermPayment As Double = Nothing
        Dim minValueToPayOnCD As Double = Nothing
        If voucherEntry Then
            'Calcolo controvalore voucher
            GGlobal.MyGSale.CalculateTermVoucher(dict, Integer.Parse(transaction.Id), ZKTEND_Currency, ZKTEND_Currency, mountTermPayment, minValueToPayOnCD)
        Else
            'Calcolo controvalore importi
            GGlobal.MyGSale.CalculateTermAmount(dict, Integer.Parse(transaction.Id), ZKTEND_Currency, ZKTEND_Currency, mountTermPayment, minValueToPayOnCD)
        End If

        ' IsDoubleEQ decides whether the amount counts as zero, in which case no payment is
        ' returned.
        If GGlobal.MyGBasic.IsDoubleEQ(mountTermPayment, 0) = False Then
            Dim paymentOperation As New Skidata.CashDeskServices.PaymentOperationView

            paymentOperation.PaymentTypeId = GGBasic.FormatId(TermPayment.CompanyCode, TermPayment.Code, ZKTEND_Currency.CompanyCode, ZKTEND_Currency.Code)
            paymentOperation.StringRepresentation = GGlobal.MyGData.GetLabel(TermPayment)

            paymentOperation.Amount = mountTermPayment
            paymentOperation.MandatoryPayment = True

            ' Main-currency amounts are set only when the term payment is flagged as principal
            ' currency. Otherwise they keep the view's defaults.
            If TermPayment.PrincipalCurrency.Value Then
                paymentOperation.AmountInMainCurrency = GGlobal.MyGBasic.RoundDoubleWithPrecisionSym_Decimal(mountTermPayment, GGlobal.MyGData.MainCurrency.CurrencyPrecision.Value)
                paymentOperation.AmountDifferenceInMainCurrency = 0
            End If

            Return New Skidata.CashDeskServices.PaymentOperationView() {paymentOperation}
        End If

        Return Nothing
    End Function
#End Region

#End Region

End Module
