Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

Public Class ProductTests

    ''' <summary>
    ''' Each test gets its own transaction, since xUnit creates the class anew for every test and
    ''' the constructor makes one.
    ''' </summary>
    Private ReadOnly _transaction As TransactionView

    Public Sub New()
        CashDesk.Start()
        _transaction = NewTransaction()
    End Sub

    ''' <summary>
    ''' The host's product choice so far: price, product, validity and consumer category.
    ''' </summary>
    Private Shared Function Choice(Optional ByVal priceCategory As String = "1;PUBLIC", Optional ByVal productCategory As String = Nothing, Optional ByVal validityCategory As String = Nothing) As ProductOperationView
        ' The choice starts at the public price category with today as validity start; the product
        ' and validity categories stay Nothing unless given.
        Return New ProductOperationView With {.PriceCategoryId = priceCategory, .ProductCategoryId = productCategory, .ValidityCategoryId = validityCategory, .ValidityStartDate = Date.Today}
    End Function

    <Fact>
    Public Sub ThePriceCategoriesAreThoseTheSaleProfileSellsWithTheCompanysFirst()
        Dim categories = Products.GetPriceCategories(Login, Shift, _transaction, Nothing)

        ' Only the two categories of the sale profile are offered, sorted before comparing; the
        ' preferred one is the public category.
        Assert.Equal({"1;GROUP", "1;PUBLIC"}, categories.Select(Function(c) c.Id).OrderBy(Function(id) id))
        Assert.Equal("1;PUBLIC", Products.GetPreferredPriceCategory(Login, Shift, _transaction, Nothing).Id)
        Assert.Equal("Groups", Products.GetPriceCategory(Login, "1;GROUP").StringRepresentation)
        ' The first category returned must validate for a public choice, whichever it is.
        Assert.True(Products.ValidatePriceCategory(Login, Shift, _transaction, Choice(), categories(0)).Value)
    End Sub

    <Fact>
    Public Sub APriceCategoryOrProductTheSaleProfileDoesNotSellDoesNotValidate()
        Dim staff As New PriceCategoryView("1;STAFF", "Staff")
        ' STAFF is built here rather than taken from the list, and since the sale profile does not
        ' offer it, it fails validation.
        Assert.Equal("The price category is not valid.", Products.ValidatePriceCategory(Login, Shift, _transaction, Choice(), staff).Message)
        Dim child = Products.GetProduct(Login, "1;DAYC;1")
        ' The child pass is not sold in the group price category, so it fails validation there.
        Assert.Equal("The product is not valid.", Products.ValidateProduct(Login, Shift, _transaction, Choice("1;GROUP"), child).Message)
    End Sub

    <Fact>
    Public Sub ProductsAreFoundByPriceCategoryAndByTheirCategories()
        Assert.Equal("Lift passes", Assert.Single(Products.GetProductCategories(Login, Shift, _transaction, Choice())).StringRepresentation)
        Assert.Equal("1;LIFT", Products.GetPreferredProductCategory(Login, Shift, _transaction, Choice()).Id)
        Assert.True(Products.ValidateProductCategory(Login, Shift, _transaction, Choice(), Products.GetProductCategory(Login, "1;LIFT")).Value)
        ' The public category offers 12 products, the group one 7.
        Assert.Equal(12, Products.GetProducts(Login, Shift, _transaction, Choice()).Length)
        Assert.Equal(7, Products.GetProducts(Login, Shift, _transaction, Choice("1;GROUP")).Length) ' 6 day passes and the key-card deposit
        Assert.NotNull(Products.GetPreferredProduct(Login, Shift, _transaction, Choice("1;GROUP")))
        Dim product = Products.GetProduct(Login, "1;DAY;3")
        Assert.Equal("Day pass adult - 3", product.StringRepresentation)
        Assert.True(Products.ValidateProduct(Login, Shift, _transaction, Choice(), product).Value)

        ' Product category, a two-day validity and the child consumer category together narrow the
        ' products to the single child two-day pass.
        Dim choice2 = Choice(productCategory:="1;LIFT", validityCategory:="1;DAYS;2")
        choice2.ConsumerCategoryId = "1;CHILD"
        Assert.Equal("1;DAYC;2", Assert.Single(Products.GetProductsFromCategories(Login, Shift, _transaction, choice2, ProductTypeFilterEnum.AllProductTypes)).Id)
    End Sub

    <Fact>
    Public Sub ThePreferredProductCategoryIsFoundBeforeTheCategoryList()
        ' The shift is opened and the preferred product category is asked for directly, with no
        ' category list read first; it must still be LIFT for the group category.
        Assert.True(OpenCurrentShift().Value)
        Assert.Equal("1;LIFT", Products.GetPreferredProductCategory(Login, Shift, _transaction, Choice("1;GROUP")).Id)
    End Sub

    <Fact>
    Public Sub ValidityAndConsumerCategoriesFollowTheProductsOfTheChoice()
        Dim validities = Products.GetValidityCategories(Login, Shift, _transaction, Choice(productCategory:="1;LIFT"))
        ' Six validity categories follow the lift products; the first is one day, which is also
        ' the preferred one.
        Assert.Equal(6, validities.Length)
        Assert.Equal("1 day(s)", validities(0).StringRepresentation)
        Assert.Equal("1;DAYS;1", Products.GetPreferredValidityCategory(Login, Shift, _transaction, Choice(productCategory:="1;LIFT")).Id)
        Assert.True(Products.ValidateValidityCategory(Login, Shift, _transaction, Choice(productCategory:="1;LIFT"), validities(1)).Value)

        Dim consumers = Products.GetConsumerCategories(Login, Shift, _transaction, Choice("1;GROUP", "1;LIFT", "1;DAYS;1"))
        ' Group sales offer only adults and public sales adults and children, so the child
        ' category fails under groups.
        Assert.Equal("Adult", Assert.Single(consumers).StringRepresentation)
        Assert.Equal(2, Products.GetConsumerCategories(Login, Shift, _transaction, Choice("1;PUBLIC", "1;LIFT", "1;DAYS;1")).Length)
        Assert.False(Products.ValidateConsumerCategory(Login, Shift, _transaction, Choice("1;GROUP", "1;LIFT", "1;DAYS;1"), Products.GetConsumerCategory(Login, "1;CHILD")).Value)
    End Sub

    <Fact>
    Public Sub QuantityDatesAndPriceAreSetForTheChosenProduct()
        ' The cashier ANNA is signed in for the product settings below.
        Dim anna = SignIn("ANNA", "anna")
        Dim line = NewLine("1;DAY;3")
        Dim quantity = Products.GetQuantityFilter(anna, Shift, _transaction, line)
        ' The quantity may run from 1 to 9999, with a threshold of 0.
        Assert.Equal({1D, 9999D}, {quantity.MinValue, quantity.MaxValue})
        Assert.Equal(0, Products.GetQuantityThreshold(anna, Shift, _transaction, line))
        Dim start = Products.GetValidityStartDateFilter(anna, Shift, _transaction, line)
        ' The start date cannot be edited: it defaults to today and may not fall before 1 November
        ' 2026.
        Assert.Equal(AttributeValueRestrictionsEnum.ReadOnly, start.AttributeValueRestrictions)
        Assert.Equal(New Date(2026, 11, 1), start.MinValue)
        Assert.Equal(Date.Today, start.DefaultValue)
        Assert.False(Products.GetValidityStartDatePreference(anna, Shift, _transaction, line).Deposit)

        Assert.True(Products.SetProductValidityEndDate(anna, Shift, _transaction, line).Value)
        ' A 3-day pass starting today at midnight ends one second before midnight three days on,
        ' 23:59:59 of its third day.
        Assert.Equal(Date.Today.AddDays(3).AddSeconds(-1), line.ValidityEndDate)
        ' The three-day pass has no unit price: the call returns Nothing and marks the line
        ' NoUnitPrice, while the two-day pass gets 94.80.
        Assert.Null(Products.SetProductUnitPrice(anna, Shift, _transaction, line))
        Assert.True(line.NoUnitPrice)
        line = NewLine("1;DAY;2")
        Assert.True(Products.SetProductUnitPrice(anna, Shift, _transaction, line).Value)
        Assert.Equal(94.8D, line.UnitPrice)
    End Sub

    <Fact>
    Public Sub AProductOfThePriceCategoryMayBeSoldOnDeposit()
        Assert.True(Products.ValidateDeposit(Login, Shift, _transaction, NewLine("1;DAY;1")).Value)
        ' A day pass line may be sold on deposit, while a group choice with no product is refused.
        Assert.Equal("Deposits are not allowed.", Products.ValidateDeposit(Login, Shift, _transaction, Choice("1;GROUP")).Message)
    End Sub

End Class
