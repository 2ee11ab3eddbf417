Imports Skidata.CashDeskServices
Imports Xunit

''' <summary>
''' A sale on a miles card: the loyalty logo of the transaction and the discount its miles allow.
''' </summary>
Public Class MilesTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub AMilesCardMarksTheSaleAndItsMilesPayPartOfIt()
        Dim transaction = NewTransaction()
        ' A new transaction has no logo; reading the miles card M-1001 is what must give it one,
        ' as checked after the sale.
        Assert.Null(Transactions.GetTransactionLogo(Login, Shift, transaction))
        Dim card = DataCarrierServiceManager.MyInstance.UpdateTransactionFromDataCarrier(Login, Shift, transaction, Nothing, New DataCarrierView("M-1001", "M-1001"))
        Assert.True(card.Value, card.Message)
        Sell(transaction, "1;DAY;1")

        ' The discount is priced in the miles price category, which holds the miles ticket.
        Dim discount = Transactions.GetTransactionDiscountProductOperation(Login, Shift, transaction, New ProductOperationView With {.PriceCategoryId = "1;MILES", .ValidityStartDate = Date.Today})

        Assert.NotNull(Transactions.GetTransactionLogo(Login, Shift, transaction))
        Assert.Equal("1;MILEDEBIT;1", discount.ProductId)
        ' 400 miles buy 20.00 off, 20 miles to the unit; the discount is only computed here and
        ' never added, so the full 49.90 is paid.
        Assert.Equal(400D, discount.VariableValue)
        Assert.Equal(-20D, discount.Amount)
        Assert.Equal("1;C100", discount.B2CCustomerId)
        Pay(transaction, 49.9D)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
    End Sub

    <Fact>
    Public Sub TheMilesADiscountSpendsAreTakenFromTheCardsCustomer()
        ' Customer C110 of company 1 is read before and after the sale to compare its miles; the
        ' card 1-0C11E1A1 read below must belong to this customer.
        Dim customer As New GGCLient.GClient With {.CompanyCode = New GBasic.GBString("1"), .Code = New GBasic.GBString("C110")}
        Dim before = customer.GetMilesAmount()
        Dim transaction = NewTransaction()
        Assert.True(DataCarrierServiceManager.MyInstance.UpdateTransactionFromDataCarrier(Login, Shift, transaction, Nothing, New DataCarrierView("1-0C11E1A1", "1-0C11E1A1")).Value)
        Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAY;1")
        Dim discount = Transactions.GetTransactionDiscountProductOperation(Login, Shift, transaction, New ProductOperationView With {.PriceCategoryId = "1;MILES", .ValidityStartDate = Date.Today})
        ' The computed discount gets a fresh Guid as its id before it is added to the transaction
        ' as a line.
        discount.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, discount).Value)
        ' Two passes at 49.90 make 99.80; less the 60.00 discount, 39.80 remains to pay.
        Pay(transaction, 39.8D)

        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)

        ' 1200 miles for 60.00 keeps the rate of 20 miles per unit seen in the first test.
        Assert.Equal({1200D, -60D}, {discount.VariableValue, discount.Amount})
        ' The balance falls by the 1200 miles spent and rises by 100 once the sale is closed.
        Assert.Equal(before - 1200 + 100, customer.GetMilesAmount())
    End Sub

End Class
