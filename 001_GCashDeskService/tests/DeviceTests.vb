Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' The cash desk's devices as the host drives them: the payment terminal, the cash drawer
''' and the fiscal device (shift open and close, transaction close); what they were sent is
''' in run\local\Devices\&lt;device&gt;.txt.
''' </summary>
Public Class DeviceTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the desk is started before every test; each
    ''' device call below goes through it.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Read on each use; the tests reach the terminal only through this one manager instance.
    ''' </summary>
    Private ReadOnly Property Terminal As ElectronicPaymentServiceManager = ElectronicPaymentServiceManager.MyInstance

    ''' <summary>
    ''' Asks the terminal until it has answered, as the host's payment screen does.
    ''' </summary>
    Private Function Answer(ByVal transaction As TransactionView, ByVal payment As PaymentOperationView, ByVal started As ElectronicPaymentView) As ElectronicPaymentView
        ' The loop starts from the view that StartPayment returned and feeds each CheckPayment
        ' result back in as the previous view. It stops at the first status other than Busy. After
        ' 200 tries 20 ms apart (about 4 s) it returns the last status it saw, which may still be
        ' Busy.
        Dim result = started
        For attempt = 1 To 200
            If result.Status <> ElectronicPaymentStatusEnum.Busy Then Exit For
            Threading.Thread.Sleep(20)
            result = Terminal.CheckPayment(Login, Shift, transaction, payment, result)
        Next
        Return result
    End Function

    <Fact>
    Public Sub ACardPaymentWaitsForTheTerminalAndCashNeedsNone()
        Assert.True(Terminal.InitPaymentTerminal(Login).Value)
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")
        Dim card As New PaymentOperationView With {.PaymentTypeId = "1;CARD>1;EUR", .Amount = line.Amount}
        ' A cash payment type needs no terminal, so StartPayment answers NotRequired at once and
        ' nothing is polled.
        Assert.Equal(ElectronicPaymentStatusEnum.NotRequired, Terminal.StartPayment(Login, Shift, transaction, New PaymentOperationView With {.PaymentTypeId = "1;CASH>1;EUR", .Amount = line.Amount}).Status)
        ' While Hold is set the terminal gives no answer, so the card payment stays Busy on start
        ' and on one check. The Finally clears it even if an assertion fails.
        GSale.GPaymentDeclaration.GTerminal.Hold = True
        Try
            Dim started = Terminal.StartPayment(Login, Shift, transaction, card)
            Assert.Equal(ElectronicPaymentStatusEnum.Busy, started.Status)
            Assert.Equal(ElectronicPaymentStatusEnum.Busy, Terminal.CheckPayment(Login, Shift, transaction, card, started).Status)
            ' Releasing Hold inside the Try lets Answer reach Ready; the Finally clears it again
            ' only as a guard.
            GSale.GPaymentDeclaration.GTerminal.Hold = False

            Assert.Equal(ElectronicPaymentStatusEnum.Ready, Answer(transaction, card, started).Status)
        Finally
            GSale.GPaymentDeclaration.GTerminal.Hold = False
        End Try
        ' The debit is the next-to-last line of the terminal's log and the paid line is the last.
        ' The debit carries the line's amount, 49.90.
        Assert.EndsWith("debit 49.90 DEBIT", DeviceLines("PaymentTerminal").Reverse().Skip(1).First())
        Assert.EndsWith("paid", DeviceLines("PaymentTerminal").Last())
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub ARefusedCardCanBePaidAgainAndAPendingPaymentCancelled()
        Assert.True(Terminal.InitPaymentTerminal(Login).Value)
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAYC;1")
        Dim card As New PaymentOperationView With {.PaymentTypeId = "1;CARD>1;EUR", .Amount = line.Amount}
        ' The failure text applies to the next attempt only, since the retry on the same
        ' transaction below gets Ready.
        GSale.GPaymentDeclaration.GTerminal.NextFailureText = "Card refused"

        Dim refused = Answer(transaction, card, Terminal.StartPayment(Login, Shift, transaction, card))

        ' The refusal comes back as ErrorWithRecovery with the set text, and the same card view
        ' can be started again right after.
        Assert.Equal(ElectronicPaymentStatusEnum.ErrorWithRecovery, refused.Status)
        Assert.Equal("Card refused", refused.Message)
        Assert.Equal(ElectronicPaymentStatusEnum.Ready, Answer(transaction, card, Terminal.StartPayment(Login, Shift, transaction, card)).Status)
        GSale.GPaymentDeclaration.GTerminal.Hold = True
        Try
            ' Hold keeps this payment pending, so CancelPayment acts on a payment still in
            ' progress, and the next check reports Cancelled.
            Dim pending = Terminal.StartPayment(Login, Shift, transaction, card)
            Assert.True(Terminal.CancelPayment(Login, Shift, transaction, pending).Value)
            Assert.Equal("Cancelled", Terminal.CheckPayment(Login, Shift, transaction, card, pending).Message)
        Finally
            GSale.GPaymentDeclaration.GTerminal.Hold = False
        End Try
        ' The cancellation is logged on the terminal as a refusal whose text is Cancelled.
        Assert.EndsWith("refused: Cancelled", DeviceLines("PaymentTerminal").Last())
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub TheCashDrawerOpensForACashierWithTheRight()
        Dim drawer = CashDrawerServiceManager.MyInstance
        ' The same right is asked for two cashiers: the login has it and the second sign-in does
        ' not, so the right is checked per cashier.
        Assert.True(drawer.GetCashDrawerRight(Login, Shift, Nothing, CashDrawerFunctionEnum.OpenCashDrawer).Value)
        Assert.False(drawer.GetCashDrawerRight(SignIn("ANNA", "anna"), Shift, Nothing, CashDrawerFunctionEnum.OpenCashDrawer).Value)

        Assert.True(drawer.OpenCashDrawer(Login, Shift, Nothing).Value)

        ' Opening the drawer is logged as a line ending in " open".
        Assert.EndsWith(" open", DeviceLines("CashDrawer").Last())
    End Sub

    <Fact>
    Public Sub TheFiscalDeviceKeepsTheShiftAndRecordsEachClosedTransaction()
        ' The install and open-shift lines are not at the end of the log, so the whole log is
        ' searched for them.
        Assert.Contains(DeviceLines("FiscalDevice"), Function(l) l.EndsWith("install FD-01 COM1 desk=CD1 currency=EUR owner=Valley Lifts"))
        Assert.Contains(DeviceLines("FiscalDevice"), Function(l) l.EndsWith(" ADMIN Desk supervisor") AndAlso l.Contains(" open shift "))
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAYC;1")
        ' Cash 50.00 plus card 34.83 matches the two passes, 49.90 + 34.93 = 84.83, so the
        ' transaction balances before the close.
        Pay(transaction, 50D, "1;CASH>1;EUR")
        Pay(transaction, 34.83D)

        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)

        ' The last six fiscal lines are this close: open, two items, two payments, close. The
        ' first 20 characters of each line are cut off before comparing.
        Dim recorded = DeviceLines("FiscalDevice").Reverse().Take(6).Reverse().Select(Function(l) l.Substring(20)).ToArray()
        Assert.StartsWith("open transaction ", recorded(0))
        Assert.Equal({"item DAY1 'Day pass adult' 1 x 49.90 = 49.90 tax=", "item DAYC1 'Day pass child' 1 x 34.93 = 34.93 tax=",
                      "payment OrdinaryCash CASH 'Cash' 50.00", "payment Payment CARD 'Card' 34.83", "close transaction total=84.83"}, recorded.Skip(1))
        ' The current shift is closed, which writes the end-of-day line, and OpenCurrentShift then
        ' opens a shift again for the tests that follow.
        Dim closed = Shift
        Assert.True(Shifts.CloseShift(Login, closed, True).Value)
        Assert.EndsWith("end of day", DeviceLines("FiscalDevice").Last())
        Assert.True(OpenCurrentShift().Value)
    End Sub

End Class

''' <summary>
''' Runs with the shutdown (its name holds "Shutdown", see ShutdownLast): Dispose closes the
''' fiscal shift and the fiscal device and ends the payment terminal.
''' </summary>
Public Class DeviceShutdownTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub DisposeClosesTheFiscalShiftAndDeviceAndEndsThePaymentTerminal()
        Assert.True(ElectronicPaymentServiceManager.MyInstance.InitPaymentTerminal(Login).Value)

        ' Disposing the service instance is the shutdown. The fiscal log's last two lines must
        ' then be "close shift" then "close", and the terminal's last line a close.
        GGCashDeskService.MyInstance.Dispose()

        Assert.Equal({"close shift", "close"}, DeviceLines("FiscalDevice").Reverse().Take(2).Reverse().Select(Function(l) l.Substring(20)))
        Assert.EndsWith(" close", DeviceLines("PaymentTerminal").Last())
    End Sub

End Class
