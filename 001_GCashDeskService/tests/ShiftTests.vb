Imports System.Data
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Tests of the shift service, run against the shared cash desk through the Login and Shift of the
''' current session, covering the current shift, closing and reopening, the signature check,
''' accounting dates, adjustments, the history filter, cancelling past transactions and turnover.
''' </summary>
Public Class ShiftTests

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so CashDesk.Start runs before every test here.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Payment type passed to Pay when a test pays in cash instead of the type Pay uses without a
    ''' third argument.
    ''' </summary>
    Private Const Cash As String = "1;CASH>1;EUR"

    ''' <summary>
    ''' Closes the current shift after a paid sale and opens the next one.
    ''' </summary>
    Private Function CloseAndReopen() As ShiftView
        ' The sale is paid in full before the close, so the shift is closed with no amount still
        ' due.
        Dim transaction = NewTransaction()
        Pay(transaction, Sell(transaction, "1;DAY;1").Amount)
        ' Shift is read before the close; after OpenCurrentShift it names the new shift, so only
        ' this saved view still points at the closed one.
        Dim closed = Shift
        Assert.True(Shifts.CloseShift(Login, closed, True).Value)
        ' Reopening leaves a current shift for Login, which every later test needs.
        Assert.True(OpenCurrentShift().Value)
        Return closed
    End Function

    <Fact>
    Public Sub TheOpenShiftStaysTheCurrentShiftOfTheCashierDeskAndProfile()
        ' The representation joins the names of the shift's context with "  -  " and begins with
        ' them.
        Assert.StartsWith("Valley Lifts  -  Valley station desk 1  -  Winter sale  -  Desk supervisor", Shift.StringRepresentation)
        Assert.Equal("1;WINTER", Login.SaleProfileId)

        Assert.True(Shifts.ValidateCurrentShift(Login).Value)
        ' The same shift is found both as the login's current shift and by its own id.
        Assert.Equal(Shift.Id, Shifts.GetCurrentShift(Login).Id)
        Assert.Equal(Shift.Id, Shifts.GetShift(Login, Shift.Id).Id)
    End Sub

    <Fact>
    Public Sub UnderTheFrenchFiscalRuleAShiftWhoseSignedJournalChangedIsClosed()
        Dim transaction = NewTransaction()
        Dim payment = Pay(transaction, Sell(transaction, "1;DAY;1").Amount)
        ' The sale is paid and closed before the rule is switched on, so the first check runs over
        ' a finished transaction and passes.
        Transactions.CloseTransaction(Login, Shift, transaction)
        ' The rule lives on the global configuration object, so the Finally must turn it off
        ' again; it also reopens a current shift, because the failing check closes this one and
        ' later tests would be left without one.
        Dim config = New GData.GDGlobal().GD.GDConfig
        config.FrenchFiscalRule = True
        Try
            Assert.True(Shifts.VerifyShiftSignature(Login, Shift).Value)
            ' Removing a payment from the already closed transaction changes what was signed,
            ' which makes the second check fail with the message below.
            Transactions.RemovePaymentOperation(Login, Shift, transaction, payment)

            Assert.Equal("The shift is not certified and has been closed.", Shifts.VerifyShiftSignature(Login, Shift).Message)
        Finally
            config.FrenchFiscalRule = False
            OpenCurrentShift()
        End Try
    End Sub

    <Fact>
    Public Sub AClosedShiftLeavesNoCurrentShiftUntilTheNextOneOpens()
        Dim transaction = NewTransaction()
        Pay(transaction, Sell(transaction, "1;DAY;1").Amount)
        Dim closed = Shift
        ' The close is validated first; the paid sale leaves nothing due that would block it.
        Assert.True(Shifts.ValidateCloseShift(Login, closed).Value)

        Assert.True(Shifts.CloseShift(Login, closed, True).Value)

        ' A missing current shift shows up as an empty id, not as Nothing.
        Assert.Equal("", Shifts.GetCurrentShift(Login).Id)
        Assert.True(OpenCurrentShift().Value)
        ' The reopened shift is a new one, with an id different from the closed shift's.
        Assert.NotEqual(closed.Id, Shift.Id)
    End Sub

    <Fact>
    Public Sub TheAccountingDateIsChosenWithinTheSeason()
        Dim filter = Shifts.GetAccountingDateFilter(Login, Shift)
        ' The earliest accounting date offered is fixed by the season in the test data, while the
        ' default is the shift's own date.
        Assert.Equal(New Date(2026, 11, 1), filter.MinValue)
        Assert.Equal(Shift.AccountingDate, filter.DefaultValue)

        ' Tomorrow is accepted; the Finally puts back today's date, because
        ' ClosedShiftsAreFoundByTheirAccountingDate looks shifts up under Date.Today.
        Assert.True(Shifts.SetShiftAccountingDate(Login, Shift, Date.Today.AddDays(1)).Value)
        Try
            Assert.Equal(Date.Today.AddDays(1), Shifts.GetShift(Login, Shift.Id).AccountingDate)
        Finally
            Shifts.SetShiftAccountingDate(Login, Shift, Date.Today)
        End Try
    End Sub

    <Fact>
    Public Sub ClosedShiftsAreFoundByTheirAccountingDate()
        Dim closed = CloseAndReopen()

        ' The closed shift keeps today's accounting date, so today is listed and the shift is
        ' found under it.
        Assert.Contains(Date.Today, Shifts.GetAccountingDates(Login))
        Assert.Contains(closed.Id, Shifts.GetClosedShifts(Login, Date.Today).Select(Function(s) s.Id))
    End Sub

    <Fact>
    Public Sub RemovingAdjustmentsDropsTheTransactionsAddedAfterTheClose()
        Dim closed = CloseAndReopen()
        ' A second login in cashier mode with the same credentials and sale profile reopens the
        ' closed shift to adjust it, while Login stays on the current shift.
        Dim cashier As New LoginView With {.LoginMode = LoginModeEnum.CASHIER, .CompanyId = "1", .UserId = Login.UserId, .UserPassword = Login.UserPassword, .SaleProfileId = Login.SaleProfileId}
        Try
            Assert.True(Shifts.OpenShift(cashier, closed).Value)
            Dim adjustment = Transactions.CreateTransaction(cashier, closed)
            Transactions.AddProductOperation(cashier, closed, adjustment, NewLine("1;DAYC;1"))
            ' Adding a line to the reopened closed shift is what marks it as adjusted.
            Assert.True(Shifts.GetShift(cashier, closed.Id).IsAdjusted)

            Assert.True(Shifts.RemoveAdjustments(Login, closed).Value)

            ' The view passed to RemoveAdjustments reports no adjustment afterwards, without being
            ' read again.
            Assert.False(closed.IsAdjusted)
            ' The adjustment transaction is gone entirely: reading it throws instead of returning
            ' an empty transaction.
            Assert.Throws(Of ApplicationException)(Function() Transactions.GetTransaction(Login, adjustment.Id))
        Finally
            ' Whatever failed above, Login gets a current shift back for the tests that follow.
            Assert.True(OpenCurrentShift().Value)
        End Try
    End Sub

    <Fact>
    Public Sub TheShiftHistoryFindsATransactionByItsNumber()
        Dim first = NewTransaction()
        Pay(first, Sell(first, "1;DAY;1").Amount)
        Dim second = NewTransaction()
        ' Two sales with different amounts, 49.9 paid by the default type and 34.93 in cash, so
        ' the search by number can tell them apart.
        Pay(second, Sell(second, "1;DAYC;1").Amount, Cash)
        ' Eight filters are offered on the shift.
        Assert.Equal(8, Shifts.GetShiftFilters(Login, Shift).Length)
        Dim filter = Shifts.GetShiftFilter(Login, "TransactionFilter")
        ' The transaction filter offers these four attribute types in this order, each value
        ' paired with an "Indifferent" switch.
        Assert.Equal({"IndifferentTransactionNumber", "TransactionNumber", "IndifferentTransactionAmount", "TransactionAmount"}, Shifts.GetShiftFilterAttributeTypes(Login, Shift, filter).Select(Function(t) t.Id))
        ' The history is written into the table the caller passes; it declares the two columns
        ' read back below.
        Dim table As New DataTable
        table.Columns.Add("TransactionCode", GetType(Integer))
        table.Columns.Add("Amount", GetType(Decimal))

        ' Id is a string, so it is converted to the integer the TransactionNumber attribute
        ' compares.
        Dim count = Shifts.GetShiftHistory(Login, Shift, filter, {New AttributeView("TransactionNumber", "", "TransactionNumber", CInt(second.Id), AttributeViewSource.DeclarationValue)}, table)

        Assert.Equal(1, count)
        ' Only the second transaction matches: its single row carries 34.93, not the first sale's
        ' 49.9.
        Assert.Equal(34.93D, table.Rows(0)("Amount"))
    End Sub

    <Fact>
    Public Sub TheAmountFieldIsEmptiedOnlyWhileTheAmountIsIndifferent()
        Dim filter = Shifts.GetShiftFilter(Login, "TransactionFilter")
        ' Sets the amount's "Indifferent" switch and returns the restrictions of the single
        ' attribute the call hands back.
        Dim restrictions = Function(indifferent As Boolean) Shifts.SetShiftFilterAttribute(Login, Shift, filter, New AttributeView("IndifferentTransactionAmount", "", "IndifferentTransactionAmount", indifferent, AttributeViewSource.DeclarationValue)).Single().AttributeValueRestrictions

        Assert.NotEqual(restrictions(False), restrictions(True))
        ' Switched to True, the amount field must stay empty; switched to False, it is not
        ' restricted that way.
        Assert.Equal(AttributeValueRestrictionsEnum.EMPTY, restrictions(True))
    End Sub

    <Fact>
    Public Sub APastTransactionIsCancelledIntoTheCurrentOne()
        Dim past = NewTransaction()
        Dim sold = Sell(past, "1;DAY;1")
        Pay(past, sold.Amount)
        Dim current = NewTransaction()
        Assert.True(Shifts.ValidateCancelTransaction(Login, Shift, current, past).Value)

        ' The paid past sale of 49.9 is cancelled into the current, still empty transaction,
        ' without printing and keeping the operation.
        Dim cancellations = Shifts.CancelTransaction(Login, Shift, current, past, TransactionCancellationModeEnum.NOPRINT_WITHOPERATION)

        Dim cancellation = Assert.Single(cancellations)
        Assert.Equal(ProductOperationTypeEnum.DeletedProduct, cancellation.Type)
        ' The cancellation line has type DeletedProduct and carries the sold 49.9, and it brings
        ' the current transaction down to -49.9.
        Assert.Equal(sold.Amount, cancellation.Amount)
        Assert.Equal(-sold.Amount, Transactions.GetTransaction(Login, current.Id).Amount)
    End Sub

    <Fact>
    Public Sub TurnoverAndFinishedTransactionsCountTheShiftsSales()
        Dim first = NewTransaction()
        ' The first sale is paid before the snapshot, so only the second sale should move the
        ' totals.
        Pay(first, Sell(first, "1;DAY;1").Amount)
        Dim transaction = NewTransaction()
        Dim turnover = Shifts.GetShiftTurnoverInMainCurrency(Login, Shift)
        Dim finished = Shifts.GetFinishedTransactionCount(Login, Shift)

        Pay(transaction, Sell(transaction, "1;DAYC;1").Amount)
        NewTransaction()

        ' Exactly one more finished transaction, worth 34.93, is counted, so the turnover grows by
        ' that amount and the count by one.
        Assert.Equal(turnover + 34.93D, Shifts.GetShiftTurnoverInMainCurrency(Login, Shift))
        Assert.Equal(finished + 1, Shifts.GetFinishedTransactionCount(Login, Shift))
        Assert.False(Shifts.GetShiftPreference(Login, Shift).TurnoverDisplay)
        ' The desk's login has the right to add a date to an adjustment.
        Assert.True(Shifts.GetShiftRight(Login, Shift, ShiftFunctionEnum.SAdjAddDate).Value)
    End Sub

    <Fact>
    Public Sub APastSaleWithChangeGivenBackIsCancelledButNotTheTransactionOfItsCancellation()
        Dim past = NewTransaction()
        Sell(past, "1;DAY;1")
        ' Paying 50 in cash and giving back 0.1 leaves 49.9 paid, the price of the day ticket.
        Pay(past, 50D, Cash)
        Pay(past, -0.1D, Cash)
        Dim current = NewTransaction()
        Assert.True(Shifts.ValidateCancelTransaction(Login, Shift, current, past).Value)
        Shifts.CancelTransaction(Login, Shift, current, past, TransactionCancellationModeEnum.NOPRINT_WITHOPERATION)
        ' The cancellation puts -49.9 on the current transaction, and the refund of -49.9 in cash
        ' balances it.
        Pay(current, -49.9D, Cash)

        ' The current transaction now holds the cancelled products, so trying to cancel it in turn
        ' is refused.
        Dim again = Shifts.ValidateCancelTransaction(Login, Shift, NewTransaction(), current)

        Assert.Equal("A transaction with cancelled products cannot be cancelled.", again.Message)
    End Sub

    <Fact>
    Public Sub RemovingAdjustmentsMadeInTheEmptyLastTransactionDropsTheirLines()
        Dim sale = NewTransaction()
        Pay(sale, Sell(sale, "1;DAYC;1").Amount)
        ' This transaction stays empty and is the last one of the shift when it is closed.
        Dim empty = NewTransaction()
        Dim closed = Shift
        Assert.True(Shifts.CloseShift(Login, closed, True).Value)
        Assert.True(OpenCurrentShift().Value)
        Dim cashier As New LoginView With {.LoginMode = LoginModeEnum.CASHIER, .CompanyId = "1", .UserId = Login.UserId, .UserPassword = Login.UserPassword, .SaleProfileId = Login.SaleProfileId}
        Try
            Assert.True(Shifts.OpenShift(cashier, closed).Value)
            ' Creating a transaction on the reopened shift returns its empty last transaction
            ' instead of a new one, as the id check below shows.
            Dim adjustment = Transactions.CreateTransaction(cashier, closed)
            Transactions.AddProductOperation(cashier, closed, adjustment, NewLine("1;DAY;2"))

            Assert.True(Shifts.RemoveAdjustments(Login, closed).Value)

            Assert.Equal(empty.Id, adjustment.Id)
            ' Only the adjustment's lines are dropped; the paid sale keeps its single line.
            Assert.Empty(Transactions.GetProductOperations(Login, closed, adjustment))
            Assert.Single(Transactions.GetProductOperations(Login, closed, sale))
        Finally
            Assert.True(OpenCurrentShift().Value)
        End Try
    End Sub

End Class
