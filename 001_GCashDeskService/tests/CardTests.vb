Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Cards and tickets (jobs 73-82): a card is read from the reader (the id held to it) or typed, its
''' applications and permissions come from the access-control stand-in, which holds the example's
''' card 1-04A1B2C3 and what the tests sell.
''' </summary>
Public Class CardTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Cards As DataCarrierServiceManager = DataCarrierServiceManager.MyInstance

    ''' <summary>
    ''' Reads the card held to the reader on the desk's reading medium.
    ''' </summary>
    Private Function Read(ByVal id As String, Optional ByVal user As LoginView = Nothing) As ReadDataCarrierExView
        GDriverFactory.GReaderFactory.Reader.PresentedId = id
        Dim medium = Cards.GetReadingMedia(If(user, Login), Shift, Nothing, Nothing)
        Return Cards.ReadDataCarrier(If(user, Login), Shift, Nothing, Nothing, New AttributeView(medium.Id, "", medium.Id, medium.List(0), AttributeViewSource.DeclarationValue))
    End Function

    Private Function Application(ByVal card As DataCarrierView, ByVal id As String) As DataCarrierApplicationView
        Return Cards.GetApplications(Login, Shift, Nothing, Nothing, card).Single(Function(a) a.Id = id)
    End Function

    ''' <summary>
    ''' The card's first access-control permission, read again.
    ''' </summary>
    Private Function Permission(ByVal card As DataCarrierView) As DataCarrierPermissionView
        Return Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, Application(card, "AccessControl"))(0)
    End Function

    Private Function Actions(ByVal card As DataCarrierView, Optional ByVal transaction As TransactionView = Nothing) As String()
        Return Cards.GetPermissionActions(Login, Shift, transaction, Nothing, card, Application(card, "AccessControl"), Permission(card)).Select(Function(a) a.Id).ToArray()
    End Function

    ''' <summary>
    ''' A day pass sold and paid in a transaction of its own, then encoded on a new card: what the
    ''' ticket encoder does once issuing hands it the ticket (the access control gets the permission,
    ''' the sale notes the card and the permission id). Returns the card's id.
    ''' </summary>
    Private Function SellOnNewCard(Optional ByVal productId As String = "1;DAY;1") As String
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, productId)
        Pay(transaction, line.Amount)
        Dim sold As New GSale.GSOperation
        Call New GSale.GSLGlobal().GSL.FindSOperation(line.Id, sold)
        Dim id = "1-" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
        Dim permission As New GSDControl.PermissionView(New GSDControl.DataCarrierIdView(id)) With {
            .CompanyCode = "1", .Label = sold.TicketLabel.Value, .TicketCompanyCode = "1", .TicketCode = GBasic.GGBasic.GetCodeFromId(productId).Value,
            .TicketUsage = GBasic.GGBasic.GetValidityUnitFromId(productId), .PriceGroupCompanyCode = "1", .PriceGroupCode = "PUBLIC",
            .StartValididityDate = line.ValidityStartDate, .EndValidityDate = line.ValidityEndDate, .TicketPrice = line.UnitPrice, .CashDeskCode = "CD1"}
        Assert.True(New GSDControl.GSDGlobal().GGSDC.AddPermission(permission))
        GIssuingService.MyInstance.AddSerialNumberAndUPID(permission, id, line)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
        Return id
    End Function

    <Fact>
    Public Sub ACardSoldInThisRunIsReadWithItsPermission()
        Dim id = SellOnNewCard()
        Assert.True(Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, id).Value)
        Assert.Equal("Key card", Cards.GetReadingMedia(Login, Shift, Nothing, Nothing).List.Single().StringRepresentation)

        Dim card = Read(id).DataCarrier

        Assert.Equal(id, card.Id)
        Assert.Equal({"AccessControl", "B2CCustomersAndLoyalty"}, Cards.GetApplications(Login, Shift, Nothing, Nothing, card).Select(Function(a) a.Id))
        Assert.Equal("Access control", Application(card, "AccessControl").StringRepresentation)
        Assert.Equal("Day pass adult", Assert.Single(Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, Application(card, "AccessControl"))).StringRepresentation)
        Assert.Contains("Cancellation", Actions(card))
    End Sub

    <Fact>
    Public Sub ACardTypedByItsBarcodeIsTranslatedToItsId()
        Assert.Equal("1-04A1B2C3", Cards.TranslateDataCarrierId(Login, Shift, Nothing, Nothing, "90 01"))
        Assert.True(Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, "9001").Value)

        Dim card = Read("9001").DataCarrier

        Assert.Equal("1-04A1B2C3", card.Id)
        Assert.Equal("Day pass adult", Permission(card).StringRepresentation)
    End Sub

    <Fact>
    Public Sub AnUnknownCardIsNotRead()
        Assert.Equal("The data carrier number is not valid.", Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, "777").Message)
        Assert.Equal("Unknown data carrier", Cards.TranslateDataCarrierId(Login, Shift, Nothing, Nothing, "777"))

        Dim read = Me.Read("777")

        Assert.False(read.Successful)
        Assert.Equal("Unknown barcode 777", read.ErrorMessage)
    End Sub

End Class
