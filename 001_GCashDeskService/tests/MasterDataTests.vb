Imports Xunit

''' <summary>
''' The master data the head office sends to the desk. It changes a price, so its
''' collection runs after the others but the shutdown (see ShutdownLast).
''' </summary>
Public Class MasterDataTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub TheHeadOfficesPriceReachesTheSale()
        Dim desk = GGCashDeskService.MyInstance

        Assert.True(desk.CheckReceiveGD(Login))
        Dim received = desk.ReceiveGD(Login)

        Assert.True(received.Value, received.Message)
        Assert.Equal(52D, NewLine("1;DAY;1").UnitPrice)
    End Sub

End Class
