Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Cards and tickets: a card is read from the reader (the id held to it) or typed, its
''' applications and permissions come from the access-control stand-in, which holds the example's
''' card 1-04A1B2C3 and what the tests sell.
''' </summary>
Public Class CardTests

    ''' <summary>
    ''' xUnit builds a new instance of the test class for every test, so CashDesk.Start() runs again
    ''' before each test method.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Every card call in these tests goes through this shared manager instance. Helpers and tests
    ''' pass the same Login and Shift to it, and pass Nothing for transaction and line unless a sale
    ''' context matters.
    ''' </summary>
    Private ReadOnly Property Cards As DataCarrierServiceManager = DataCarrierServiceManager.MyInstance

    ''' <summary>
    ''' Reads the card held to the reader on the desk's reading medium.
    ''' </summary>
    Private Function Read(ByVal id As String) As ReadDataCarrierExView
        ' The id must be set on the reader before ReadDataCarrier runs, because the read picks up
        ' whatever id the reader presents. Any id can be set: typed barcodes such as "9001" and
        ' unknown ones such as "777" go the same way.
        GDriverFactory.GReaderFactory.Reader.PresentedId = id
        Dim medium = Cards.GetReadingMedia(Login, Shift, Nothing, Nothing)
        Dim line As New ProductOperationView With {.ValidityStartDate = Date.Today}
        ' The first entry of the medium's list is declared as the chosen reading medium. The line
        ' with today's validity start is only context for the read. On an unknown id the result
        ' has Successful False, so callers that take .DataCarrier directly rely on the id being
        ' known.
        Return Cards.ReadDataCarrier(Login, Shift, Nothing, line, New AttributeView(medium.Id, "", medium.Id, medium.List(0), AttributeViewSource.DeclarationValue))
    End Function

    Private Function Application(ByVal card As DataCarrierView, ByVal id As String) As DataCarrierApplicationView
        ' Single throws if the card lists no application with this id or more than one, which
        ' turns a missing application into a test failure.
        Return Cards.GetApplications(Login, Shift, Nothing, Nothing, card).Single(Function(a) a.Id = id)
    End Function

    ''' <summary>
    ''' The card's first access-control permission, read again.
    ''' </summary>
    Private Function Permission(ByVal card As DataCarrierView) As DataCarrierPermissionView
        ' Index 0 throws if the permission list is empty, and so does a Nothing result, which
        ' GetPermissions returns for a recycled card. Each call asks the manager again, so the
        ' view returned reflects the card as last passed in.
        Return Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, Application(card, "AccessControl"))(0)
    End Function

    Private Function Actions(ByVal card As DataCarrierView) As String()
        ' Resolves the application and the first permission again, then keeps only the action ids.
        ' Tests compare these ordered arrays to see which actions a permission state offers.
        Return Cards.GetPermissionActions(Login, Shift, Nothing, Nothing, card, Application(card, "AccessControl"), Permission(card)).Select(Function(a) a.Id).ToArray()
    End Function

    ''' <summary>
    ''' A day pass sold and paid in a transaction of its own, then issued on a new key card: the
    ''' encoder hands the permission to the access control and the sale notes the card and the
    ''' permission id. Returns the card's id.
    ''' </summary>
    Private Function SellOnNewCard(Optional ByVal productId As String = "1;DAY;1") As String
        ' The sale runs in a transaction of its own, so closing it at the end does not disturb the
        ' transaction a calling test may build.
        Dim transaction = NewTransaction()
        Dim line = Sell(transaction, productId)
        Dim additional = ProductAdditionalDataServiceManager.MyInstance
        Dim media = additional.GetProductMedia(Login, Shift, transaction, line)
        ' The product's default medium is declared as the medium for the line. Issuing later
        ' writes onto that medium.
        Assert.True(additional.SetProductMedium(Login, Shift, transaction, line, New AttributeView(media.Id, media.Id, media.Id, media.DefaultValue, AttributeViewSource.DeclarationValue)).Value)
        ' The line is paid for its full amount before issuing starts, and the transaction is
        ' closed only after issuing.
        Pay(transaction, line.Amount)
        Dim issuing = IssuingServiceManager.MyInstance
        Dim view = issuing.StartTicketsIssuing(Login, Shift, transaction, line)
        ' Issuing advances through UpdateIssuing, so the view is polled at most 20 times and the
        ' loop stops as soon as its status is Issued.
        For attempt = 1 To 20
            issuing.UpdateIssuing(Login, Shift, transaction, view)
            If view.Status = IssuingStatusEnum.Issued Then Exit For
        Next
        ' If issuing has not finished after 20 updates, the test fails here instead of reading a
        ' card id that was never written.
        Assert.Equal(IssuingStatusEnum.Issued, view.Status)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
        ' The encoder wrote the key card's id on the sold line (more-info CTNUM).
        Dim sold As New GSale.GSOperation
        ' The sold operation is found again by the line's id. FindSOperation fills the passed
        ' object and returns whether it found one.
        Assert.True(New GSale.GSLGlobal().GSL.FindSOperation(line.Id, sold))
        Dim card As GSale.GSSaleMoreInfo = Nothing
        ' The card id is the more-info entry with key CTNUM and index 1 on that operation. Its
        ' Info value is what this helper returns.
        Assert.True(sold.FindSSaleMoreInfo(New GBasic.GBString("CTNUM"), New GBasic.GBInteger(1), card))
        Return card.Info.Value
    End Function

    <Fact>
    Public Sub ACardSoldInThisRunIsReadWithItsPermission()
        Dim id = SellOnNewCard()
        ' A freshly issued card id validates at once. The reading media list holds exactly one
        ' entry, the same Key card medium that Read picks.
        Assert.True(Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, id).Value)
        Assert.Equal("Key card", Cards.GetReadingMedia(Login, Shift, Nothing, Nothing).List.Single().StringRepresentation)

        Dim card = Read(id).DataCarrier

        Assert.Equal(id, card.Id)
        ' The privilege-card service (82) reads the card too but lists no application of its own.
        Assert.Equal({"AccessControl", "B2CCustomersAndLoyalty"}, Cards.GetApplications(Login, Shift, Nothing, Nothing, card).Select(Function(a) a.Id))
        Assert.Equal("Access control", Application(card, "AccessControl").StringRepresentation)
        ' Assert.Single both checks that the new card carries exactly one access-control
        ' permission and returns it for the label check.
        Assert.Equal("Day pass adult", Assert.Single(Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, Application(card, "AccessControl"))).StringRepresentation)
        ' A permission sold in this run still offers Cancellation, which later tests use.
        Assert.Contains("Cancellation", Actions(card))
    End Sub

    <Fact>
    Public Sub ACardTypedByItsBarcodeIsTranslatedToItsId()
        ' The typed barcode with a space inside and the one without both lead to the example
        ' card's id.
        Assert.Equal("1-04A1B2C3", Cards.TranslateDataCarrierId(Login, Shift, Nothing, Nothing, "90 01"))
        Assert.True(Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, "9001").Value)

        Dim card = Read("9001").DataCarrier

        Assert.Equal("1-04A1B2C3", card.Id)
        Assert.Equal("Day pass adult", Permission(card).StringRepresentation)
    End Sub

    <Fact>
    Public Sub AnUnknownCardIsNotRead()
        ' For an unknown id, validation returns a message rather than throwing, and translation
        ' returns a text instead of an id.
        Assert.Equal("The data carrier number is not valid.", Cards.ValidateDataCarrierId(Login, Shift, Nothing, Nothing, "777").Message)
        Assert.Equal("Unknown data carrier", Cards.TranslateDataCarrierId(Login, Shift, Nothing, Nothing, "777"))

        Dim read = Me.Read("777")

        ' Reading an unknown id does not throw. The failure comes back in Successful and
        ' ErrorMessage, with the typed id inside the message.
        Assert.False(read.Successful)
        Assert.Equal("Unknown barcode 777", read.ErrorMessage)
    End Sub

    <Fact>
    Public Sub TheCardAndPermissionReportsShowFeaturesSalesAndRides()
        Dim card = Read(SellOnNewCard()).DataCarrier
        Dim reports = Cards.GetDataCarrierReports(Login, Shift, Nothing, Nothing, card)
        ' Report order matters below: index 0 is Features and index 1 is Sales history.
        Assert.Equal({"Features", "Sales history", "Use history"}, reports.Select(Function(r) r.StringRepresentation))

        Dim features = Cards.GetDataCarrierReportDocument(Login, Shift, Nothing, Nothing, card, reports(0)).Render()
        Dim sales = Cards.GetDataCarrierReportDocument(Login, Shift, Nothing, Nothing, card, reports(1)).Render()

        ' The expected validity start uses today's date in the current culture's short date
        ' pattern, so the rendered report must format dates the same way.
        Assert.Contains("Permission=Day pass adult | ValidityStartDate=" & Date.Today.ToString("d"), features)
        Assert.Contains("Table SaleOperation (1 rows)", sales)
        Assert.Contains("ProductLabel=Day pass adult", sales)
        ' The permission's sales history finds the sale by the permission id (UPID) that issuing noted.
        Dim application = Me.Application(card, "AccessControl")
        ' Index 1 of the permission reports is its sales history. It finds exactly the one sale
        ' made above.
        Dim permissionSales = Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, Me.Permission(card))(1)
        Assert.Contains("Table SaleOperation (1 rows)", Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, Me.Permission(card), permissionSales).Render())

        ' The example card is read afresh and its own permission taken, so these reports concern
        ' its data and not the card sold above.
        card = Read("1-04A1B2C3").DataCarrier
        Dim permission = Me.Permission(card)
        reports = Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, permission)
        Dim permissionFeatures = Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, permission, reports(0)).Render()
        ' Last() is the ride history. For the example card it holds two rides.
        Dim rides = Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, permission, reports.Last()).Render()

        Assert.Contains("PermissionNumberValue: 5001", permissionFeatures)
        Assert.Contains("PriceValue: 49.90 EUR", permissionFeatures)
        Assert.Contains("Table HistoryReport (2 rows)", rides)
        Assert.Contains("Location=Summit chair | Date=2026-12-01 11:40:00", rides)
    End Sub

    ''' <summary>
    ''' The attributes a host sends back: every attribute type with its default value.
    ''' </summary>
    Private Shared Function Defaults(ByVal types As AttributeTypeView()) As AttributeView()
        ' Types map one to one, in the same order, into attributes that carry each type's default
        ' value. The display text is the type's own label.
        Return types.Select(Function(t) New AttributeView(t.Id, t.StringRepresentation, t.Id, t.DefaultValue, AttributeViewSource.DeclarationValue)).ToArray()
    End Function

    <Fact>
    Public Sub APermissionIsBlockedUnblockedAndItsRidesShownOnTheWeb()
        Dim card = Read(SellOnNewCard()).DataCarrier
        Dim application = Me.Application(card, "AccessControl")
        ' Single both checks that Blocking is offered exactly once on a fresh permission and picks
        ' it.
        Dim blocking = Cards.GetPermissionActions(Login, Shift, Nothing, Nothing, card, application, Permission(card)).Single(Function(a) a.Id = "Blocking")
        Dim types = Cards.GetPermissionActionAttributeTypes(Login, Shift, Nothing, Nothing, card, application, Permission(card), blocking)
        ' Blocking asks for a start date, an end date and a message, in this order. Defaults sends
        ' each one with its default.
        Assert.Equal({"BlockingStartDate", "BlockingEndDate", "BlockingMessage"}, types.Select(Function(t) t.Id))
        Assert.True(Cards.ValidatePermissionAction(Login, Shift, Nothing, Nothing, card, application, Permission(card), blocking).Value)

        Assert.Equal("Blocked.", Cards.PerformPermissionAction(Login, Shift, Nothing, Nothing, card, application, Permission(card), blocking, Defaults(types)).Message)

        ' The card is read again after each action, because only a new read shows the changed
        ' permission state. Once blocked, Blocking gives way to Unblocking and Reloading is no
        ' longer offered.
        card = Read(card.Id).DataCarrier
        Assert.Equal({"WebRideHistory", "Unblocking", "Cancellation", "Refund"}, Actions(card))
        Dim features = Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, Permission(card))(0)
        Assert.Contains("BlockedValue: Blocked", Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, Permission(card), features).Render())
        Dim unblocking = Cards.GetPermissionActions(Login, Shift, Nothing, Nothing, card, application, Permission(card)).Single(Function(a) a.Id = "Unblocking")
        ' Unblocking takes no attributes, so Nothing is passed. Afterwards Blocking and Reloading
        ' are offered again.
        Assert.Equal("Unblocked.", Cards.PerformPermissionAction(Login, Shift, Nothing, Nothing, card, application, Permission(card), unblocking, Nothing).Message)
        card = Read(card.Id).DataCarrier
        Assert.Equal({"WebRideHistory", "Blocking", "Cancellation", "Reloading", "Refund"}, Actions(card))

        card = Read("1-04A1B2C3").DataCarrier
        ' On the example card the first permission action is the web ride history.
        Dim history = Cards.GetPermissionActions(Login, Shift, Nothing, Nothing, card, application, Permission(card))(0)
        Cards.PerformPermissionAction(Login, Shift, Nothing, Nothing, card, application, Permission(card), history, Nothing)
        ' Performing the web ride history writes the ride-history address, with the card id and
        ' permission 17 in its query, as the last line of the Browser device.
        Assert.Contains(" http://rides.valley.example/RideHistory?DataCarrier=1-04A1B2C3&Permission=17&", DeviceLines("Browser").Last())
    End Sub

    <Fact>
    Public Sub ABlockedCardOffersOnlyItsUnblocking()
        Dim card = Read(SellOnNewCard()).DataCarrier
        Dim application = Me.Application(card, "AccessControl")
        ' Application-level actions come in a fixed order, so index 1 is Blocking and index 2 is
        ' Unblocking.
        Dim actions = Cards.GetApplicationActions(Login, Shift, Nothing, Nothing, card, application)
        Assert.Equal({"WebRideHistory", "Blocking", "Unblocking"}, actions.Select(Function(a) a.Id))
        Assert.True(Cards.ValidateApplicationAction(Login, Shift, Nothing, Nothing, card, application, actions(1)).Value)
        Dim types = Cards.GetApplicationActionAttributeTypes(Login, Shift, Nothing, Nothing, card, application, actions(1))

        Assert.Equal("Blocked.", Cards.PerformApplicationAction(Login, Shift, Nothing, Nothing, card, application, actions(1), Defaults(types)).Message)

        ' After blocking, the card offers only the ride history and its unblocking at application
        ' level.
        Assert.Equal({"WebRideHistory", "Unblocking"}, Cards.GetApplicationActions(Login, Shift, Nothing, Nothing, Read(card.Id).DataCarrier, application).Select(Function(a) a.Id))
        ' The Unblocking action and the card view from before blocking are reused, and the action
        ' still succeeds.
        Assert.Equal("Unblocked.", Cards.PerformApplicationAction(Login, Shift, Nothing, Nothing, card, application, actions(2), Nothing).Message)
        Assert.Contains("Blocking", Cards.GetApplicationActions(Login, Shift, Nothing, Nothing, Read(card.Id).DataCarrier, application).Select(Function(a) a.Id))
    End Sub

    <Fact>
    Public Sub RecyclingNeedsTheRightAndErasesACardOrAnExpiredPermission()
        Dim bob = SignIn("BOB", "bob")
        ' The Recycle right depends on who is signed in: BOB lacks it and the default login has
        ' it.
        Assert.False(Cards.GetDataCarrierRight(bob, Shift, Nothing, DataCarrierFunctionEnum.Recycle).Value)
        Assert.True(Cards.GetDataCarrierRight(Login, Shift, Nothing, DataCarrierFunctionEnum.Recycle).Value)
        ' This card holds an expired permission next to a 6-day pass. Recycling the first
        ' permission removes it, which leaves the 6-day pass as the only one.
        Dim card = Read("1-0E1F2A3B").DataCarrier
        Dim application = Me.Application(card, "AccessControl")
        Dim recycling = Cards.GetPermissionActions(Login, Shift, Nothing, Nothing, card, application, Permission(card)).Single(Function(a) a.Id = "Recycling")
        Dim types = Cards.GetPermissionActionAttributeTypes(Login, Shift, Nothing, Nothing, card, application, Permission(card), recycling)

        Assert.StartsWith("Recycled permissions: 1.", Cards.PerformPermissionAction(Login, Shift, Nothing, Nothing, card, application, Permission(card), recycling, Defaults(types)).Message)

        Assert.Equal("6-day pass adult", Assert.Single(Cards.GetPermissions(Login, Shift, Nothing, Nothing, Read(card.Id).DataCarrier, application)).StringRepresentation)

        card = Read(SellOnNewCard()).DataCarrier
        ' Without the Recycle right the card offers no card-level actions at all. With it,
        ' recycling is the single action.
        Assert.Empty(Cards.GetDataCarrierActions(bob, Shift, Nothing, Nothing, card))
        recycling = Assert.Single(Cards.GetDataCarrierActions(Login, Shift, Nothing, Nothing, card))
        Assert.True(Cards.ValidateDataCarrierAction(Login, Shift, Nothing, Nothing, card, recycling).Value)
        ' The one attribute type of card recycling is a list of media with a single entry, and
        ' that entry is sent as the chosen medium.
        Dim media = DirectCast(Cards.GetDataCarrierActionAttributeTypes(Login, Shift, Nothing, Nothing, card, recycling).Single(), ListAttributeTypeView)
        Dim medium As New AttributeView(media.Id, "", media.Id, media.List.Single(), AttributeViewSource.DeclarationValue)

        ' The message counts the recycled cards and asks for the card to be read again on the
        ' chosen medium.
        Assert.Equal("Recycled cards: 1." & vbCrLf & vbCrLf & "Read the card again on Key card.", Cards.PerformDataCarrierAction(Login, Shift, Nothing, Nothing, card, recycling, {medium}).Message)

        ' A recycled card yields Nothing for its permissions rather than an empty list.
        Assert.Null(Cards.GetPermissions(Login, Shift, Nothing, Nothing, Read(card.Id).DataCarrier, application))
    End Sub

    <Fact>
    Public Sub BulkRecyclingRecyclesTheCardsInTheEncodersFeeder()
        Dim media = Cards.GetRecyclingMedia(Login, Shift, Nothing, Nothing)
        Dim medium As New AttributeView(media.Id, "", media.Id, media.List(0), AttributeViewSource.DeclarationValue)

        ' The first bulk run recycles the three cards in the feeder. The second run in the same
        ' test finds none left and reports 0.
        Assert.Equal("Recycled cards: 3.", Cards.RecycleDataCarriers(Login, Shift, Nothing, Nothing, medium).Message)
        Assert.Equal("Recycled cards: 0.", Cards.RecycleDataCarriers(Login, Shift, Nothing, Nothing, medium).Message)
    End Sub

    <Fact>
    Public Sub CancellingAPermissionYieldsTheCancellationLinesTheHostAdds()
        Dim card = Read(SellOnNewCard()).DataCarrier
        Dim transaction = NewTransaction()
        Dim line As New ProductOperationView With {.ValidityStartDate = Date.Today}
        Dim application = Me.Application(card, "AccessControl")
        ' Unlike the earlier tests, this one passes the transaction and a line, since cancellation
        ' builds product lines for that transaction.
        Dim cancellation = Cards.GetPermissionActions(Login, Shift, transaction, line, card, application, Permission(card)).Single(Function(a) a.Id = "Cancellation")
        Assert.True(Cards.ValidatePermissionAction(Login, Shift, transaction, line, card, application, Permission(card), cancellation).Value)
        Dim types = Cards.GetPermissionActionAttributeTypes(Login, Shift, transaction, line, card, application, Permission(card), cancellation)
        ' The order of these attribute types matters below: index 0 is CancellationPrice and index
        ' 3 is PriceCategory.
        Assert.Equal({"CancellationPrice", "ValidityEndDate", "ValidityStartDate", "PriceCategory", "B2BCustomer", "B2CCustomer"}, types.Select(Function(t) t.Id))
        Assert.Equal(49.9D, types(0).DefaultValue)
        Dim priceCategory As New AttributeView("PriceCategory", "", "PriceCategory", types(3).DefaultValue, AttributeViewSource.DeclarationValue)
        ' Setting the price category returns the single attribute type it affects, the
        ' cancellation price. It keeps its default of 49.9.
        Assert.Equal(49.9D, Assert.Single(Cards.SetPermissionActionAttribute(Login, Shift, transaction, line, card, application, Permission(card), cancellation, priceCategory)).DefaultValue)

        ' Cancelling one permission yields exactly one product operation, built from the
        ' attributes' defaults.
        Dim cancelled = Assert.Single(Cards.GetProductOperationsFromPermissionAction(Login, Shift, transaction, line, card, application, Permission(card), cancellation, Defaults(types)))

        Assert.Equal(ProductOperationTypeEnum.Cancellation, cancelled.Type)
        ' The cancellation line refers to the product, the price category and the card of the
        ' original sale.
        Assert.Equal({"1;DAY;1", "1;PUBLIC", card.Id}, {cancelled.ProductId, cancelled.PriceCategoryId, cancelled.DataCarrierId})
        ' The returned operation gets a fresh Guid as its id before it is validated and added.
        cancelled.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.ValidateProductOperation(Login, Shift, transaction, cancelled).Value)
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, cancelled).Value)
        ' With only the cancellation line in it, the transaction's total is the negative sale
        ' price, -49.9.
        Assert.Equal(-49.9D, Transactions.GetTransaction(Login, transaction.Id).Amount)
        ' A cancellation line has nothing to issue, so StartTicketsIssuing returns Nothing.
        Assert.Null(IssuingServiceManager.MyInstance.StartTicketsIssuing(Login, Shift, transaction, cancelled))
        Dim actions = Me.Actions(Read(card.Id).DataCarrier)
        ' After cancellation, Cancellation is no longer offered and Recycling is.
        Assert.DoesNotContain("Cancellation", actions)
        Assert.Contains("Recycling", actions)
        ' Paying -49.9 settles the transaction's negative total.
        Pay(transaction, -49.9D)
    End Sub

    <Fact>
    Public Sub RefundReloadAndPayLaterYieldTheirProductLines()
        Dim transaction = NewTransaction()
        Dim line As New ProductOperationView With {.ValidityStartDate = Date.Today}
        Dim lines As New Dictionary(Of String, ProductOperationView)
        For Each id In {"1-0C0FFEE3", "1-0C0FFEE4"}
            Dim card = Read(id).DataCarrier
            Dim application = Me.Application(card, "AccessControl")
            ' Only the Refund, Reloading and Paylater actions each card offers are kept. Their
            ' results are stored under keys of the form "card id" plus a space plus "action id".
            For Each action In Cards.GetPermissionActions(Login, Shift, transaction, line, card, application, Permission(card)).Where(Function(a) {"Refund", "Reloading", "Paylater"}.Contains(a.Id))
                Assert.True(Cards.ValidatePermissionAction(Login, Shift, transaction, line, card, application, Permission(card), action).Value)
                Dim types = Cards.GetPermissionActionAttributeTypes(Login, Shift, transaction, line, card, application, Permission(card), action)
                ' Single fails if an action yields anything other than exactly one product line.
                lines(id & " " & action.Id) = Cards.GetProductOperationsFromPermissionAction(Login, Shift, transaction, line, card, application, Permission(card), action, Defaults(types)).Single()
            Next
        Next

        Dim refund = lines("1-0C0FFEE3 Refund")
        Assert.Equal({"RefundByCard", "1;DAY;1"}, {refund.SourceId, refund.ProductId})
        ' The refund's amount is four times the day price taken negative: -4 × 49.9 = -199.6.
        Assert.Equal(-4 * 49.9D, refund.Amount)
        Dim reload = lines("1-0C0FFEE3 Reloading")
        ' Reloading yields a different product from the one on the card, at 94.8.
        Assert.Equal({"ReloadingByCard", "1;DAY;2"}, {reload.SourceId, reload.ProductId})
        Assert.Equal(94.8D, reload.Amount)
        Dim payLater = lines("1-0C0FFEE4 Paylater")
        Assert.Equal({"PaylaterByCard", "1;DAY;1"}, {payLater.SourceId, payLater.ProductId})
        Assert.Equal(49.9D, payLater.Amount)
        ' The first card offers no Paylater action, so no line is stored under its key.
        Assert.False(lines.ContainsKey("1-0C0FFEE3 Paylater"))
        payLater.Id = Guid.NewGuid().ToString()
        ' Only the pay-later line is added to the transaction, and the 49.9 payment then settles
        ' it.
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, payLater).Value)
        Pay(transaction, 49.9D)
    End Sub

    <Fact>
    Public Sub AReloadOfAPermissionWithoutLinkedTicketsHasItsPrice()
        Dim transaction = NewTransaction()
        Dim line As New ProductOperationView With {.ValidityStartDate = Date.Today}
        Dim card = Read("1-0E1F2A3B").DataCarrier
        Dim application = Me.Application(card, "AccessControl")
        ' This card holds more than one permission, so the 6-day pass is picked by its label
        ' instead of through Permission.
        Dim sixDays = Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, application).Single(Function(p) p.StringRepresentation = "6-day pass adult")
        Dim reloading = Cards.GetPermissionActions(Login, Shift, transaction, line, card, application, sixDays).Single(Function(a) a.Id = "Reloading")
        Dim types = Cards.GetPermissionActionAttributeTypes(Login, Shift, transaction, line, card, application, sixDays, reloading)

        Dim reload = Cards.GetProductOperationsFromPermissionAction(Login, Shift, transaction, line, card, application, sixDays, reloading, Defaults(types)).Single()

        ' The reload's UnitPrice attribute defaults to the text "94.80 EUR", amount and currency
        ' together.
        Assert.Equal("94.80 EUR", types.Single(Function(t) t.Id = "UnitPrice").DefaultValue)
        reload.Id = Guid.NewGuid().ToString()
        ' The reload line, with a fresh id, validates in the transaction.
        Assert.True(Transactions.ValidateProductOperation(Login, Shift, transaction, reload).Value)
    End Sub

    ''' <summary>
    ''' The configurator's preferences, as the host's configurator plug-in gives them.
    ''' </summary>
    Private Class Preferences
        Inherits Skidata.ConfiguratorServices.PreferenceService

        ''' <summary>
        ''' The override returns this property whatever the login, so a test sets fields on it
        ''' before registering the service.
        ''' </summary>
        Public Property Preference As New Skidata.ConfiguratorServices.PreferenceView

        Public Overrides Function GetCurrentPreference(ByVal login As Skidata.Services.LoginView) As Skidata.ConfiguratorServices.PreferenceView
            Return Preference
        End Function
    End Class

    Private Function ValidateCancellation(ByVal id As String, ByVal transaction As TransactionView) As ValidationView
        Dim card = Read(id).DataCarrier
        Dim application = Me.Application(card, "AccessControl")
        ' Cancellation is looked up and validated with the given transaction but no line. Only the
        ' transaction's state decides the result.
        Dim cancellation = Cards.GetPermissionActions(Login, Shift, transaction, Nothing, card, application, Permission(card)).Single(Function(a) a.Id = "Cancellation")
        Return Cards.ValidatePermissionAction(Login, Shift, transaction, Nothing, card, application, Permission(card), cancellation)
    End Function

    <Fact>
    Public Sub ACancellationOutOfTheSeasonOrTheCancelPeriodIsRefused()
        Dim sold = SellOnNewCard()
        Dim transaction = NewTransaction()
        ' This card's ticket starts before the season, so validation refuses it with a message.
        Assert.Equal("The ticket's validity starts before the season.", ValidateCancellation("1-0C0FFEE1", transaction).Message)
        Assert.True(ValidateCancellation(sold, transaction).Value)
        Dim configurator As New Preferences
        ' A cancellation period of one millisecond has already passed for the sale made above, so
        ' the same cancellation is now refused.
        configurator.Preference.CancellationPeriod = TimeSpan.FromMilliseconds(1)
        Skidata.ConfiguratorServices.PreferenceServiceManager.MyInstance.RegisteredServices.Add(configurator)
        Try
            Assert.Equal("This transaction can no longer be cancelled.", ValidateCancellation(sold, transaction).Message)
        Finally
            ' The service is removed in Finally even when the assertion fails. Otherwise the 1 ms
            ' period would stay registered for later tests.
            Skidata.ConfiguratorServices.PreferenceServiceManager.MyInstance.RegisteredServices.Remove(configurator)
        End Try
    End Sub

    <Fact>
    Public Sub ATicketOfAnotherB2BCustomerOrVoucherIsNotCancelled()
        Dim customers = B2BCustomerServiceManager.MyInstance
        Dim transaction = NewTransaction()
        ' The transaction's B2B customer is set before the sale, and the validation of the card's
        ' ticket compares against it.
        Assert.True(customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, customers.GetB2BCustomer(Login, "1;TOURS")).Value)
        Sell(transaction, "1;DAY;1")
        Assert.Equal("The ticket belongs to another B2B customer.", ValidateCancellation("1-0C0FFEE2", transaction).Message)
        ' Each transaction is paid in full so that it does not stay open.
        Pay(transaction, 49.9D)

        transaction = NewTransaction()
        Assert.True(customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, customers.GetB2BCustomer(Login, "1;SKISCHOOL")).Value)
        Dim additional = TransactionAdditionalDataServiceManager.MyInstance
        Dim voucher = additional.GetTransactionAttributeType(Login, "Voucher")
        ' The voucher attribute is added to the transaction with value V-200. Cancellation
        ' compares it with the ticket's voucher.
        Assert.True(additional.AddTransactionAttribute(Login, Shift, transaction, New AttributeView(voucher.Id, "", voucher.Id, "V-200", AttributeViewSource.DeclarationValue)).Value)
        Sell(transaction, "1;DAY;1")
        Assert.Equal("The voucher does not match the ticket's voucher.", ValidateCancellation("1-0C0FFEE2", transaction).Message)
        Pay(transaction, 49.9D)
    End Sub

    ''' <summary>
    ''' The host's customer plug-in (CRM), registered while a test needs it: it shows the
    ''' customers of the customer server.
    ''' </summary>
    Private Class CustomerPlugIn
        Inherits Skidata.CRMServices.CRMService

        Public Overrides Function GetFullView(ByVal login As Skidata.Services.LoginView, ByVal id As String) As BaseView
            Dim client As New GGCLient.GClient
            ' The id is split into company code and code to find the client. If the client is
            ' unknown, Nothing is returned.
            If Not New GGCLient.GGCGlobal().GGC.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(id), GBasic.GGBasic.GetCodeFromId(id), client) Then Return Nothing
            ' The display name is the surname followed by the name. The B2B id is formatted from
            ' the client's contract customer.
            Return New Skidata.CRMServices.B2CCustomerView With {.Id = id, .StringRepresentation = client.SurName.Value & " " & client.Name.Value,
                .B2BCustomerId = GBasic.GGBasic.FormatId(client.ContractCustomer_CompanyCode, client.ContractCustomer_Code)}
        End Function
    End Class

    Private Sub WithCustomerPlugIn(ByVal test As Action)
        Dim plugIn As New CustomerPlugIn
        ' The plug-in is registered only while the test runs, and the Finally block removes it
        ' even when an assertion fails.
        Skidata.CRMServices.B2CCustomerServiceManager.MyInstance.RegisteredServices.Add(plugIn)
        Try
            test()
        Finally
            Skidata.CRMServices.B2CCustomerServiceManager.MyInstance.RegisteredServices.Remove(plugIn)
        End Try
    End Sub

    <Fact>
    Public Sub AMembershipCardShowsItsCustomerAndLoyaltyContract()
        Dim card = Read("1-0C11E1A2").DataCarrier
        Dim application = Me.Application(card, "B2CCustomersAndLoyalty")
        Assert.Equal("Customers and loyalty", application.StringRepresentation)

        Dim permissions = Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, application)

        ' On this application the first permission shows the customer's name and the second shows
        ' the membership.
        Assert.Equal({"Frey", "Membership: Valley members"}, permissions.Select(Function(p) p.StringRepresentation))
        Assert.Equal({"Features", "Use history"}, Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, permissions(0)).Select(Function(r) r.StringRepresentation))
        ' The membership permission offers no actions: Nothing comes back even with a transaction.
        Assert.Null(Cards.GetPermissionActions(Login, Shift, NewTransaction(), Nothing, card, application, permissions(1)))
        Dim resetting = Cards.GetApplicationActions(Login, Shift, Nothing, Nothing, card, application).Last()
        Assert.Equal("Reset the customer", resetting.StringRepresentation)
        ' The last application action exists, but its validation refuses it with a message instead
        ' of performing it.
        Assert.Equal("Not yet implemented.", Cards.ValidateApplicationAction(Login, Shift, Nothing, Nothing, card, application, resetting).Message)
    End Sub

    <Fact>
    Public Sub TheCustomerOfACardShowsItsFeaturesAndRides()
        Dim card = Read("1-0C11E1A1").DataCarrier
        Dim application = Me.Application(card, "B2CCustomersAndLoyalty")
        Dim customer = Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, application)(0)
        Dim reports = Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, customer)

        ' Index 0 is the customer's features and index 1 the customer's rides.
        Dim features = Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, customer, reports(0)).Render()
        Dim rides = Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, customer, reports(1)).Render()

        Assert.Contains("Customer=Lena Berg | Address= | ZipCode= | Town=Valley | B2BCustomer=SKISCHOOL", features)
        Assert.Contains("Card=1-0C11E1A1 | CardType=HomeMiles", features)
        Assert.Contains("Table Rides (1 rows)", rides)
        Assert.Contains("Card=1-0C11E1A1 | Date=2026-12-02 10:05:00 | Location=Valley gondola", rides)
    End Sub

    <Fact>
    Public Sub AMilesTicketCardOffersTheMilesHistoryOfItsCustomer()
        Dim card = Read("1-0C11E1A3").DataCarrier
        Dim application = Me.Application(card, "B2CCustomersAndLoyalty")
        ' The last permission on this card is its loyalty-miles entry, which has a single report.
        Dim loyalty = Cards.GetPermissions(Login, Shift, Nothing, Nothing, card, application).Last()
        Assert.Equal("Loyalty miles: Valley miles ticket", loyalty.StringRepresentation)
        Dim reports = Cards.GetPermissionReports(Login, Shift, Nothing, Nothing, card, application, loyalty)
        Assert.Equal("Miles history", reports.Single().StringRepresentation)

        Assert.Contains("Label=Welcome miles | Quantity=400", Cards.GetPermissionReportDocument(Login, Shift, Nothing, Nothing, card, application, loyalty, reports(0)).Render())
    End Sub

    <Fact>
    Public Sub AMilesCardGoesOnTheSaleAndAnUnpaidMembershipCardAddsItsDeposit()
        Dim transaction = NewTransaction()
        Dim miles = Read("1-0C11E1A1").DataCarrier
        ' Reading a card into the transaction sets its DataCarrierId. Passing Nothing clears it
        ' again.
        Assert.True(Cards.UpdateTransactionFromDataCarrier(Login, Shift, transaction, Nothing, miles).Value)
        Assert.Equal(miles.Id, transaction.DataCarrierId)
        Assert.True(Cards.UpdateTransactionFromDataCarrier(Login, Shift, transaction, Nothing, Nothing).Value)
        Assert.Null(transaction.DataCarrierId)

        ' The membership card offers its price group GROUP only, where the deposit has its price.
        Dim membership = Read("1-0C11E1A2").DataCarrier
        Dim line = NewLine("1;DAY;1", "1;GROUP")
        line.B2CCustomerId = "1;C111"
        ' Reading the membership card into the line sets the line's DataCarrierId to the card.
        Assert.True(Cards.UpdateProductOperationFromDataCarrier(Login, Shift, transaction, line, membership).Value)

        Assert.Equal(membership.Id, line.DataCarrierId)
        ' The unpaid membership card yields exactly one extra line, the key card deposit.
        Dim deposit = Assert.Single(Cards.GetProductOperationsFromDataCarrier(Login, Shift, transaction, line, membership))
        ' The deposit takes its price category and B2C customer from the line and its card id from
        ' the membership card.
        Assert.Equal({"1;KEYCARD;1", "1;GROUP", "1;C111", membership.Id}, {deposit.ProductId, deposit.PriceCategoryId, deposit.B2CCustomerId, deposit.DataCarrierId})
        ' In the GROUP price category the deposit costs 5.
        Assert.Equal(5D, deposit.Amount)
        deposit.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.ValidateProductOperation(Login, Shift, transaction, deposit).Value)
    End Sub

    <Fact>
    Public Sub TheCardsCustomersArePreselectedOnItsLine()
        WithCustomerPlugIn(
            Sub()
                Dim transaction = NewTransaction()
                Dim line = NewLine("1;DAY;1")
                line.DataCarrierId = Read("1-0C11E1A1").DataCarrier.Id

                ' With the plug-in registered, the card on the line preselects exactly one B2C
                ' customer and, through that customer, exactly one B2B customer.
                Assert.Equal("Lena Berg", Assert.Single(B2CCustomerServiceManager.MyInstance.GetB2CCustomers(Login, Shift, transaction, line)).StringRepresentation)
                Assert.Equal("1;SKISCHOOL", Assert.Single(B2BCustomerServiceManager.MyInstance.GetB2BCustomers(Login, Shift, transaction, line)).Id)

                line.DataCarrierId = Read("1-0C11E1A2").DataCarrier.Id
                ' Only the line's card changes here. For the membership card no B2B customer is
                ' preselected.
                Assert.Empty(B2BCustomerServiceManager.MyInstance.GetB2BCustomers(Login, Shift, transaction, line))
            End Sub)
    End Sub

End Class
