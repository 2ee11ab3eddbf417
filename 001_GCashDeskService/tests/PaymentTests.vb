Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

Public Class PaymentTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub CashAndCardAreOfferedInTheMainCurrency()
        Dim types = Payments.GetPaymentTypes(Login, Shift, Nothing)

        ' Payment type ids read "company;type>company;currency"; they are sorted first, so the
        ' order the service returns them in is not tested.
        Assert.Equal({"1;CARD>1;EUR", "1;CASH>1;EUR"}, types.Select(Function(t) t.Id).OrderBy(Function(id) id))
        ' The cash type 1;CASH>1;EUR is both the one found for cash and the preferred one, and it
        ' uses the cash drawer.
        Assert.Equal("1;CASH>1;EUR", Payments.GetPaymentTypeForCash(Login, Shift, Nothing, Nothing).Id)
        Assert.True(Payments.GetPaymentTypeForCash(Login, Shift, Nothing, Nothing).UseCashDrawer)
        Assert.Equal("1;CASH>1;EUR", Payments.GetPreferredPaymentType(Login, Shift, Nothing, Nothing).Id)
        Assert.Equal("Card", Payments.GetPaymentType(Login, "1;CARD>1;EUR").StringRepresentation)
    End Sub

    <Fact>
    Public Sub OnlyTheOfferedPaymentTypesValidate()
        Assert.True(Payments.ValidatePaymentType(Login, Shift, Nothing, Payments.GetPaymentType(Login, "1;CARD>1;EUR")).Value)
        ' The card type in francs is refused though a card type exists: code and currency together
        ' must match an offered type.
        Assert.False(Payments.ValidatePaymentType(Login, Shift, Nothing, New PaymentTypeView("1;CARD>1;CHF", "Card", "1;CHF", False)).Value)
        ' A missing payment type is refused with a message rather than an exception.
        Assert.Equal("The payment type is not valid.", Payments.ValidatePaymentType(Login, Shift, Nothing, Nothing).Message)
    End Sub

    <Theory>
    <InlineData("1;CASH>1;EUR", 84.83, 84.85, -0.02)>
    <InlineData("1;CARD>1;EUR", 84.83, 84.83, 0)>
    Public Sub ACashPaymentIsRoundedToTheCoinsAndACardPaymentIsNot(ByVal type As String, ByVal amount As Decimal, ByVal rounded As Decimal, ByVal difference As Decimal)
        Dim transaction = NewTransaction()
        Dim payment As New PaymentOperationView With {.PaymentTypeId = type, .Amount = amount}

        ' Cash moves 84.83 to 84.85 and keeps the difference as 84.83 - 84.85 = -0.02; the card
        ' amount stays 84.83 with no difference.
        Assert.True(Payments.ApplyPaymentOperationRoundingRules(Login, Shift, transaction, payment, amount).Value)

        Assert.Equal(rounded, payment.Amount)
        Assert.Equal(rounded, payment.AmountInMainCurrency)
        Assert.Equal(difference, payment.AmountDifferenceInMainCurrency)
    End Sub

    <Fact>
    Public Sub ChangeIsRefundedInCash()
        ' A negative amount is change owed: it is refunded in cash in euro, and not automatically.
        Dim preference = Payments.GetRefundPreference(Login, Shift, NewTransaction(), New PaymentOperationView With {.Amount = -15.17D})

        Assert.Equal("1;CASH>1;EUR", preference.PaymentType.Id)
        Assert.Equal("1;EUR", preference.PaymentType.CurrencyId)
        Assert.False(preference.AutoRefundByCash)
    End Sub

    <Fact>
    Public Sub AmountsAreShownAndConvertedInTheCurrencies()
        Dim currencies = CurrencyServiceManager.MyInstance
        Dim euro = currencies.GetMainCurrency(Login)
        Dim franc = currencies.GetCurrency(Login, "1;CHF")

        Assert.Equal("1;EUR", euro.Id)
        Assert.Equal("Swiss franc", franc.StringRepresentation)
        ' Format follows the current culture's "N2" and places the code after a euro amount but
        ' before a franc amount.
        Assert.Equal(84.83D.ToString("N2") & " EUR", currencies.Format(84.83D, euro))
        Assert.Equal("CHF " & 100D.ToString("N2"), currencies.Format(100D, franc))
        ' 100 francs convert to 106 euros.
        Assert.Equal(106D, currencies.Convert(100D, franc, euro))
    End Sub

End Class
