Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Reading a report as the report engine stand-in renders it: the text objects ("Name: text"),
''' the parameters and the rows of each table ("  Column=value | Column=value").
''' </summary>
Public Module ReportText

    ''' <summary>
    ''' Rows finds the first line starting "Table &lt;name&gt; (" and reads the lines after it
    ''' indented by exactly two spaces; the first line with less or more indentation ends the table,
    ''' and an absent table gives an empty list.
    ''' </summary>
    Public Function Rows(ByVal text As String, ByVal table As String) As List(Of Dictionary(Of String, String))
        Dim result As New List(Of Dictionary(Of String, String))
        ' The text is split on Environment.NewLine, so a rendering with other line breaks would
        ' stay one line and yield no table.
        Dim lines = text.Split({Environment.NewLine}, StringSplitOptions.None)
        Dim start = Array.FindIndex(lines, Function(l) l.StartsWith("Table " & table & " ("))
        If start < 0 Then Return result
        For i = start + 1 To lines.Length - 1
            If Not lines(i).StartsWith("  ") OrElse lines(i).StartsWith("   ") Then Exit For
            ' Each row splits on " | " into cells and each cell at its first "=": "  Ticket=DAY1 |
            ' Amount=49.9" gives Ticket to DAY1 and Amount to 49.9; a column named twice in one
            ' row makes ToDictionary throw.
            result.Add(lines(i).Trim().Split({" | "}, StringSplitOptions.None).ToDictionary(Function(c) c.Split("="c)(0), Function(c) c.Substring(c.IndexOf("="c) + 1)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' The sum of a column over the rows whose column holds the value.
    ''' </summary>
    Public Function Total(ByVal text As String, ByVal table As String, ByVal column As String, ByVal keyColumn As String, ByVal key As String) As Decimal
        ' Only rows whose key column holds the key are summed, each value parsed with the
        ' invariant culture so "34.93" reads with a dot; no matching row gives 0, and a missing
        ' column throws.
        Return Rows(text, table).Where(Function(r) r(keyColumn) = key).Sum(Function(r) Decimal.Parse(r(column), Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' The text of a text object, or the value of a parameter ("Parameter Name").
    ''' </summary>
    Public Function Field(ByVal text As String, ByVal name As String) As String
        ' The name must start a line and be followed by ":" or " =" and an optional space; the
        ' rest of the line is taken without a trailing \r, so "CashierName: Desk supervisor
        ' (ADMIN)" gives "Desk supervisor (ADMIN)" and "Parameter PTransactionView = True" gives
        ' "True"; only the first match counts, and none gives Nothing.
        Dim match = Regex.Match(text, "^" & Regex.Escape(name) & "(:| =) ?(.*?)\r?$", RegexOptions.Multiline)
        Return If(match.Success, match.Groups(2).Value, Nothing)
    End Function

    Public Function Render(ByVal document As ReportDocument) As String
        ' A missing report document fails here as an assertion before Render is called on it.
        Assert.NotNull(document)
        Return document.Render()
    End Function

End Module

''' <summary>
''' The shift reports and the reports of one transaction, product or payment,
''' read after sales made in each test. The shift's figures add up the sales of every test
''' of the run, so each test compares the report before and after its own sale.
''' </summary>
Public Class ReportTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Reports As ReportServiceManager = ReportServiceManager.MyInstance

    ''' <summary>
    ''' A shift report as the host opens it from its menu, with the default of each input.
    ''' </summary>
    Private Function Report(ByVal id As String) As String
        ' Single throws unless the A4 menu holds exactly one report with the id.
        Dim view = Reports.GetReports(Login, Shift, ReportTypeEnum.A4Report).Single(Function(r) r.Id = id)
        Dim types = Reports.GetReportAttributeTypes(Login, Shift, view)
        ' Each input is sent with its declared default; a report without attribute types gets
        ' Nothing as inputs.
        Dim inputs = If(types Is Nothing, Nothing, types.Select(Function(t) New AttributeView(t.Id, "", t.Id, t.DefaultValue, AttributeViewSource.DeclarationValue)).ToArray())
        Return Render(Reports.GetReportDocument(Login, Shift, view, inputs, Nothing))
    End Function

    ''' <summary>
    ''' An adult and a child pass, the adult one cancelled, paid 20.00 by card and 14.93 in cash.
    ''' </summary>
    Private Function SaleWithCancellation() As TransactionView
        ' The adult pass at 49.90 and the child at 34.93 are sold and the adult one cancelled; the
        ' 34.93 left is paid 20.00 with Pay's default type, which the reports show as CARD, and
        ' 14.93 in cash.
        Dim transaction = NewTransaction()
        Dim adult = Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAYC;1")
        Transactions.CancelProductOperation(Login, Shift, transaction, adult, ProductCancellationModeEnum.Financial)
        Pay(transaction, 20D)
        Pay(transaction, 14.93D, "1;CASH>1;EUR")
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
        Return transaction
    End Function

    <Fact>
    Public Sub TheMenuOffersEachReportForWhichTheCashierHasTheRight()
        ' The admin's A4 menu holds twelve reports, ANNA's A3 menu only the shift report, and
        ' BOB's A4 menu none.
        Dim all = Reports.GetReports(Login, Shift, ReportTypeEnum.A4Report)
        Dim anna = Reports.GetReports(SignIn("ANNA", "anna"), Shift, ReportTypeEnum.A3Report)

        Assert.Equal({"Shift", "Sales", "B2B customer sales", "Payments", "Payments on credit", "Cancellations", "Free products", "Free products (detailed)", "Log file", "Defects", "Recycled data carriers", "Attribute report"},
                     all.Select(Function(r) r.StringRepresentation))
        Assert.Equal("Shift", Assert.Single(anna).StringRepresentation)
        Assert.Empty(Reports.GetReports(SignIn("BOB", "bob"), Shift, ReportTypeEnum.A4Report))
    End Sub

    <Fact>
    Public Sub TheShiftReportTotalsThePaymentsByTypeAndCountsTheCancellations()
        ' The shift report adds up every sale of the run, so only the difference before and after
        ' this sale is compared.
        Dim before = Report("DummyShiftId")
        SaleWithCancellation()
        Dim after = Report("DummyShiftId")

        Assert.Equal(20D, Total(after, "ShiftReport", "Amount", "PaymentTypeCode", "CARD") - Total(before, "ShiftReport", "Amount", "PaymentTypeCode", "CARD"))
        Assert.Equal(14.93D, Total(after, "ShiftReport", "Amount", "PaymentTypeCode", "CASH") - Total(before, "ShiftReport", "Amount", "PaymentTypeCode", "CASH"))
        Assert.Equal(1, CInt(Field(after, "TransactionsValue")) - CInt(Field(before, "TransactionsValue")))
        ' The cancelled tickets are read from the first word of their field.
        Dim cancelled = Function(text As String) CInt(Field(text, "CancelledTicketsValue").Split(" "c)(0))
        Assert.Equal(1, cancelled(after) - cancelled(before))
        Assert.Equal("Shift report", Field(after, "== ShiftReport"))
    End Sub

    <Fact>
    Public Sub TheSalesReportTotalsEachProductNetOfItsCancellations()
        Dim before = Report("DummySalesId")
        SaleWithCancellation()
        Dim after = Report("DummySalesId")

        ' The child pass adds 34.93 and 1 to DAYC1, while the adult pass, sold and cancelled,
        ' leaves the amount of DAY1 unchanged.
        Assert.Equal(34.93D, Total(after, "SalesReport", "Amount", "Ticket", "DAYC1") - Total(before, "SalesReport", "Amount", "Ticket", "DAYC1"))
        Assert.Equal(1D, Total(after, "SalesReport", "Quantity", "Ticket", "DAYC1") - Total(before, "SalesReport", "Quantity", "Ticket", "DAYC1"))
        Assert.Equal(0D, Total(after, "SalesReport", "Amount", "Ticket", "DAY1") - Total(before, "SalesReport", "Amount", "Ticket", "DAY1"))
    End Sub

    <Fact>
    Public Sub ThePaymentsReportListsEachPayment()
        ' Each call renders the report anew; entries of the earlier rendering are removed one at a
        ' time, so a payment listed twice after and once before still leaves one entry.
        Dim payments = Function() Rows(Report("DummyPaymentsId"), "PaymentsReport").Select(Function(r) r("PaymentTypeCode") & " " & r("Amount")).ToList()
        Dim before = payments()
        SaleWithCancellation()
        Dim added = payments()
        For Each payment In before
            added.Remove(payment)
        Next

        ' The report writes amounts without trailing zeros, as in "CARD 20".
        Assert.Equal({"CARD 20", "CASH 14.93"}, added.OrderBy(Function(p) p))
    End Sub

    ''' <summary>
    ''' The cancelled lines come from the journal through OLE DB, which Mono lacks: the report
    ''' keeps its cash desks and price categories and loses its SOperation rows.
    ''' </summary>
    <Fact>
    Public Sub TheCancellationsReportComesWithItsCashDeskAndPriceCategories()
        SaleWithCancellation()
        Dim text = Report("DummyCancellationsId")

        Assert.Equal({"Valley station desk 1", "Valley head office"}, Rows(text, "CashDesk").Select(Function(r) r("Label")))
        Assert.Equal({"Public", "Groups", "Miles"}, Rows(text, "PriceCategory").Select(Function(r) r("Label")))
        Assert.Empty(Rows(text, "SOperation"))
    End Sub

    <Fact>
    Public Sub TheFreeProductsReportsCountTheProductsSoldAtNoPrice()
        ' The free DAYC1 passes are counted before the sale to compare the count after it.
        Dim before = Total(Report("DummyFreeProductsId"), "AdditionalAttributeFree", "InfoQte", "Ticket", "DAYC1")
        Dim transaction = NewTransaction()
        Dim free = NewLine("1;DAYC;1")
        Dim manualPrice As New AttributeView("ManualPrice", "", "ManualPrice", 0D, AttributeViewSource.DeclarationValue)
        ' A manual price of 0 is set on the child line and its amount cleared before it is added,
        ' so it is sold at no price; a priced adult pass is then sold and paid at its own amount.
        Assert.True(ProductAdditionalDataServiceManager.MyInstance.SetProductUnitPriceVariation(Login, Shift, transaction, free, manualPrice).Value)
        free.Amount = 0D
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, free).Value)
        Pay(transaction, Sell(transaction, "1;DAY;1").Amount)

        Assert.Equal(before + 1, Total(Report("DummyFreeProductsId"), "AdditionalAttributeFree", "InfoQte", "Ticket", "DAYC1"))
        ' The detailed report's last row is taken to be this sale's free line.
        Dim detailed = Rows(Report("DummyFreeProductsDetailedId"), "AdditionalAttributeFree").Last()
        Assert.Equal({"DAYC1", "1", "PUBLIC"}, {detailed("Ticket"), detailed("InfoQte"), detailed("PriceGroupCode")})
    End Sub

    <Fact>
    Public Sub TheLogFileShowsTheTransactionsOfTheRangeWithoutTheirCancellations()
        Dim transaction = SaleWithCancellation()
        Dim view = Reports.GetReports(Login, Shift, ReportTypeEnum.A4Report).Single(Function(r) r.Id = "DummyLogFileId")
        ' First and Last both hold this transaction's id, so the range covers just this
        ' transaction.
        Dim range = {New AttributeView("First", "", "First", transaction.Id, AttributeViewSource.DeclarationValue), New AttributeView("Last", "", "Last", transaction.Id, AttributeViewSource.DeclarationValue)}

        Dim text = Render(Reports.GetReportDocument(Login, Shift, view, range, Nothing))

        Dim lines = Rows(text, "SOperation")
        Assert.All(lines, Sub(l) Assert.Equal(transaction.Id, l("TransactionCode")))
        ' Five rows: one without ticket at 34.93, the adult and child lines, and two without
        ' ticket matching the 20.00 and 14.93 payments; the cancellation is not listed.
        Assert.Equal({"34.93", "49.9", "34.93", "20", "14.93"}, lines.Select(Function(l) l("Amount")))
        ' Trailing "0" characters are trimmed from each ticket code before comparing.
        Assert.Equal({"", "DAY1", "DAYC1", "", ""}, lines.Select(Function(l) l("Ticket").TrimEnd("0"c)))
    End Sub

    <Fact>
    Public Sub TheDefectsReportListsTheCancelledLineWithItsError()
        Dim transaction = SaleWithCancellation()

        Dim text = Report("DummyDefectsId")

        Dim defect = Rows(text, "AnomaliesReport").Last()
        ' The last defect row must be this transaction's adult line with operation type "4", and
        ' the last error row must carry the code "89".
        Assert.Equal({transaction.Id, "4", "Day pass adult (DAY1)"}, {defect("TransactionCode"), defect("OperationType"), defect("GeneralText")})
        Assert.Equal("89", Rows(text, "SErrors").Last()("ErrorCode"))
    End Sub

    <Fact>
    Public Sub TheB2BReportsShowASaleOnAccountAsCredit()
        Dim customers = B2BCustomerServiceManager.MyInstance
        Dim salesBefore = Total(Report("DummyB2BCustomerSalesId"), "B2BSalesReport", "TermAmount", "ContractCustomerCode", "ALPINA")
        Dim creditBefore = Total(Report("DummyPaymentsOnCreditId"), "B2BPaymentsOnCreditReport", "Amount", "ContractCustomerCode", "ALPINA")
        Dim transaction = NewTransaction()
        ' ALPINA is set on the transaction before the line is priced in the preferred price
        ' category, and the amount is copied from the unit price by hand.
        Assert.True(customers.SetTransactionB2BCustomer(Login, Shift, transaction, Nothing, customers.GetB2BCustomer(Login, "1;ALPINA")).Value)
        Dim line = NewLine("1;DAY;1", Products.GetPreferredPriceCategory(Login, Shift, transaction, Nothing).Id)
        Products.SetProductUnitPrice(Login, Shift, transaction, line)
        line.Amount = line.UnitPrice
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        ' The first mandatory payment is the payment on account; it gets a fresh id and settles
        ' the sale, which then closes with no other payment.
        Dim onAccount = Payments.GetMandatoryPaymentOperations(Login, Shift, transaction)(0)
        onAccount.Id = Guid.NewGuid().ToString()
        Assert.True(Transactions.AddPaymentOperation(Login, Shift, transaction, onAccount).Value)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)

        ' The adult pass costs 44.90 in this sale, and both the sales and the credit report of
        ' ALPINA grow by that amount.
        Assert.Equal(44.9D, Total(Report("DummyB2BCustomerSalesId"), "B2BSalesReport", "TermAmount", "ContractCustomerCode", "ALPINA") - salesBefore)
        Assert.Equal(44.9D, Total(Report("DummyPaymentsOnCreditId"), "B2BPaymentsOnCreditReport", "Amount", "ContractCustomerCode", "ALPINA") - creditBefore)
    End Sub

    ''' <summary>
    ''' This test recycles no card (the card tests do): the report is read as the menu gives
    ''' it, with the shift it belongs to.
    ''' </summary>
    <Fact>
    Public Sub TheRecycledDataCarriersReportBelongsToTheShift()
        Dim text = Report("DummyRecycledCardsId")

        Assert.Equal("Recycled data carriers report", Field(text, "== RecycledKeycardReport"))
        ' The report names the signed-in cashier as "Desk supervisor (ADMIN)".
        Assert.Equal("Desk supervisor (ADMIN)", Field(text, "CashierName"))
        Assert.Contains("Table RecycledKeycardReport (", text)
    End Sub

    ''' <summary>
    ''' Its rows come from the journal's query (SQL run through DAO): the child pass carries the
    ''' company's report attribute GUEST, sold here with two values.
    ''' </summary>
    <Fact>
    Public Sub TheAttributeReportSumsTheSalesOfEachAttributeValue()
        Dim transaction = NewTransaction()
        ' Three child passes carry the GUEST attribute, Bellevue twice and Chalet once, each
        ' attribute under a fresh id.
        For Each guest In {"Bellevue", "Chalet", "Bellevue"}
            Dim line = Sell(transaction, "1;DAYC;1")
            Dim attribute As New AttributeView(Guid.NewGuid().ToString(), "1;GUEST", "1;GUEST", guest, AttributeViewSource.DeclarationValue)
            Assert.True(ProductAdditionalDataServiceManager.MyInstance.AddProductAttribute(Login, Shift, transaction, line, 1, attribute).Value)
        Next
        ' Three passes at 34.93 make 104.79.
        Pay(transaction, 104.79D)

        Dim text = Report("DummyAttributeReportId")

        ' Rows group by attribute value: Bellevue 2 x 34.93 = 69.86, Chalet 1 x 34.93.
        Assert.Equal({"DAYC1 Bellevue 2 69.86", "DAYC1 Chalet 1 34.93"}, Rows(text, "SalesReport").Select(Function(r) r("Ticket") & " " & r("MoreInfoValue") & " " & r("Quantity") & " " & r("Amount")))
        Assert.Equal("Attribute report", Field(text, "== AttributeReport"))
        Assert.Equal({"PUBLIC", "GROUP", "MILES"}, Rows(text, "PriceGroup").Select(Function(r) r("Code")))
    End Sub

    <Fact>
    Public Sub TheTransactionReportShowsEachLineOfTheTransaction()
        Dim transaction = SaleWithCancellation()

        Dim text = Render(Transactions.GetTransactionReport(Login, Shift, transaction))

        ' Both sold lines appear with operation type 2, and the cancelled adult line appears again
        ' with type 4.
        Assert.Equal({"2 DAY1 49.9", "2 DAYC1 34.93", "4 DAY1 49.9"}, Rows(text, "SOperation").Select(Function(l) l("OperationType") & " " & l("Ticket") & " " & l("Amount")))
        Assert.Equal("True", Field(text, "Parameter PTransactionView"))
    End Sub

    ''' <summary>
    ''' The product and payment reports read their own line through OLE DB (lost under Mono);
    ''' the figures they compute themselves remain.
    ''' </summary>
    <Fact>
    Public Sub TheProductAndPaymentReportsShowTheirOperation()
        Dim transaction = SaleWithCancellation()
        Dim child = Transactions.GetProductOperations(Login, Shift, transaction).Single(Function(l) l.ProductId = "1;DAYC;1")
        ' The first payment is the 20.00 made with Pay's default type.
        Dim card = Transactions.GetPaymentOperations(Login, Shift, transaction)(0)

        Dim product = Render(Products.GetProductReport(Login, Shift, transaction, child))
        Dim payment = Render(Payments.GetPaymentReport(Login, Shift, transaction, card))

        ' The product report's amount is the child pass's 34.93.
        Assert.Equal("34.93", Field(product, "Parameter PAmountWithLinkProduct"))
        Assert.Equal("Public (PUBLIC)", Field(product, "PriceCategoryName"))
        Assert.Equal("Sold product", Field(product, "== ViewOperation"))
        Assert.Equal("Payment", Field(payment, "== ViewOperation"))
        ' Both reports must name the same shift.
        Assert.Equal(Field(product, "ShiftNumber"), Field(payment, "ShiftNumber"))
    End Sub

End Class
