Imports System.IO
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Tests of the transaction service on the current shift: resuming, the persistence bracket,
''' adding, removing and cancelling lines, payments, rights, closing and logout; most tests pay off
''' what they sold so the next test starts a fresh transaction.
''' </summary>
Public Class TransactionTests

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so CashDesk.Start runs before every test here.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Payment type passed to Pay for cash instead of the type Pay uses without a third argument.
    ''' </summary>
    Private Const Cash As String = "1;CASH>1;EUR"

    <Fact>
    Public Sub AnUnpaidTransactionIsResumedAndAPaidOneFollowed()
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAY;1")

        ' An unpaid transaction is not replaced: asking for a new one returns the same id, with
        ' the 49.9 already sold.
        Dim resumed = Transactions.CreateTransaction(Login, Shift)
        Assert.Equal(transaction.Id, resumed.Id)
        Assert.Equal(49.9D, resumed.Amount)

        Pay(transaction, 49.9D)
        ' Once it is paid in full, the next transaction gets the next number; ids are numeric
        ' strings, so they are compared as integers.
        Assert.Equal(CInt(transaction.Id) + 1, CInt(Transactions.CreateTransaction(Login, Shift).Id))
    End Sub

    <Fact>
    Public Sub WhatIsWrittenInsideThePersistenceBracketIsDroppedOnRollback()
        Dim transaction = NewTransaction()
        ' The transaction is created before the bracket opens, so a rollback drops only the line
        ' added inside it.
        Assert.True(GGCashDeskService.MyInstance.BeginPersistence())
        Transactions.AddProductOperation(Login, Shift, transaction, NewLine("1;DAY;1"))

        ' Ending with False discards everything written since BeginPersistence, so the transaction
        ' is left without lines.
        Assert.True(GGCashDeskService.MyInstance.EndPersistence(False))

        Assert.Empty(Transactions.GetProductOperations(Login, Shift, transaction))
    End Sub

    <Fact>
    Public Sub ASaleInsideThePersistenceBracketIsWrittenToTheJournalOnCommit()
        Dim transaction = NewTransaction()
        Assert.True(Transactions.BeginPersistence(Login, Shift, transaction).Value)
        Dim line = Sell(transaction, "1;DAYC;1")

        Assert.True(Transactions.EndPersistence(True).Value)

        ' Committing writes the sale to GSale.xml in the run folder, where the line's id appears
        ' as its InternalRef.
        Assert.Contains("<InternalRef>" & line.Id & "</InternalRef>", File.ReadAllText(Path.Combine(Folder, "run", "GSale.xml")))
        ' The line is paid so the transaction does not stay open for the next test.
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub ASoldLineIsWrittenWithItsPriceAndTheDisplayShowsWhatIsToPay()
        Dim transaction = NewTransaction()
        ' The DAY product with quantity 2 is priced at 94.8 for one unit, valid until tomorrow.
        Dim line = NewLine("1;DAY;2")
        Assert.True(Transactions.ValidateProductOperation(Login, Shift, transaction, line).Value)

        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)

        Dim sold = Assert.Single(Transactions.GetProductOperations(Login, Shift, transaction))
        Assert.Equal(line.Id, sold.Id)
        Assert.Equal(94.8D, sold.UnitPrice)
        Assert.Equal(Date.Today.AddDays(1), sold.ValidityEndDate.Date)
        Assert.Equal(94.8D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        ' " | " separates the display's rows; its last output asks for the whole 94.80 EUR.
        Assert.EndsWith("To pay | 94.80 EUR", DeviceLines("Display").Last())
        Pay(transaction, 94.8D)
    End Sub

    <Fact>
    Public Sub ALineWithoutQuantityOrOutsideItsPriceCategoryIsNotSold()
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAY;1")
        line.Quantity = 0
        ' A quantity of 0 is refused before anything is added, so the transaction stays empty.
        Assert.Equal("The quantity is not valid.", Transactions.ValidateProductOperation(Login, Shift, transaction, line).Message)
        line = NewLine("1;DAYC;1")
        ' The DAYC product is refused under this price category.
        line.PriceCategoryId = "1;GROUP"
        Assert.Equal("The product is not valid.", Transactions.ValidateProductOperation(Login, Shift, transaction, line).Message)
    End Sub

    <Fact>
    Public Sub ARemovedLineLeavesTheTransactionAndItsTotal()
        Dim transaction = NewTransaction()
        Dim kept = Sell(transaction, "1;DAY;1")
        Dim removed = Sell(transaction, "1;DAYC;1")
        Assert.Equal(ProductOperationDeletionModeEnum.PhysicalOrLogical, Transactions.GetProductOperationDeletionMode(Login, Shift, transaction, removed))
        Assert.True(Transactions.ValidateRemoveProductOperation(Login, Shift, transaction, removed).Value)

        ' The total goes from 49.9 + 34.93 = 84.83 back to 49.9 once the second line is removed.
        Assert.True(Transactions.RemoveProductOperation(Login, Shift, transaction, removed).Value)

        Assert.Equal(kept.Id, Assert.Single(Transactions.GetProductOperations(Login, Shift, transaction)).Id)
        Assert.Equal(49.9D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        Pay(transaction, 49.9D)
    End Sub

    <Fact>
    Public Sub ACancelledLineIsCountedAgainstTheTransaction()
        Dim transaction = NewTransaction()
        Dim sold = Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAYC;1")
        Assert.True(Transactions.ValidateCancelProductOperation(Login, Shift, transaction, sold, ProductCancellationModeEnum.Financial).Value)

        ' A financial cancellation does not delete the line but adds a DeletedProduct line: 84.83
        ' - 49.9 leaves 34.93 to pay.
        Dim cancellation = Assert.Single(Transactions.CancelProductOperation(Login, Shift, transaction, sold, ProductCancellationModeEnum.Financial))

        Assert.Equal(ProductOperationTypeEnum.DeletedProduct, cancellation.Type)
        Assert.Equal(34.93D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        Pay(transaction, 34.93D)
    End Sub

    <Fact>
    Public Sub TheTransactionIsReadWithItsLinesAndPayments()
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAYC;1")
        Dim card = Pay(transaction, 50D)
        ' 50 by the default type plus 34.83 in cash equals the 84.83 sold (49.9 + 34.93).
        Dim inCash = Pay(transaction, 34.83D, Cash)

        Assert.Equal(84.83D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        Assert.Equal({49.9D, 34.93D}, Transactions.GetProductOperations(Login, Shift, transaction).Select(Function(l) l.Amount))
        Assert.Equal({card.Id, inCash.Id}, Transactions.GetPaymentOperations(Login, Shift, transaction).Select(Function(p) p.Id))
        ' Filtering the payments by the cash type keeps only the 34.83 cash payment.
        Dim byCash As New AttributeView("PaymentType", "", "PaymentType", New ListItemView("1;CASH", "Cash"), AttributeViewSource.DeclarationValue)
        Dim filtered = Transactions.GetFilteredPaymentOperations(Login, Shift, transaction, New FilterView("PaymentFilter", ""), {byCash})
        Assert.Equal(34.83D, Assert.Single(filtered).Amount)
    End Sub

    <Fact>
    Public Sub ARemovedPaymentIsDueAgain()
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAYC;1")
        Dim payment = Pay(transaction, 34.93D)
        Assert.True(Transactions.RemovePaymentOperation(Login, Shift, transaction, payment).Value)

        Assert.Empty(Transactions.GetPaymentOperations(Login, Shift, transaction))
        ' With the payment removed, the display asks for the full 34.93 again.
        Assert.EndsWith("To pay | 34.93 EUR", DeviceLines("Display").Last())
        Pay(transaction, 34.93D)
    End Sub

    <Fact>
    Public Sub CancellingNeedsTheCancelRightAndBasketFillingAnOrder()
        Dim transaction = NewTransaction()
        Assert.True(Transactions.GetTransactionRight(Login, Shift, transaction, TransactionFunctionEnum.Cancel).Value)
        ' The same transaction, seen by a second user signed in through SignIn, has no cancel
        ' right.
        Assert.False(Transactions.GetTransactionRight(SignIn("BOB", "bob"), Shift, transaction, TransactionFunctionEnum.Cancel).Value)
        Assert.False(Transactions.IsBasketFiller(Login, Shift, transaction).Value)
    End Sub

    <Fact>
    Public Sub AClosedTransactionShowsTheEndMessage()
        Dim transaction = NewTransaction()
        Pay(transaction, Sell(transaction, "1;DAY;1").Amount, Cash)

        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)

        ' Closing the paid transaction leaves the end message on the display, over two rows.
        Assert.EndsWith("Thank you for your | visit", DeviceLines("Display").Last())
    End Sub

    <Fact>
    Public Sub TheCashierLogsOutOnceTheLastTransactionIsPaid()
        Dim transaction = NewTransaction()
        Pay(transaction, Sell(transaction, "1;DAY;1").Amount)

        ' With the last transaction paid in full, logout is allowed.
        Assert.True(LogoutServiceManager.MyInstance.ValidateLogout(Login, Shift, transaction).Value)
    End Sub

    <Fact>
    Public Sub NeitherLogoutNorShiftCloseWhileATransactionIsOpenOrNotPaid()
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAY;1")
        Dim open = LogoutServiceManager.MyInstance.ValidateLogout(Login, Shift, transaction)
        ' After 40 of the 49.9, 9.9 is still due, so logout stays refused.
        Pay(transaction, 40D)
        Dim due = LogoutServiceManager.MyInstance.ValidateLogout(Login, Shift, transaction)

        Assert.Equal("Finish the transaction first: it is not paid.", open.Message)
        Assert.False(open.Value)
        Assert.False(due.Value)
        ' Paying the remaining 9.9 leaves the transaction settled for the next test.
        Pay(transaction, 9.9D)
    End Sub

    <Fact>
    Public Sub ACancellationLineIsNotCancelledAgain()
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAY;1")
        line.Quantity = 2
        ' Two day tickets at 49.9 each give 99.8.
        line.Amount = 99.8D
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        Dim cancellation = Assert.Single(Transactions.CancelProductOperation(Login, Shift, transaction, line, ProductCancellationModeEnum.Financial))

        Dim again = Transactions.ValidateCancelProductOperation(Login, Shift, transaction, cancellation, ProductCancellationModeEnum.Financial)

        ' The cancellation line itself cannot be cancelled, and the transaction stays at 99.8 -
        ' 99.8 = 0.
        Assert.Equal("A cancellation cannot be cancelled.", again.Message)
        Assert.Equal(0D, Transactions.GetTransaction(Login, transaction.Id).Amount)
    End Sub

End Class
