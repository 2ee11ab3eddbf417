Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

Public Class IssuingTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Issuing As IssuingServiceManager = IssuingServiceManager.MyInstance

    ''' <summary>
    ''' A paid line on its medium, as the host leaves it before issuing.
    ''' </summary>
    Private Function SoldOnMedium(ByVal transaction As TransactionView, ByVal productId As String) As ProductOperationView
        Dim line = Sell(transaction, productId)
        Dim additional = ProductAdditionalDataServiceManager.MyInstance
        Dim media = additional.GetProductMedia(Login, Shift, transaction, line)
        Assert.True(additional.SetProductMedium(Login, Shift, transaction, line, New AttributeView(media.Id, media.Id, media.Id, media.DefaultValue, AttributeViewSource.DeclarationValue)).Value)
        Return line
    End Function

    Private Function Poll(ByVal transaction As TransactionView, ByVal view As IssuingView) As IssuingView
        For i = 1 To 20
            Issuing.UpdateIssuing(Login, Shift, transaction, view)
            Console.WriteLine("  {0} q={1} d={2} {3} {4} {5}", view.Status, view.IssuingQuantity, view.IssuingDuplicateTicketQuantity, view.MessageId, view.MessageName, view.MessageManagementMode)
            If view.Status = IssuingStatusEnum.Issued OrElse view.Status = IssuingStatusEnum.InError OrElse view.MessageId IsNot Nothing Then Exit For
        Next
        Return view
    End Function

    <Fact>
    Public Sub Scratch()
        Dim o = Shifts.OpenShift(Login, Shift) : Console.WriteLine("open {0} {1} {2} {3}", o.Value, o.Message, New GDevice.GDevGlobal().GDev.FiscalDevice.IsEnabled, Login.LoginMode)
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAY;1")
        line.Quantity = 2 : line.Amount = line.UnitPrice * 2
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        Dim additional = ProductAdditionalDataServiceManager.MyInstance
        Dim media = additional.GetProductMedia(Login, Shift, transaction, line)
        Assert.True(additional.SetProductMedium(Login, Shift, transaction, line, New AttributeView(media.Id, media.Id, media.Id, media.DefaultValue, AttributeViewSource.DeclarationValue)).Value)
        Pay(transaction, line.Amount)
        Console.WriteLine("pref {0}", Issuing.GetIssuingPreference(Login, Shift, transaction).AutomaticMode)
        Console.WriteLine("right {0} {1}", Issuing.GetIssuingRight(Login, Shift, transaction, IssuingFunctionEnum.Issuing).Value, Issuing.GetIssuingRight(Login, Shift, transaction, IssuingFunctionEnum.DuplicateOnDemand).Value)
        Dim anna = SignIn("ANNA", "anna")
        Dim r = Issuing.GetIssuingRight(anna, Shift, transaction, IssuingFunctionEnum.DuplicateOnDemand)
        Console.WriteLine("anna {0} {1}", r.Value, r.Message)
        GDevice.GGDevice.NextFailureStatus = GDevice.GDeclaration.ERequestStatus.PRINTER_ERROR
        GDevice.GGDevice.NextFailureText = "Paper jam"
        Dim batch = Issuing.StartBatchTicketsIssuing(Login, Shift, transaction, {line})
        Dim view = Poll(transaction, batch(0))
        Console.WriteLine("continue {0}", Issuing.ContinueIssuing(Login, Shift, transaction, view, IssuingStatusManagementModeEnum.MediaRetry, Nothing).Value)
        Poll(transaction, view)
        Poll(transaction, view)
        Dim st = Issuing.GetProductOperationIssuingStatus(Login, Shift, transaction, line)
        Console.WriteLine("status {0} {1}", st.Status, st.IssuingQuantity)
        Console.WriteLine("receipt {0}", Issuing.ValidateReceiptIssuing(Login, Shift, transaction).Value)
        Dim receipt = Issuing.StartReceiptIssuing(Login, Shift, transaction)
        Poll(transaction, receipt)
        Console.WriteLine("dup {0} {1}", Issuing.ValidateDuplicateTicketIssuing(Login, Shift, transaction, line).Value, Issuing.ValidateDuplicateTicketIssuing(Login, Shift, transaction, line).Message)
        Dim types = Issuing.GetDuplicateTicketAttributeTypes(Login, Shift, transaction, line)
        For Each t In types
            Console.WriteLine("type {0} {1}", t.Id, t.StringRepresentation)
        Next
        Dim dups = Issuing.StartDuplicateTicketIssuing(Login, Shift, transaction, line, {New AttributeView(types(0).Id, types(0).Id, types(0).Id, 2, AttributeViewSource.DeclarationValue), New AttributeView(types(1).Id, types(1).Id, types(1).Id, 2, AttributeViewSource.DeclarationValue)})
        For Each d In dups
            Poll(transaction, d)
        Next
        Dim order As New TransactionView With {.Id = transaction.Id, .OrderId = "1;42"}
        r = Issuing.ValidateReceiptIssuing(Login, Shift, order)
        Console.WriteLine("order receipt {0} {1}", r.Value, r.Message)
        Console.WriteLine(String.Join(vbLf, DeviceLines("Printer1")))
        Console.WriteLine(String.Join(vbLf, DeviceLines("Printer2")))
    End Sub

End Class
