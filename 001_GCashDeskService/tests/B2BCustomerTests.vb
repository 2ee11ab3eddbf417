Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Sales to contract (B2B) customers: the choice of the customer, its voucher, its contract price,
''' the on-account payment and the move of a closed sale to another customer.
''' </summary>
Public Class B2BCustomerTests

    ''' <summary>
    ''' xUnit runs this constructor before every test, so each test starts after CashDesk.Start.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Both managers are read through MyInstance when the instance is built.
    ''' </summary>
    Private ReadOnly Property Customers As B2BCustomerServiceManager = B2BCustomerServiceManager.MyInstance
    Private ReadOnly Property TransactionData As TransactionAdditionalDataServiceManager = TransactionAdditionalDataServiceManager.MyInstance

    ''' <summary>
    ''' A new transaction of the customer, as the host opens it: the customer chosen and set, then
    ''' the voucher its contract asks for.
    ''' </summary>
    Private Function CustomerTransaction(ByVal code As String, ByVal voucher As String) As TransactionView
        ' The customer is validated before it is set, and only then is the voucher its contract
        ' asks for validated and added; a failure at any step fails the calling test through the
        ' helper's assertions.
        Dim transaction = NewTransaction()
        ' Codes are given bare and prefixed with "1;", so ALPINA becomes the id 1;ALPINA.
        Dim customer = Customers.GetB2BCustomer(Login, "1;" & code)
        Assert.True(Customers.ValidateB2BCustomer(Login, Shift, transaction, Nothing, customer).Value)
        Assert.True(Customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, customer).Value)
        ' The voucher attribute uses Voucher as its first and third arguments and the voucher text
        ' as both its second argument and its value.
        Dim attribute As New AttributeView("Voucher", voucher, "Voucher", voucher, AttributeViewSource.DeclarationValue)
        Assert.True(TransactionData.ValidateTransactionAttribute(Login, Shift, transaction, attribute).Value)
        Assert.True(TransactionData.AddTransactionAttribute(Login, Shift, transaction, attribute).Value)
        Return transaction
    End Function

    ''' <summary>
    ''' A line priced in the transaction's preferred price category.
    ''' </summary>
    Private Function SellAtPreferredPrice(ByVal transaction As TransactionView, ByVal productId As String) As ProductOperationView
        ' The category comes from the transaction, so for a customer transaction it follows the
        ' contract: 1;GROUP for ALPINA.
        Dim category = Products.GetPreferredPriceCategory(Login, Shift, transaction, Nothing)
        Dim line = NewLine(productId, category.Id)
        ' SetProductUnitPrice fills UnitPrice for the chosen category. The amount is then worked
        ' out here before the add, for example 44.9 × 1 = 44.9 for one ALPINA day pass.
        Products.SetProductUnitPrice(Login, Shift, transaction, line)
        line.Amount = line.UnitPrice * line.Quantity
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        Return line
    End Function

    <Fact>
    Public Sub TheCashierChoosesAmongTheCustomersOfTheSaleProfileThatMayBuy()
        Dim transaction = NewTransaction()
        Dim offered = Customers.GetB2BCustomers(Login, Shift, transaction, Nothing)

        ' The offer is sorted before comparing, and the blocked 1;CHALET is not among the four.
        Assert.Equal({"1;ALPINA", "1;BELLEVUE", "1;SKISCHOOL", "1;TOURS"}, offered.Select(Function(c) c.Id).OrderBy(Function(id) id))
        Assert.Equal("Hotel Alpina", Customers.GetB2BCustomer(Login, "1;ALPINA").StringRepresentation)
        ' The login also holds the right to sell to contract customers.
        Assert.True(Customers.GetB2BCustomerRight(Login, Shift, transaction, B2BCustomerFunctionEnum.SaleToContractCustomer).Value)
    End Sub

    <Fact>
    Public Sub ABlockedCustomerDoesNotValidate()
        Dim transaction = NewTransaction()
        Dim blocked = Customers.GetB2BCustomer(Login, "1;CHALET")

        Dim validation = Customers.ValidateB2BCustomer(Login, Shift, transaction, Nothing, blocked)

        ' A blocked customer can still be fetched by id, but it fails validation with this
        ' message.
        Assert.False(validation.Value)
        Assert.Equal("The B2B customer is not valid for the sale.", validation.Message)
    End Sub

    <Fact>
    Public Sub TheVoucherNumberIsAskedAndCannotBeLeftEmpty()
        Dim transaction = NewTransaction()
        ' The customer is set without validation, since only the voucher type matters here.
        Customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, Customers.GetB2BCustomer(Login, "1;ALPINA"))

        Dim type = Assert.Single(TransactionData.GetTransactionAttributeTypes(Login, Shift, transaction))
        Dim empty As New AttributeView("Voucher", "", "Voucher", "", AttributeViewSource.DeclarationValue)

        Assert.Equal("Voucher", type.Id)
        Assert.Equal(AttributeValueRestrictionsEnum.Mandatory, type.AttributeValueRestrictions)
        ' The voucher is Mandatory, so an empty value does not validate.
        Assert.False(TransactionData.ValidateTransactionAttribute(Login, Shift, transaction, empty).Value)
        ' Setting the customer back to Nothing undoes the choice on this open transaction.
        Customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub AnOrderCapturedForACustomerHasItsNumberForVoucher()
        Dim transaction = NewTransaction()
        Customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, Customers.GetB2BCustomer(Login, "1;ALPINA"))
        ' The order id is the kind Sale, the status name and, after '>', the order's id. Its part
        ' after "1;", O101, becomes the voucher's default.
        transaction.OrderId = "Sale;" & GGCLient.GMOrder.StatusEnum.Pending.ToString() & ">1;O101"

        Dim type = Assert.Single(TransactionData.GetTransactionAttributeTypes(Login, Shift, transaction))

        Assert.Equal("O101", type.DefaultValue)
        ' A voucher taken from an order cannot be changed.
        Assert.Equal(AttributeValueRestrictionsEnum.ReadOnly, type.AttributeValueRestrictions)
        Customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub ACustomerSaleCarriesItsVoucherAndContractPriceAndGoesOnAccount()
        Dim transaction = CustomerTransaction("ALPINA", "V-1001")
        Dim line = SellAtPreferredPrice(transaction, "1;DAY;1")

        ' ALPINA's preferred category is 1;GROUP, where the day pass costs 44.9.
        Assert.Equal("1;GROUP", line.PriceCategoryId)
        Assert.Equal(44.9D, line.UnitPrice)
        Assert.Equal("V-1001", Assert.Single(TransactionData.GetTransactionAttributes(Login, Shift, transaction)).Value)
        ' The contract asks for one mandatory payment on account, 1;TERM>1;EUR, over the full
        ' 44.9.
        Dim onAccount = Assert.Single(Payments.GetMandatoryPaymentOperations(Login, Shift, transaction))
        Assert.Equal("1;TERM>1;EUR", onAccount.PaymentTypeId)
        Assert.Equal(44.9D, onAccount.Amount)

        ' The offered payment is given a fresh Guid id before it is added.
        onAccount.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.AddPaymentOperation(Login, Shift, transaction, onAccount).Value)
        Assert.Equal("Payment On account", Assert.Single(Transactions.GetPaymentOperations(Login, Shift, transaction)).StringRepresentation)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
        ' After closing, creating a transaction gives an id that differs from the closed one.
        Assert.NotEqual(transaction.Id, Transactions.CreateTransaction(Login, Shift).Id)
    End Sub

    <Fact>
    Public Sub AClosedSaleMovesToAnotherCustomerWithItsVoucher()
        Dim sale = ClosedOnAccount("V-1002")

        ' The move is made from a new current transaction; the old line's cancellation lands
        ' there, as read back below.
        Dim current = NewTransaction()
        Assert.True(Customers.GetTransactionPriceCategoryModificationRight(Login, Shift, sale).Value)
        ' The move asks for customer, price category and voucher; once 1;BELLEVUE is chosen, the
        ' last type returned is the voucher.
        Dim types = Customers.GetTransactionB2BCustomerModificationAttributeTypes(Login, Shift, current, sale)
        Dim bellevue = Customers.GetB2BCustomer(Login, "1;BELLEVUE")
        Dim chosen = Customers.SetTransactionB2BCustomerModificationAttribute(Login, Shift, current, sale, New AttributeView("B2BCustomer", "", "B2BCustomer", New ListItemView(bellevue.Id, bellevue.StringRepresentation), AttributeViewSource.DeclarationValue))
        Assert.Equal({"B2BCustomer", "PriceCategory", "Voucher"}, types.Select(Function(t) t.Id))
        Assert.Equal("Voucher", chosen.Last().Id)
        ' The move needs a voucher: an empty one is refused and V-2002 is accepted.
        Assert.Equal("The voucher number is missing.", Customers.ValidateTransactionB2BCustomerModification(Login, Shift, sale, bellevue, Nothing, "").Message)
        Assert.True(Customers.ValidateTransactionB2BCustomerModification(Login, Shift, sale, bellevue, Nothing, "V-2002").Value)

        ' ModifyTransactionB2BCustomer returns the transaction that follows the moved sale.
        Dim following = Customers.ModifyTransactionB2BCustomer(Login, Shift, sale, bellevue, Nothing, "V-2002")

        Dim cancelled = Transactions.GetTransaction(Login, current.Id)
        Assert.Equal(ProductOperationTypeEnum.DeletedProduct, Assert.Single(Transactions.GetProductOperations(Login, Shift, cancelled)).Type)
        ' The moved sale is the transaction just before it, so a following id of 42 gives 41; CInt
        ' needs the id to be numeric text.
        Dim moved = Transactions.GetTransaction(Login, CStr(CInt(following.Id) - 1))
        ' The moved sale carries 1;BELLEVUE, the new voucher, and both its line and its on-account
        ' payment at 44.9.
        Assert.Equal("1;BELLEVUE", moved.B2BCustomerId)
        Assert.Equal("V-2002", Assert.Single(TransactionData.GetTransactionAttributes(Login, Shift, moved)).Value)
        Assert.Equal(44.9D, Assert.Single(Transactions.GetProductOperations(Login, Shift, moved)).Amount)
        Assert.Equal(44.9D, Assert.Single(Transactions.GetPaymentOperations(Login, Shift, moved)).Amount)
    End Sub

    <Fact>
    Public Sub AClosedSaleMayMoveToThePublicPriceCategory()
        ' ClosedOnAccount leaves the sale with ALPINA at the GROUP price.
        Dim sale = ClosedOnAccount("V-3001")
        NewTransaction()
        ' The public category is picked from the categories offered for the closed sale.
        Dim publicCategory = Products.GetPriceCategories(Login, Shift, sale, Nothing).Single(Function(c) c.Id = "1;PUBLIC")

        ' Keeping ALPINA while switching to the public category validates with the same voucher.
        Assert.True(Customers.ValidateTransactionB2BCustomerModification(Login, Shift, sale, Customers.GetB2BCustomer(Login, "1;ALPINA"), publicCategory, "V-3001").Value)
        ' Without a customer the sale stays with its own.
        Assert.True(Customers.ValidateTransactionB2BCustomerModification(Login, Shift, sale, Nothing, publicCategory, "V-3001").Value)
    End Sub

    ''' <summary>
    ''' A sale of a day pass to ALPINA with its voucher, closed on account, read back.
    ''' </summary>
    Private Function ClosedOnAccount(ByVal voucher As String) As TransactionView
        ' The sale gets customer and voucher, one GROUP-priced day pass, and the first mandatory
        ' payment with a fresh id, and then it is closed.
        Dim sale = CustomerTransaction("ALPINA", voucher)
        SellAtPreferredPrice(sale, "1;DAY;1")
        Dim onAccount = Payments.GetMandatoryPaymentOperations(Login, Shift, sale)(0)
        onAccount.Id = Guid.NewGuid().ToString()
        Transactions.AddPaymentOperation(Login, Shift, sale, onAccount)
        Transactions.CloseTransaction(Login, Shift, sale)
        ' The sale is read back by id, so the caller sees it as it was stored after closing.
        Return Transactions.GetTransaction(Login, sale.Id)
    End Function

End Class
