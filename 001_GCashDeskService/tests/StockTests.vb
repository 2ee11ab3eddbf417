Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' The stock feature beside the sale: a line of a product kept in stock takes it out of the desk's
''' stock, removing or cancelling the line or its transaction puts it back, and a sale while the
''' stock server is down is refused.
''' </summary>
Public Class StockTests

    Private Const KeptInStock As String = "1;DAYC;1"

    Public Sub New()
        CashDesk.Start()
        ' The host asks for the servers' status after login, which starts the stock feature.
        OnLineServiceManager.MyInstance.GetServers(Login)
    End Sub

    ''' <summary>
    ''' What the stock server holds of the desk's stock: the sum of its flows.
    ''' </summary>
    Private Shared Function Level() As Integer
        Return GBasic.GStore.Get("GStock").Data.Tables("GFlow").Select("Stock_Code = 'SHOP'").Sum(Function(row) CInt(row("Quantity")))
    End Function

    <Fact>
    Public Sub ASoldLineTakesTheProductOutOfStockAndItsRemovalPutsItBack()
        Dim transaction = NewTransaction()
        Dim before = Level()
        Dim line = Sell(transaction, KeptInStock)
        Dim sold = Level()

        Assert.True(Transactions.ValidateRemoveProductOperation(Login, Shift, transaction, line).Value)
        Assert.True(Transactions.RemoveProductOperation(Login, Shift, transaction, line).Value)

        Assert.Equal(before - 1, sold)
        Assert.Equal(before, Level())
    End Sub

    <Fact>
    Public Sub ACancelledLineGoesBackToStock()
        Dim transaction = NewTransaction()
        Dim before = Level()
        Dim line = Sell(transaction, KeptInStock)

        Transactions.CancelProductOperation(Login, Shift, transaction, line, ProductCancellationModeEnum.Financial)

        Assert.Equal(before, Level())
        Assert.Equal(0D, Transactions.GetTransaction(Login, transaction.Id).Amount)
    End Sub

    <Fact>
    Public Sub ACancelledTransactionGivesItsProductsBackToStock()
        Dim sale = NewTransaction()
        Pay(sale, Sell(sale, KeptInStock).Amount)
        Transactions.CloseTransaction(Login, Shift, sale)
        Dim sold = Level()
        Dim current = NewTransaction()

        Assert.True(Shifts.ValidateCancelTransaction(Login, Shift, current, sale).Value)
        Shifts.CancelTransaction(Login, Shift, current, sale, TransactionCancellationModeEnum.NOPRINT_WITHOPERATION)

        Assert.Equal(sold + 1, Level())
        Pay(current, -34.93D)
    End Sub

    <Fact>
    Public Sub NoSaleOfAProductInStockWhileTheStockServerIsDownAndStockIsTakenAgainOnceItIsBack()
        Dim transaction = NewTransaction()
        GStock.GGStock.GetServerManager.ServerDown = True
        Dim refused As ValidationView
        Try
            refused = Transactions.AddProductOperation(Login, Shift, transaction, NewLine(KeptInStock))
        Finally
            GStock.GGStock.GetServerManager.ServerDown = False
        End Try
        Dim before = Level()
        Sell(transaction, KeptInStock)

        Assert.False(refused.Value)
        Assert.Equal("The link with the stock server is lost.", refused.Message)
        Assert.Equal(before - 1, Level())
        Pay(transaction, Transactions.GetTransaction(Login, transaction.Id).Amount)
    End Sub

    <Fact>
    Public Sub AnOrderVoucherTurnedIntoItsProductsTakesThemOutOfStockOnce()
        Dim transaction = NewTransaction()
        Dim before = Level()
        Dim voucher = NewLine(KeptInStock)
        voucher.OrderVoucher = True
        voucher.Quantity = 3
        voucher.Amount = 104.79D
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, voucher).Value)

        Assert.True(Transactions.UpdateShiftFromOrderVoucher(Login, Shift, transaction).Value)

        Assert.Equal(before - 3, Level())
        Pay(transaction, 104.79D)
    End Sub

End Class
