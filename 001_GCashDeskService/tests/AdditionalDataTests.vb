Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' What a sold line carries beside its product: additional products, attributes and their
''' edition, the ticket medium, a discount, the reference of a cancellation, the end customer, and
''' the attributes of a payment.
''' </summary>
Public Class AdditionalDataTests

    ''' <summary>
    ''' xUnit makes a new instance per test, so CashDesk.Start runs before each test.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Data As ProductAdditionalDataServiceManager = ProductAdditionalDataServiceManager.MyInstance

    ''' <summary>
    ''' Builds a declared attribute value of the given type. A fresh Guid on each call keeps two
    ''' values of the same type apart, and the type id is passed as both the second and third
    ''' arguments.
    ''' </summary>
    Private Shared Function Attribute(ByVal typeId As String, ByVal value As Object) As AttributeView
        Return New AttributeView(Guid.NewGuid().ToString(), typeId, typeId, value, AttributeViewSource.DeclarationValue)
    End Function

    ''' <summary>
    ''' Renders each attribute as "type=value" for comparison: a list value contributes its item Id
    ''' and anything else its CStr. A level of item 1;ADV gives "1;LEVEL=1;ADV", while a value of
    ''' Nothing adds nothing after '=', giving "1;LEVEL=".
    ''' </summary>
    Private Shared Function Values(ByVal attributes As AttributeView()) As IEnumerable(Of String)
        Return attributes.Select(Function(a) a.AttributeTypeId & "=" & If(TypeOf a.Value Is ListItemView, DirectCast(a.Value, ListItemView).Id, CStr(a.Value)))
    End Function

    <Fact>
    Public Sub TheChildPassIsRecommendedWithTheAdultPassAndSoldLinkedToIt()
        Dim transaction = NewTransaction()
        Dim main = Sell(transaction, "1;DAY;1")

        ' Exactly one recommendation is expected for the adult day pass, while the mandatory and
        ' optional queries below return Nothing, not empty arrays.
        Dim recommended = Assert.Single(Data.GetRecommendedAdditionalProducts(Login, Shift, transaction, main, True))

        Assert.Null(Data.GetMandatoryAdditionalProducts(Login, Shift, transaction, main, True))
        Assert.Null(Data.GetOptionalAdditionalProducts(Login, Shift, transaction, main, True))
        ' The recommended product id is the main product id and the child product id joined by
        ' '>'.
        Assert.Equal("1;DAY;1>1;DAYC;1", recommended.ProductId)
        Assert.Equal(34.93D, recommended.UnitPrice)
        ' The offered operation is given a fresh Guid id before it is added as a line.
        recommended.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, recommended).Value)
        Dim linked = Transactions.GetProductOperations(Login, Shift, transaction).Last()
        ' The added child line points back to the adult line through MainProductOperationId.
        Assert.Equal(main.Id, linked.MainProductOperationId)
        ' 84.83 covers both lines: 34.93 for the child pass leaves 49.90 for the day pass.
        Pay(transaction, 84.83D)
    End Sub

    <Fact>
    Public Sub TheAttributesOfALineAreAskedCheckedKeptAndRemoved()
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")

        Dim types = Data.GetProductAttributeTypes(Login, Shift, transaction, line)
        ' Two attribute types come back in this order: a free-text name, then a level chosen from
        ' a list whose ids are sorted before comparing.
        Assert.Equal({"1;NAME", "1;LEVEL"}, types.Select(Function(t) t.Id))
        Assert.IsType(Of RegularStringAttributeTypeView)(types(0))
        Assert.Equal({"1;ADV", "1;BEG"}, DirectCast(types(1), ListAttributeTypeView).List.Select(Function(i) i.Id).OrderBy(Function(id) id))
        Dim name = Attribute("1;NAME", "Lea Berg")
        ' The level's value is the list item object itself, not its id text; a typed string is
        ' refused, as the next test shows.
        Dim level = Attribute("1;LEVEL", DirectCast(types(1), ListAttributeTypeView).List.First(Function(i) i.Id = "1;ADV"))
        ' The same argument 1 is passed to every attribute call on this line, and the values read
        ' back below are the ones added with it.
        Assert.True(Data.ValidateProductAttribute(Login, Shift, transaction, line, 1, name).Value)
        Assert.True(Data.AddProductAttribute(Login, Shift, transaction, line, 1, name).Value)
        Assert.True(Data.AddProductAttribute(Login, Shift, transaction, line, 1, level).Value)
        Assert.Equal({"1;NAME=Lea Berg", "1;LEVEL=1;ADV"}, Values(Data.GetProductAttributes(Login, Shift, transaction, line, 1)))

        ' Removing the level keeps its type in the result with no value, so the read gives
        ' "1;LEVEL=" instead of dropping the entry.
        Assert.True(Data.RemoveProductAttribute(Login, Shift, transaction, line, 1, level).Value)

        Assert.Equal({"1;NAME=Lea Berg", "1;LEVEL="}, Values(Data.GetProductAttributes(Login, Shift, transaction, line, 1)))
        Assert.Equal("Ski level", Data.GetProductAttributeType(Login, "1;LEVEL").StringRepresentation)
        ' Each test here ends by paying the amount it sold.
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub AnAttributeOutsideItsListOrPatternIsRefused()
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")

        ' A text that is not an item of the list is refused.
        Assert.Equal("The value is not in the list.", Data.ValidateProductAttribute(Login, Shift, transaction, line, 1, Attribute("1;LEVEL", "EXPERT")).Message)
        ' BEG is the end of the item id 1;BEG, but it is given as free text, which a list type
        ' rejects with its own message.
        Assert.Equal("A value of the list cannot be typed as a free value.", Data.ValidateProductAttribute(Login, Shift, transaction, line, 1, Attribute("1;LEVEL", "BEG")).Message)
        ' The digit and the '#' in L3a# do not fit the name's pattern.
        Assert.Equal("The value has not the expected form.", Data.ValidateProductAttribute(Login, Shift, transaction, line, 1, Attribute("1;NAME", "L3a#")).Message)
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub TheAttributesOfASoldLineAreEditedInTheirOwnEdition()
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")
        Data.AddProductAttribute(Login, Shift, transaction, line, 1, Attribute("1;NAME", "Lea Berg"))

        ' The edition is opened in ProductAttributeModification mode; while it is open only the
        ' name type is offered, as the single type read next shows.
        Assert.True(Data.StartProductAttributesEdition(Login, Shift, transaction, line, AttributeEditionModeEnum.ProductAttributeModification).Value)
        Dim editable = Data.GetProductAttributeTypes(Login, Shift, transaction, line)
        ' Adding a name inside the edition replaces the stored one, since the first value read
        ' afterwards is the new name.
        Assert.True(Data.AddProductAttribute(Login, Shift, transaction, line, 1, Attribute("1;NAME", "Lea Berg-Keller")).Value)
        ' Stopping the edition leaves no ProductAttributesModification entry in the line's
        ' SourceParameterIds and brings back both attribute types.
        Assert.True(Data.StopProductAttributesEdition(Login, Shift, transaction, line, AttributeEditionModeEnum.ProductAttributeModification).Value)

        Assert.Equal("1;NAME", Assert.Single(editable).Id)
        Assert.Equal("1;NAME=Lea Berg-Keller", Values(Data.GetProductAttributes(Login, Shift, transaction, line, 1)).First())
        Assert.DoesNotContain("ProductAttributesModification", line.SourceParameterIds)
        Assert.Equal(2, Data.GetProductAttributeTypes(Login, Shift, transaction, line).Length)
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub TheTicketIsIssuedOnTheMediumChosen()
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")

        Dim media = Data.GetProductMedia(Login, Shift, transaction, line)
        ' The default medium offered is set as the line's medium; the message is passed to
        ' Assert.True so that a refusal shows its reason.
        Dim v = Data.SetProductMedium(Login, Shift, transaction, line, Attribute("Media", media.DefaultValue))
        Assert.True(v.Value, v.Message)

        Assert.Equal("Key card", DirectCast(media.DefaultValue, ListItemView).StringRepresentation)
        ' The stored medium is the key card item, whose id is 1;CARD.
        Assert.Equal("1;CARD", DirectCast(Data.GetProductMedium(Login, Shift, transaction, line).Value, ListItemView).Id)
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub ADiscountIsTakenOffTheNormalPrice()
        Dim transaction = NewTransaction()
        ' NewLine builds a line without adding it to the transaction, and the discount is priced
        ' on this line.
        Dim line = NewLine("1;DAYC;1")

        Dim variation = Data.GetProductUnitPriceVariationType(Login, Shift, transaction, line)
        ' A discount of 20 on a type whose maximum is 100 acts as a percentage: the child pass's
        ' 34.93 × 0.80 = 27.944, which comes out as 27.94.
        Assert.True(Data.SetProductUnitPriceVariation(Login, Shift, transaction, line, Attribute(variation.Id, 20D)).Value)

        Assert.Equal(NumericAttributeTypeEnum.Discount, variation.NumericType)
        Assert.Equal(100D, variation.MaxValue)
        Assert.Equal(27.94D, line.UnitPrice)
    End Sub

    <Fact>
    Public Sub ACancellationKeepsTheCashDeskAndNumberOfTheTicketItCancels()
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAY;1")
        ' The type is set to Cancel before the line is added.
        line.Type = ProductOperationTypeEnum.Cancel
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)

        ' A cancelled line asks for the cash desk and the number of the cancelled ticket, in this
        ' order, and the cash desk defaults to 1;CD1.
        Dim types = Data.GetProductOperationTypeAttributeTypes(Login, Shift, transaction, line)
        Assert.Equal({"CancellationCashDesk", "CancellationId"}, types.Select(Function(t) t.Id))
        Assert.Equal("1;CD1", DirectCast(types(0).DefaultValue, ListItemView).Id)
        Assert.True(Data.AddProductOperationTypeAttribute(Login, Shift, transaction, line, Attribute("CancellationCashDesk", types(0).DefaultValue)).Value)
        Assert.True(Data.AddProductOperationTypeAttribute(Login, Shift, transaction, line, Attribute("CancellationId", 4711)).Value)

        Dim operation As New GSale.GSOperation
        ' The stored sale operation is read from the GSale layer by the line id as a Double, so
        ' CDbl needs the id to be numeric text.
        Assert.True(New GSale.GSLGlobal().GSL.FindSOperation(CDbl(line.Id), operation))
        ' The ticket number is stored as given, and the cash desk is stored by its code CD1,
        ' without the 1; prefix of its id.
        Assert.Equal(4711, operation.NumControlTicket)
        Assert.Equal("CD1", operation.CashDeskCode.Value)
        ' The amount to pay is read back from the stored transaction instead of being taken from
        ' the line.
        Pay(transaction, Transactions.GetTransaction(Login, transaction.Id).Amount)
    End Sub

    <Fact>
    Public Sub TheEndCustomerChosenForAChildPassIsWrittenOnItsLine()
        Dim transaction = NewTransaction()
        Dim line = NewLine("1;DAYC;1")

        ' A child pass line has exactly one sale attribute, the end customer, which is offered
        ' through an object pad.
        Dim type = Assert.Single(Data.GetSaleAttributeTypes(Login, Shift, transaction, {line}))
        ' The customer is set before the line is added, and the add then writes it on the line.
        Dim chosen = Data.SetSaleAttribute(Login, Shift, transaction, {line}, Attribute(type.Id, New ListItemView("1;C100", "Lea Berg")))
        Assert.True(chosen.Value, type.Id & " " & chosen.Message)
        ' The Finally clears the attribute with a Nothing value even if the add fails, so the
        ' chosen customer does not remain set afterwards.
        Try
            Dim v = Transactions.AddProductOperation(Login, Shift, transaction, line)
            Assert.True(v.Value, v.Message)
        Finally
            Data.ResetSaleAttribute(Login, Shift, transaction, {line}, Attribute(type.Id, Nothing))
        End Try

        ' The added line carries the customer id 1;C100.
        Assert.Equal("1;C100", Assert.Single(Transactions.GetProductOperations(Login, Shift, transaction)).B2CCustomerId)
        Assert.IsType(Of ObjectPadAttributeTypeView)(type)
        Pay(transaction, line.Amount)
    End Sub

    <Fact>
    Public Sub ACardPaymentKeepsItsReceiptNumber()
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, "1;DAY;1")
        ' Pay returns the card payment operation, and the payment attribute calls below work on
        ' it.
        Dim card = Pay(transaction, line.Amount)
        Dim additional = PaymentAdditionalDataServiceManager.MyInstance

        Dim type = Assert.Single(additional.GetPaymentAttributeTypes(Login, Shift, transaction, card))
        ' Two digits are refused as too short; 004711 passes and keeps its leading zeros because
        ' it is text.
        Assert.Equal("The value is too short.", additional.ValidatePaymentAttribute(Login, Shift, transaction, card, Attribute(type.Id, "12")).Message)
        Assert.True(additional.ValidatePaymentAttribute(Login, Shift, transaction, card, Attribute(type.Id, "004711")).Value)
        Assert.True(additional.AddPaymentAttribute(Login, Shift, transaction, card, Attribute(type.Id, "004711")).Value)

        ' The receipt reads back under the type 1;RECEIPT.
        Assert.Equal({"1;RECEIPT=004711"}, Values(additional.GetPaymentAttributes(Login, Shift, transaction, card)))
        Assert.True(additional.RemovePaymentAttribute(Login, Shift, transaction, card, Attribute(type.Id, "004711")).Value)
        ' The check counts only entries with a non-empty value, so an entry left without a value
        ' after removal also passes.
        Assert.Empty(additional.GetPaymentAttributes(Login, Shift, transaction, card).Where(Function(a) a.Value IsNot Nothing AndAlso CStr(a.Value) <> ""))
        Assert.Equal("Card receipt", additional.GetPaymentAttributeType(Login, type.Id).StringRepresentation)
    End Sub

End Class
