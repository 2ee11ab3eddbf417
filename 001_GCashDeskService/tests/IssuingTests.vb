Imports System.IO
Imports System.Text.RegularExpressions
Imports GDevice.GDeclaration
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Issuing: the sold tickets printed and encoded, receipts and duplicates, as the
''' host drives them once the sale is paid. The printers write what they print to
''' run\local\Devices\Printer&lt;code&gt;.txt: printer 1 the key cards, printer 2 the paper.
''' </summary>
Public Class IssuingTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Issuing As IssuingServiceManager = IssuingServiceManager.MyInstance

    ''' <summary>
    ''' A paid line of the product on the medium the host offers first (the key card).
    ''' </summary>
    Private Function SoldOnMedium(ByVal transaction As TransactionView, ByVal quantity As Integer) As ProductOperationView
        ' The amount is recomputed after the quantity changes, e.g. 2 × 49.9 = 99.8, so the
        ' payment below covers the whole line.
        Dim line = NewLine("1;DAY;1")
        line.Quantity = quantity
        line.Amount = line.UnitPrice * quantity
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        Dim additional = ProductAdditionalDataServiceManager.MyInstance
        ' The medium is chosen by sending back the offered attribute with its DefaultValue, as
        ' when the cashier keeps the first offer.
        Dim media = additional.GetProductMedia(Login, Shift, transaction, line)
        Assert.True(additional.SetProductMedium(Login, Shift, transaction, line, New AttributeView(media.Id, media.Id, media.Id, media.DefaultValue, AttributeViewSource.DeclarationValue)).Value)
        ' The line is paid for its full amount, so every issuing test starts from a paid line.
        Pay(transaction, line.Amount)
        Return line
    End Function

    ''' <summary>
    ''' Polls as the host's issuing screen does, until the issuing ends or shows a message.
    ''' </summary>
    Private Function Poll(ByVal transaction As TransactionView, ByVal view As IssuingView) As IssuingView
        ' UpdateIssuing changes the view in place. Up to 20 calls are made with no pause, stopping
        ' at Issued or as soon as a MessageId appears, so an error returns to the caller to be
        ' handled.
        For attempt = 1 To 20
            Issuing.UpdateIssuing(Login, Shift, transaction, view)
            If view.Status = IssuingStatusEnum.Issued OrElse view.MessageId IsNot Nothing Then Exit For
        Next
        Return view
    End Function

    Private Shared Function Printed(ByVal printer As String, ByVal count As Integer) As String()
        ' Takes the last count lines that begin with the "  text " prefix, keeps them in log order
        ' and strips that 7-character prefix.
        Return DeviceLines(printer).Where(Function(l) l.StartsWith("  text ")).Reverse().Take(count).Reverse().Select(Function(l) l.Substring(7)).ToArray()
    End Function

    Private Shared Function ControlNumber(ByVal text As String) As Integer
        ' Reads the digits after " no " in a printed ticket text.
        Return CInt(Regex.Match(text, " no (\d+)").Groups(1).Value)
    End Function

    <Fact>
    Public Sub TicketsIssueAutomaticallyAndAnUnknownCashierOrOneWithoutTheRightIsRefused()
        Dim transaction = NewTransaction()
        Assert.Equal(IssuingAutomaticModeEnum.Automatic, Issuing.GetIssuingPreference(Login, Shift, transaction).AutomaticMode)
        Assert.True(Issuing.GetIssuingRight(Login, Shift, transaction, IssuingFunctionEnum.Issuing).Value)
        Assert.True(Issuing.GetIssuingRight(Login, Shift, transaction, IssuingFunctionEnum.DuplicateOnDemand).Value)

        ' An unknown sign-in gets no issuing right; a cashier without the duplicate right is
        ' refused with a message naming SSDuplicateOnDemand.
        Assert.False(Issuing.GetIssuingRight(SignIn("NOBODY", "x"), Shift, transaction, IssuingFunctionEnum.Issuing).Value)
        Dim refused = Issuing.GetIssuingRight(SignIn("ANNA", "anna"), Shift, transaction, IssuingFunctionEnum.DuplicateOnDemand)
        Assert.False(refused.Value)
        Assert.Contains("SSDuplicateOnDemand", refused.Message)
    End Sub

    <Fact>
    Public Sub SoldTicketsArePrintedAndEncodedOnKeyCardsOneByOne()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, 2)
        ' Before issuing, the paid line reports NotStarted.
        Assert.Equal(IssuingStatusEnum.NotStarted, Issuing.GetProductOperationIssuingStatus(Login, Shift, transaction, line).Status)

        ' The batch call takes an array of lines and returns one view per line; one line gives one
        ' view, which is polled to the end.
        Dim view = Poll(transaction, Assert.Single(Issuing.StartBatchTicketsIssuing(Login, Shift, transaction, {line})))

        Assert.Equal(IssuingStatusEnum.Issued, view.Status)
        Assert.Equal(2, view.IssuingQuantity)
        Dim status = Issuing.GetProductOperationIssuingStatus(Login, Shift, transaction, line)
        Assert.Equal(IssuingStatusEnum.Issued, status.Status)
        Assert.Equal(2, status.IssuingQuantity)
        Dim texts = Printed("Printer1", 2)
        Dim today = Date.Today.ToString("yyyy-MM-dd")
        ' The ticket runs from midnight to 23:59:59 of today and shows the unit price 49.9, not
        ' the line's 99.8.
        Assert.Equal("Day pass adult no " & ControlNumber(texts(0)) & " from " & today & "T00:00:00 to " & today & "T23:59:59 price 49.9", texts(0))
        ' The two tickets get consecutive control numbers, e.g. 17 then 18.
        Assert.Equal(ControlNumber(texts(0)) + 1, ControlNumber(texts(1)))
        ' Each ticket is a new key card holding its permission (UPID) in the access control.
        Dim encoded = DeviceLines("Printer1").Where(Function(l) l.Contains("'Day pass adult (")).Reverse().Take(2).ToArray()
        Assert.All(encoded, Sub(l) Assert.Matches("serial=1-\d+ -> SUPPORT_ADDED$", l))
        ' The next-to-last line of the key-card printer's log ends with the permission number.
        Assert.Matches("upid=\d+$", DeviceLines("Printer1").Reverse().Skip(1).First())
        ' A line already issued gives Nothing when it is started again.
        Assert.Null(Issuing.StartTicketsIssuing(Login, Shift, transaction, line))
    End Sub

    <Fact>
    Public Sub APrinterMessageIsRetriedAndAPrinterErrorCancelsItsTicket()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, 2)
        ' The next device request fails with FeederEmpty, a message that offers retry or cancel.
        GDevice.GGDevice.NextFailureStatus = ERequestStatus.FeederEmpty
        Dim view = Poll(transaction, Issuing.StartTicketsIssuing(Login, Shift, transaction, line))

        Assert.Equal(IssuingStatusEnum.InError, view.Status)
        Assert.Equal("FeederEmpty", view.MessageId)
        Assert.Equal("Feeder empty" & vbNewLine & "Ticket printer, Key card", view.MessageName)
        ' Both choices are expected together, combined with Or, so the host may take either.
        Assert.Equal(IssuingStatusManagementModeEnum.MediaRetry Or IssuingStatusManagementModeEnum.Cancel, view.MessageManagementMode)
        ' MediaRetry resumes the same ticket; the next poll then meets the printer error set just
        ' below.
        Assert.True(Issuing.ContinueIssuing(Login, Shift, transaction, view, IssuingStatusManagementModeEnum.MediaRetry, Nothing).Value)
        GDevice.GGDevice.NextFailureStatus = ERequestStatus.PRINTER_ERROR
        GDevice.GGDevice.NextFailureText = "Paper jam"
        view = Poll(transaction, view)

        Assert.Equal(IssuingStatusEnum.InError, view.Status)
        Assert.StartsWith("Printer error (Paper jam)", view.MessageName)
        ' Unlike the feeder message, a printer error offers only ToBeManaged.
        Assert.Equal(IssuingStatusManagementModeEnum.ToBeManaged, view.MessageManagementMode)
        ' Cancelling with a reason drops the failed ticket, so of the two tickets one is issued
        ' and the final quantity is 1.
        Assert.True(Issuing.ContinueIssuing(Login, Shift, transaction, view, IssuingStatusManagementModeEnum.Cancel, "Jammed").Value)
        view = Poll(transaction, view)
        Assert.Equal(IssuingStatusEnum.Issued, view.Status)
        Assert.Equal(1, view.IssuingQuantity)
        ' The last three results, oldest first, are the first attempt's feeder error, the retry's
        ' success and the second ticket's printer error with its text.
        Dim results = DeviceLines("Printer1").Where(Function(l) l.Contains("'Day pass adult (")).Reverse().Take(3).Reverse().Select(Function(l) l.Substring(l.LastIndexOf("-> ") + 3))
        Assert.Equal({"FeederEmpty ()", "SUPPORT_ADDED", "PRINTER_ERROR (Paper jam)"}, results)
    End Sub

    <Fact>
    Public Sub PausedIssuingHoldsTheTicketsAndClearingTheQueueStopsThem()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, 1)
        ' RestartIssuing in the Finally undoes the pause even if an assertion fails.
        Assert.True(Issuing.PauseIssuing(Login, Shift, transaction).Value)
        Try
            Dim view = Issuing.StartTicketsIssuing(Login, Shift, transaction, line)
            Issuing.UpdateIssuing(Login, Shift, transaction, view)
            Assert.True(view.IsPausedIssuing)
            ' While issuing is paused the ticket waits with status None and IsPausedIssuing set.
            Assert.Equal(IssuingStatusEnum.None, view.Status)

            ' Clearing the queue ends the waiting ticket: the view turns Issued with zero tickets,
            ' and the printer log records it as cancelled on the third line from the end.
            Assert.True(Issuing.ClearIssuingWaitingQueue(Login, Shift, transaction, "Out of cards").Value)

            Issuing.UpdateIssuing(Login, Shift, transaction, view)
            Assert.Equal(IssuingStatusEnum.Issued, view.Status)
            Assert.Equal(0, view.IssuingQuantity)
            Assert.EndsWith("-> cancelled", DeviceLines("Printer1").Reverse().Skip(2).First())
        Finally
            Assert.True(Issuing.RestartIssuing(Login, Shift, transaction).Value)
        End Try
    End Sub

    <Fact>
    Public Sub TicketsWaitWhileTheFiscalPrinterIsNotReady()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, 1)
        ' The fiscal adapter is put into a not-ready state with a description. The Finally
        ' restores a ready state even if an assertion fails.
        GDevice.GFiscalAdapter.State = New SkiData.FiscalDevices.StateInfo With {.FiscalDeviceReady = False, .ErrorCode = 7, .Description = "Paper out"}
        Dim view As IssuingView
        Try
            view = Poll(transaction, Issuing.StartTicketsIssuing(Login, Shift, transaction, line))
            Assert.Equal(IssuingStatusEnum.InError, view.Status)
            ' The message joins a fixed text with the state's Description.
            Assert.Equal("The fiscal printer is not ready: Paper out", view.MessageName)
        Finally
            GDevice.GFiscalAdapter.State = New SkiData.FiscalDevices.StateInfo With {.FiscalDeviceReady = True}
        End Try

        ' MediaRetry once the fiscal device is ready again lets the same view finish with one
        ' ticket.
        Assert.True(Issuing.ContinueIssuing(Login, Shift, transaction, view, IssuingStatusManagementModeEnum.MediaRetry, Nothing).Value)

        Assert.Equal(IssuingStatusEnum.Issued, Poll(transaction, view).Status)
        Assert.Equal(1, view.IssuingQuantity)
    End Sub

    <Fact>
    Public Sub AReceiptPrintsTheTransactionTotalButNotForAnOrder()
        Dim transaction = NewTransaction()
        SoldOnMedium(transaction, 2)
        ' Two tickets at 49.9 were paid, so the receipt total is 99.8.
        Assert.True(Issuing.ValidateReceiptIssuing(Login, Shift, transaction).Value)

        Dim view = Poll(transaction, Issuing.StartReceiptIssuing(Login, Shift, transaction))

        Assert.Equal(IssuingStatusEnum.Issued, view.Status)
        Assert.Equal({"Receipt desk CD1 cashier ADMIN total 99.8"}, Printed("Printer2", 1))
        ' A view holding only the same Id and an OrderId is enough to have the receipt refused.
        Dim order As New TransactionView With {.Id = transaction.Id, .OrderId = "1;42"}
        Assert.Equal("An order has no receipt.", Issuing.ValidateReceiptIssuing(Login, Shift, order).Message)
    End Sub

    <Fact>
    Public Sub DuplicatesArePrintedForTheChosenControlNumbersOrForAllOutsideThem()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, 3)
        ' A duplicate needs the original ticket to be issued first.
        Assert.Equal("The ticket has not been issued yet.", Issuing.ValidateDuplicateTicketIssuing(Login, Shift, transaction, line).Message)
        Poll(transaction, Issuing.StartTicketsIssuing(Login, Shift, transaction, line))
        Assert.True(Issuing.ValidateDuplicateTicketIssuing(Login, Shift, transaction, line).Value)
        Dim types = Issuing.GetDuplicateTicketAttributeTypes(Login, Shift, transaction, line).Cast(Of NumericAttributeTypeView)().ToArray()
        ' MinValue of the first attribute is the lowest control number; both attributes span
        ' first..first+2 for the three tickets.
        Dim first = CInt(types(0).MinValue)
        Assert.Equal({"First duplicate " & first & ".." & first + 2, "Last duplicate " & first & ".." & first + 2}, types.Select(Function(t) t.StringRepresentation))
        Dim range = Function(from As Integer, [to] As Integer) {New AttributeView(types(0).Id, "", types(0).Id, from, AttributeViewSource.DeclarationValue), New AttributeView(types(1).Id, "", types(1).Id, [to], AttributeViewSource.DeclarationValue)}

        ' The bounds are passed reversed, (first+2, first+1), and the two tickets between them are
        ' still duplicated, printed in ascending order.
        Dim duplicates = Issuing.StartDuplicateTicketIssuing(Login, Shift, transaction, line, range(first + 2, first + 1))

        Assert.All(duplicates, Sub(d) Assert.Equal(IssuingStatusEnum.Issued, Poll(transaction, d).Status))
        Assert.Equal({"Duplicate Day pass adult no " & first + 1, "Duplicate Day pass adult no " & first + 2}, Printed("Printer2", 2))
        ' A range reaching past the issued numbers, to first+3, yields a duplicate for each of the
        ' three tickets.
        Assert.Equal(3, Issuing.StartDuplicateTicketIssuing(Login, Shift, transaction, line, range(first + 2, first + 3)).Length)
    End Sub

    <Fact>
    Public Sub APendingControlPhotoIsCopiedToTheSharedFolder()
        ' The photo is placed in the pending folder before the queue starts, so the queue finds it
        ' there.
        Dim pending = Path.Combine(Folder, "run", "local", "PendingPhoto")
        Directory.CreateDirectory(pending)
        File.WriteAllText(Path.Combine(pending, "CD1_7_20270430.jpg"), "photo")
        Dim issuingService = GCashDeskService.GIssuingService.MyInstance

        Assert.True(issuingService.InitPhotoControlQueue().Value)

        ' The queue is emptied before the copy: the pending file goes once the copy is done.
        For attempt = 1 To 300
            ' Waits up to 300 × 100 ms (about 30 s) for the pending file to disappear; the loop
            ' ends either way and the asserts below decide.
            If Not File.Exists(Path.Combine(pending, "CD1_7_20270430.jpg")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The copy keeps the file's name and content.
        Assert.Equal("photo", File.ReadAllText(Path.Combine(Folder, "run", "shared", "Photo", "Control", "CD1_7_20270430.jpg")))
        Assert.Equal(0, issuingService.CountPendingPhotoControl)
        Assert.True(issuingService.IsPhotoControlOnline)
    End Sub

End Class
