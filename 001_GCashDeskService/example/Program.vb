' The example host: what a cash-desk UI does for one sale, from the splash screen to the closed
' shift, through the service managers, printing what each step returns.
Imports GCashDeskService
Imports Skidata.CashDeskServices
Imports Skidata.Services

Module Program

    ''' <summary>
    ''' Prints one step as a label padded to 22 characters and a text: a ValidationView becomes OK
    ''' or refused plus its message if it has one, Nothing becomes "(none)", and anything else uses
    ''' ToString.
    ''' </summary>
    Private Sub Show(ByVal what As String, ByVal result As Object)
        Dim text As String
        If TypeOf result Is ValidationView Then
            Dim v = DirectCast(result, ValidationView)
            text = If(v.Value, "OK", "refused") & If(String.IsNullOrEmpty(v.Message), "", ": " & v.Message)
        ElseIf result Is Nothing Then
            text = "(none)"
        Else
            text = result.ToString()
        End If
        Console.WriteLine("{0,-22} {1}", what, text)
    End Sub

    ''' <summary>
    ''' Builds a before-sale login for company "1". It asks the login manager which attribute types
    ''' it needs, fills the four known ones, and returns what UpdateLoginFromAttributes makes of
    ''' them.
    ''' </summary>
    Private Function SignIn(ByVal user As String, ByVal password As String) As LoginView
        Dim result As New LoginView With {.LoginMode = LoginModeEnum.BeforeSale, .CompanyId = "1"}
        Dim manager = LoginServiceManager.MyInstance
        For Each type In manager.GetLoginAttributeTypes(result)
            Dim value As Object = Nothing
            Select Case type.Id
                ' Picks the first sale profile offered; an empty list throws here.
                Case "SaleProfileAttributeType" : value = DirectCast(type, ListAttributeTypeView).List(0)
                Case "SaleProfilePasswordAttributeType" : value = "winter"
                Case "UserAttributeType" : value = user
                Case "UserPasswordAttributeType" : value = password
            End Select
            ' Every offered type is set, including unmatched ones, which carry Nothing as their
            ' value.
            manager.SetLoginAttribute(result, New AttributeView(type.Id, type.Id, type.Id, value, AttributeViewSource.DeclarationValue))
        Next
        Return manager.UpdateLoginFromAttributes(result)
    End Function

    Sub Main()
        ' Splash-screen and login initialisation run first, in the order a UI shows them, before
        ' any manager is used.
        Dim desk = GGCashDeskService.MyInstance
        Show("InitForSplashScreen", desk.InitForSplashScreen())
        Show("InitForLogin", desk.InitForLogin())

        ' The company requires the dongle, which this machine lacks (the check always refuses): a
        ' cashier is refused, and the sale goes on with the admin cashier, whom the code's own
        ' rule exempts (GLoginService.vb:485-486).
        Dim logins = LoginServiceManager.MyInstance
        Dim login = SignIn("ANNA", "anna")
        Show("ValidateLogin ANNA", logins.ValidateLogin(login))
        login = SignIn("ADMIN", "admin")
        Dim validation = logins.ValidateLogin(login)
        Show("ValidateLogin ADMIN", validation)
        ' All later steps need an accepted login, so the run stops if ADMIN is refused too.
        If validation.ValidationValue <> LoginValidationValueEnum.Accepted Then Return
        Show("SetLogin", logins.SetLogin(login))

        ' The shift and sale calls below run in sale mode, not the before-sale mode used to sign
        ' in.
        login.LoginMode = LoginModeEnum.SALE
        Dim shifts = ShiftServiceManager.MyInstance
        Show("ValidateCurrentShift", shifts.ValidateCurrentShift(login))
        Dim shift = shifts.GetCurrentShift(login)
        Show("OpenShift", shifts.OpenShift(login, shift))
        ' Only the last path segment of the shift id is printed.
        Show("Shift", System.IO.Path.GetFileName(shift.Id) & "  " & shift.StringRepresentation)

        Dim transactions = TransactionServiceManager.MyInstance
        Dim products = ProductOperationServiceManager.MyInstance
        Dim transaction = transactions.CreateTransaction(login, shift)
        Show("CreateTransaction", transaction.Id)
        ' One preferred price category is chosen for the transaction and reused for every line.
        Dim priceCategory = products.GetPreferredPriceCategory(login, shift, transaction, Nothing)
        For Each productId In {"1;DAY;1", "1;DAYC;1"}
            Dim product = products.GetProduct(login, productId)
            ' Each line gets a fresh Guid id and quantity 1, takes its categories from the
            ' product, and starts today.
            Dim line As New ProductOperationView With {.Id = Guid.NewGuid().ToString(), .Quantity = 1, .CurrencyId = "1;EUR",
                .PriceCategoryId = priceCategory.Id, .ProductId = product.Id, .ProductCategoryId = product.ProductCategoryId,
                .ValidityCategoryId = product.ValidityCategoryId, .ConsumerCategoryId = product.ConsumerCategoryId, .ValidityStartDate = Date.Today}
            ' The manager fills the unit price and end date in place, so they must run before the
            ' amount is computed below.
            products.SetProductUnitPrice(login, shift, transaction, line)
            products.SetProductValidityEndDate(login, shift, transaction, line)
            ' For example, a unit price of 12.50 with quantity 1 gives an amount of 12.50.
            line.Amount = line.UnitPrice * line.Quantity
            ' The validation result is only printed; the line is added even if it is refused.
            Show("ValidateProductOp.", transactions.ValidateProductOperation(login, shift, transaction, line))
            Show("AddProductOperation", transactions.AddProductOperation(login, shift, transaction, line))
        Next
        For Each line In transactions.GetProductOperations(login, shift, transaction)
            Show("  line", String.Format("{0}  {1} x {2:0.00} = {3:0.00}", line.StringRepresentation, line.Quantity, line.UnitPrice, line.Amount))
        Next
        ' The total is read back from the stored transaction rather than summed from the lines
        ' here.
        Dim total = transactions.GetTransaction(login, transaction.Id).Amount
        Dim currencies = CurrencyServiceManager.MyInstance
        Dim euro = currencies.GetMainCurrency(login)
        Dim franc = currencies.GetCurrency(login, "1;CHF")
        Show("Total", currencies.Format(total, euro) & " (" & currencies.Format(currencies.Convert(total, euro, franc), franc) & ")")

        ' Cash: the amount due rounded to the coins, then 100.00 given and the change handed back.
        Dim payments = PaymentOperationServiceManager.MyInstance
        Dim cash = payments.GetPaymentTypeForCash(login, shift, transaction, Nothing)
        ' This view has no id and is never added; it only shows how cash rounding changes the
        ' amount due.
        Dim due As New PaymentOperationView With {.PaymentTypeId = cash.Id, .Amount = total}
        payments.ApplyPaymentOperationRoundingRules(login, shift, transaction, due, total)
        Show("Cash to pay", String.Format("{0:0.00} (rounding {1:0.00})", due.Amount, due.AmountDifferenceInMainCurrency))
        Dim given As New PaymentOperationView With {.Id = Guid.NewGuid().ToString(), .PaymentTypeId = cash.Id, .Amount = 100D}
        payments.ApplyPaymentOperationRoundingRules(login, shift, transaction, given, total)
        Show("Cash given", transactions.AddPaymentOperation(login, shift, transaction, given))
        ' The payment type for the change comes from the refund preference for the cash given.
        Dim refundType = payments.GetRefundPreference(login, shift, transaction, given).PaymentType
        ' Change is the total minus what was given in the main currency, so it is negative when
        ' more is given. For example, 37.50 − 100.00 = −62.50, which the next display negates to
        ' 62.50.
        Dim change As New PaymentOperationView With {.Id = Guid.NewGuid().ToString(), .PaymentTypeId = refundType.Id, .Amount = total - given.AmountInMainCurrency}
        payments.ApplyPaymentOperationRoundingRules(login, shift, transaction, change, total - given.AmountInMainCurrency)
        Show("Change due", String.Format("{0:0.00} (rounding {1:0.00})", -change.Amount, change.AmountDifferenceInMainCurrency))
        Show("Change given", transactions.AddPaymentOperation(login, shift, transaction, change))
        ' Closing comes after both payments, so the paid amount matches the total.
        Show("CloseTransaction", transactions.CloseTransaction(login, shift, transaction))

        ' The cashier may leave once the last transaction is paid; then the shift is closed.
        login.LoginMode = LoginModeEnum.LoginLogout
        Show("ValidateLogout", LogoutServiceManager.MyInstance.ValidateLogout(login, shift, transaction))
        Show("CloseShift", shifts.CloseShift(login, shift, True))
        ' Lists every shift closed on the same accounting date, including the one just closed.
        For Each closed In shifts.GetClosedShifts(login, shift.AccountingDate)
            Show("Closed shift", closed.StringRepresentation)
        Next
        ' The desk service is disposed last, after the shift is closed.
        desk.Dispose()
        Show("Dispose", "done")
    End Sub

End Module
