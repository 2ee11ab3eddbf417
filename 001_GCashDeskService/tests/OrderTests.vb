Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Orders, quotes and order payments of the customer server at the till, and the private
''' customers and families they belong to.
''' </summary>
Public Class OrderTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Both properties return the manager's MyInstance each time they are read.
    ''' </summary>
    Private ReadOnly Property Orders As OrderServiceManager = OrderServiceManager.MyInstance
    Private ReadOnly Property PrivateCustomers As B2CCustomerServiceManager = B2CCustomerServiceManager.MyInstance

    ''' <summary>
    ''' The id the customer server gives a pending order, quote or order payment of the company.
    ''' </summary>
    Private Shared Function PendingId(ByVal kind As GGCLient.GMOrder.TypeEnum, ByVal code As String) As String
        ' For example, PendingId(TypeEnum.Sale, "O100") gives "Sale;Pending>1;O100": the enum
        ' names come from ToString and the company is always "1".
        Return kind.ToString() & ";" & GGCLient.GMOrder.StatusEnum.Pending.ToString() & ">1;" & code
    End Function

    Private Shared Function Lines(ByVal transaction As TransactionView) As IEnumerable(Of String)
        ' Each product line becomes "ProductId amount", e.g. "1;DAY;1 49.90", so a basket compares
        ' as a sequence of strings; "0.00" uses the current culture's decimal separator.
        Return Transactions.GetProductOperations(Login, Shift, transaction).Select(Function(l) l.ProductId & " " & l.Amount.ToString("0.00"))
    End Function

    <Fact>
    Public Sub AnOrderLoadedIntoTheTillGivesItsLinesPaidInAdvance()
        Dim transaction = NewTransaction()
        ' Order O100 is read as a pending sale order before it is loaded into the transaction.
        Dim order = Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "O100"))

        Assert.True(Orders.UpdateShiftFromOrder(Login, Shift, transaction, order).Value)

        ' The lines arrive priced from the order, both for customer C100, and the single prepaid
        ' payment covers them: 49.90 + 34.93 = 84.83.
        Assert.Equal({"1;DAY;1 49.90", "1;DAYC;1 34.93"}, Lines(transaction))
        Assert.All(Transactions.GetProductOperations(Login, Shift, transaction), Sub(l) Assert.Equal("1;C100", l.B2CCustomerId))
        Dim prepaid = Assert.Single(Transactions.GetPaymentOperations(Login, Shift, transaction))
        Assert.Equal("Payment Order prepaid", prepaid.StringRepresentation)
        Assert.Equal(84.83D, prepaid.Amount)
        ' Once loaded, the order is no longer returned for its pending id.
        Assert.Null(Orders.GetOrder(Login, order.Id))
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
    End Sub

    <Fact>
    Public Sub AQuoteLoadedFillsTheBasketToPay()
        Dim transaction = NewTransaction()
        Dim quote = Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "Q200"))

        ' A quote loads its lines but no payment, so the transaction is a basket filler and the
        ' 44.90 is paid at the till.
        Assert.True(Orders.UpdateShiftFromOrder(Login, Shift, transaction, quote).Value)

        Assert.Equal({"1;DAY;1 44.90"}, Lines(transaction))
        Assert.Empty(Transactions.GetPaymentOperations(Login, Shift, transaction))
        Assert.True(Transactions.IsBasketFiller(Login, Shift, transaction).Value)
        Pay(transaction, 44.9D)
    End Sub

    <Fact>
    Public Sub AnOrderCapturedAtTheTillIsWrittenBackWithTheLinesAdded()
        Dim transaction = NewTransaction()
        Dim order = Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "O101"))
        ' Setting OrderId ties the transaction to O101, the order written back below after the
        ' child pass is sold at the till.
        transaction.OrderId = order.Id
        Assert.True(Orders.UpdateShiftFromOrder(Login, Shift, transaction, order).Value)
        Assert.Equal({"1;DAY;1 49.90"}, Lines(transaction))
        Sell(transaction, "1;DAYC;1")

        Assert.True(Orders.UpdateOrderFromShift(Login, Shift, transaction, order).Value)

        Dim stored As New GGCLient.GOrder
        ' The order is read back from the InProgress work table: its total is the loaded 49.90
        ' plus the added 34.93, 84.83 to two places, and its lines are DAY and DAYC in that order.
        Assert.True(stored.Find(GGCLient.GDeclaration.EOrderWorkTable.InProgress, New GBasic.GBString("1"), New GBasic.GBString("O101")))
        Assert.Equal(84.83, stored.TotalAmount.Value, 2)
        Assert.Equal({"DAY", "DAYC"}, stored.GetSOOrders().Select(Function(l) l.TicketCode.Value))
        ' A transaction created afterwards starts without lines.
        Assert.Empty(Transactions.GetProductOperations(Login, Shift, Transactions.CreateTransaction(Login, Shift)))
    End Sub

    <Fact>
    Public Sub AnOrderPaymentIsCashedOnceInItsPaymentType()
        Dim transaction = NewTransaction()
        Dim orderPayment = Orders.GetOrderPayment(Login, PendingId(GGCLient.GMOrder.TypeEnum.Payment, "P300"))

        Assert.True(Orders.UpdateShiftFromOrderPayment(Login, Shift, transaction, orderPayment).Value)

        Dim booked = Transactions.GetPaymentOperations(Login, Shift, transaction)
        ' The prepaid 120.00 is refunded and the same 120.00 taken by card, so the payments net to
        ' zero.
        Assert.Equal({"Refund Order prepaid -120.00", "Payment Card 120.00"}, booked.Select(Function(p) p.StringRepresentation & " " & p.Amount.ToString("0.00")))
        Assert.Null(Orders.GetOrderPayment(Login, orderPayment.Id))
        ' After cashing, P300 is no longer found as pending and loading it into a new transaction
        ' is refused, so it is cashed once.
        Assert.False(Orders.UpdateShiftFromOrderPayment(Login, Shift, Transactions.CreateTransaction(Login, Shift), orderPayment).Value)
    End Sub

    <Fact>
    Public Sub TheOrderVouchersOfASaleTurnIntoTheProductsTheyStandFor()
        Dim transaction = NewTransaction()
        Dim voucher = NewLine("1;DAY;1")
        voucher.OrderVoucher = True
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, voucher).Value)
        ' The voucher line adds nothing to the transaction's amount, so before is 0.
        Dim before = Transactions.GetTransaction(Login, transaction.Id).Amount

        ' The voucher stays the first line and a priced line for 1;DAY;1 follows it, raising the
        ' amount to 49.90.
        Assert.True(Transactions.UpdateShiftFromOrderVoucher(Login, Shift, transaction).Value)

        Dim lines = Transactions.GetProductOperations(Login, Shift, transaction)
        Assert.Equal(0D, before)
        Assert.Equal({True, False}, lines.Select(Function(l) l.OrderVoucher).ToArray())
        Assert.Equal("1;DAY;1", lines(1).ProductId)
        Assert.Equal(49.9D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        Pay(transaction, 49.9D)
    End Sub

    <Fact>
    Public Sub OrdersQuotesAndOrderPaymentsAreLookedUpWithTheirState()
        Dim order = Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "O101"))
        Dim quote = Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "Q200"))
        Dim orderPayment = Orders.GetOrderPayment(Login, PendingId(GGCLient.GMOrder.TypeEnum.Payment, "P301"))

        Assert.Equal("Pending order", order.Status)
        Assert.Equal("1;C100", order.B2CCustomerId)
        Assert.Equal("O101", Orders.GetOrderShortView(Login, order.Id).Code)
        Assert.Equal("Pending quote", Orders.GetOrderShortView(Login, quote.Id).StringRepresentation)
        Assert.True(Orders.IsQuote(Login, quote).Value)
        Assert.False(Orders.IsQuote(Login, order).Value)
        Assert.Equal("Pending order payment", orderPayment.Status)
        Assert.Equal("P301", Orders.GetOrderPaymentShortView(Login, orderPayment.Id).Code)
        ' An unknown order code gives Nothing rather than an error.
        Assert.Null(Orders.GetOrder(Login, PendingId(GGCLient.GMOrder.TypeEnum.Sale, "O999")))
    End Sub

    <Fact>
    Public Sub AnOrderAtTheTillCannotBeFinishedAsAQuote()
        Dim transaction = NewTransaction()
        transaction.OrderId = PendingId(GGCLient.GMOrder.TypeEnum.Sale, "O101")

        ' A transaction bound to an order through OrderId may not be finished as a quote.
        Dim right = Transactions.GetTransactionRight(Login, Shift, transaction, TransactionFunctionEnum.FinishTransactionQuote)

        Assert.False(right.Value)
        Assert.Equal("This function is not allowed here.", right.Message)
    End Sub

    <Fact>
    Public Sub ThePrivateCustomerOfALineIsListedWithItsContractCustomer()
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAY;1")
        line.B2CCustomerId = "1;C200"
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)

        Dim listed = Assert.Single(PrivateCustomers.GetTransactionB2CCustomers(Login, Shift, transaction).List)
        Dim guest = PrivateCustomers.GetB2CCustomer(Login, listed.Id)

        Assert.Equal("1;C200", listed.Id)
        Assert.Equal("Tom Keller", guest.StringRepresentation)
        Assert.Equal("C200", PrivateCustomers.GetB2CCustomerShortView(Login, listed.Id).Code)
        Assert.True(PrivateCustomers.ValidateB2CCustomer(Login, Shift, transaction, line, guest).Value)
        ' The line's private customer C200 leads to ALPINA as the preferred contract customer.
        Assert.Equal("1;ALPINA", B2BCustomerServiceManager.MyInstance.GetPreferredB2BCustomer(Login, Shift, transaction, line).Id)
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub AFamilyIsFoundFromItsMember()
        Dim member = PrivateCustomers.GetB2CCustomer(Login, "1;C100")

        Assert.Equal("Berg family", FamilyServiceManager.MyInstance.GetFamily(Login, member.FamilyId).StringRepresentation)
        ' An unknown family id gives Nothing.
        Assert.Null(FamilyServiceManager.MyInstance.GetFamily(Login, "1;NOBODY"))
    End Sub

End Class
