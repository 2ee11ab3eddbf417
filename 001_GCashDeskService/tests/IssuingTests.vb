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

    <Fact>
    Public Sub Scratch()
        Dim transaction = NewTransaction()
        Dim line = SoldOnMedium(transaction, "1;DAY;1")
        Pay(transaction, line.Amount)
        Dim view = Issuing.StartTicketsIssuing(Login, Shift, transaction, line)
        Assert.NotNull(view)
        For i = 1 To 10
            Issuing.UpdateIssuing(Login, Shift, transaction, view)
            Console.WriteLine("{0} {1} {2}", view.Status, view.MessageId, view.MessageName)
            If view.Status = IssuingStatusEnum.Issued Then Exit For
        Next
        Console.WriteLine(String.Join(vbLf, DeviceLines("Printer1")))
        Dim st = GBasic.GStore.Get("GSDControl") : Console.WriteLine(st.FileName & " " & st.Data.Tables.Count & " " & Folder)
        Assert.Equal(IssuingStatusEnum.Issued, view.Status)
    End Sub

End Class
