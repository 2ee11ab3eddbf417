Imports System.IO
Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Invoices and delivery notes of a closed sale and the invoice of a sale found from the
''' report menu. The invoice settings are the configurator's preferences, another plug-in
''' of the host: the tests register one for their time.
''' </summary>
Public Class InvoiceTests
    Implements IDisposable

    ''' <summary>
    ''' The configurator's preferences: the standard invoice at the end of each sale, one printed
    ''' copy with the company's name and address and the addressee.
    ''' </summary>
    Private Class InvoicePreferences
        Inherits PreferenceService

        ''' <summary>
        ''' A new view is returned on every call whatever the login. It sets an automatic invoice
        ''' and print delivery with one copy, for both the plain and the S-prefixed settings, and
        ''' turns on company name, address and addressee.
        ''' </summary>
        Public Overrides Function GetCurrentPreference(ByVal login As Skidata.Services.LoginView) As PreferenceView
            Return New PreferenceView With {.AutomaticInvoice = True, .InvoiceDeliveryMode = InvoiceDeliveryModeEnum.Print, .InvoiceQuantity = 1,
                .InvoiceCorporateName = True, .InvoiceCompanyAddress = True, .InvoiceAddressee = True, .SInvoiceDeliveryMode = InvoiceDeliveryModeEnum.Print, .SInvoiceQuantity = 1}
        End Function
    End Class

    ''' <summary>
    ''' A single kept instance lets Dispose remove the same object the constructor added.
    ''' </summary>
    Private ReadOnly _preferences As New InvoicePreferences

    Public Sub New()
        CashDesk.Start()
        SmtpReceiver.Start()
        ' Adding here and removing in Dispose confines the preference to one test, since xUnit
        ' disposes each test's instance.
        PreferenceServiceManager.MyInstance.RegisteredServices.Add(_preferences)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PreferenceServiceManager.MyInstance.RegisteredServices.Remove(_preferences)
    End Sub

    ''' <summary>
    ''' An adult and a child pass paid by card, closed.
    ''' </summary>
    Private Function ClosedSale() As TransactionView
        ' Passes of 49.90 and 34.93 are paid with one payment of 84.83, so the sale balances and
        ' the close must succeed. The transaction is then read back by Id so callers get its
        ' stored state after closing.
        Dim transaction = NewTransaction()
        Sell(transaction, "1;DAY;1")
        Sell(transaction, "1;DAYC;1")
        Pay(transaction, 84.83D)
        Assert.True(Transactions.CloseTransaction(Login, Shift, transaction).Value)
        Return Transactions.GetTransaction(Login, transaction.Id)
    End Function

    ''' <summary>
    ''' The addressee typed into the invoice's attributes.
    ''' </summary>
    Private Function Addressee(ByVal transaction As TransactionView, ByVal invoice As InvoiceReportView, ByVal name As String) As AttributeView()
        ' Only four attribute types receive a value. Every other type the invoice asks for gets an
        ' empty string, so the result keeps the types' order and count.
        Dim values As New Dictionary(Of String, String) From {{"AddresseeName", name}, {"AddresseeAddress1", "4 Lake Street"}, {"AddresseeZipCode", "3921"}, {"AddresseeTown", "Lakeside"}}
        Return Transactions.GetInvoiceAttributeTypes(Login, Shift, transaction, Nothing, invoice).Select(Function(t) New AttributeView(t.Id, "", t.Id, If(values.ContainsKey(t.Id), values(t.Id), ""), AttributeViewSource.DeclarationValue)).ToArray()
    End Function

    ''' <summary>
    ''' The first file or message that holds the text, once the invoice's background thread has
    ''' written it (a file not written yet, or being written, is read again).
    ''' </summary>
    Private Shared Function Await(ByVal read As Func(Of IEnumerable(Of String)), ByVal text As String) As String
        ' The read is attempted up to 100 times, 100 ms apart (about 10 s). An IOException from a
        ' file still being written is swallowed and costs one attempt. After the last attempt a
        ' TimeoutException carries the text that was sought.
        For attempt = 1 To 100
            Try
                Dim found = read().FirstOrDefault(Function(t) t.Contains(text))
                If found IsNot Nothing Then Return found
            Catch ex As IOException
            End Try
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException(text)
    End Function

    <Fact>
    Public Sub TheInvoicesAreOfferedAsThePreferencesSay()
        Dim transaction = ClosedSale()

        ' Assert.Single both checks that each list holds exactly one report and unwraps it.
        Dim atEnd = Assert.Single(Transactions.GetInvoiceReportsForEndTransaction(Login, Shift, transaction))
        Dim standard = Assert.Single(Transactions.GetInvoiceReportsOnDemandWithStandardFormat(Login, Shift, transaction))
        Dim reduced = Assert.Single(Transactions.GetInvoiceReportsOnDemandWithReducedFormat(Login, Shift, transaction))

        ' The three values are compared as one array so one failure shows them all; the copy count
        ' 1 matches InvoiceQuantity in the preferences.
        Assert.Equal({"StandardInvoice", "Standard invoice", "1"}, {atEnd.Id, atEnd.StringRepresentation, CStr(atEnd.CopiesQuantity)})
        Assert.True(atEnd.AddresseeCapture)
        Assert.Equal("StandardInvoice", standard.Id)
        Assert.Equal("Reduced invoice", reduced.StringRepresentation)
        ' The standard invoice asks for these seven addressee fields in this order; Addressee
        ' fills four of them.
        Assert.Equal({"AddresseeName", "AddresseeAddress1", "AddresseeAddress2", "AddresseeAddress3", "AddresseeZipCode", "AddresseeTown", "AddresseeComment"},
                     Transactions.GetInvoiceAttributeTypes(Login, Shift, transaction, Nothing, standard).Select(Function(t) t.Id))
    End Sub

    <Fact>
    Public Sub TheStandardInvoiceCarriesTheSaleItsAddresseeAndTheCompany()
        Dim transaction = ClosedSale()
        Dim invoice = Transactions.GetInvoiceReportsOnDemandWithStandardFormat(Login, Shift, transaction)(0)

        ' The report is built with the typed addressee and rendered to text, which Field and Rows
        ' then read by section name.
        Dim text = Render(Transactions.GetInvoiceReport(Login, Shift, transaction, Addressee(transaction, invoice, "Mia Keller"), invoice))

        Assert.Equal("Delivery note", Field(text, "== StandardInvoiceReport"))
        ' Rows of type 1 have their amount replaced by 0, so only the other amounts are compared:
        ' 49.9 and 34.93 for the items, and 84.83, their sum, on the row of type 12.
        Assert.Equal({"1 0", "2 49.9", "2 34.93", "12 84.83"}, Rows(text, "SOperation").Select(Function(l) l("OperationType") & " " & If(l("OperationType") = "1", "0", l("Amount"))))
        Dim to_ = Assert.Single(Rows(text, "Addressee"))
        Assert.Equal({"Mia Keller", "4 Lake Street", "3921", "Lakeside"}, {to_("Name"), to_("Address1"), to_("ZipCode"), to_("Town")})
        Assert.Equal({"Valley Lifts", "1 Station Road", "Valley"}, Rows(text, "CompanyData").Select(Function(c) {c("Name"), c("Address1"), c("Town")}).Single())
        ' The invoice number must end in a dash, the transaction Id, a dash and a number that has
        ' no leading zero.
        Assert.Matches("-" & transaction.Id & "-[1-9][0-9]*$", Assert.Single(Rows(text, "OrderInvoice"))("InvoiceNumber"))
    End Sub

    <Fact>
    Public Sub TheInvoiceIsPrintedExportedAndEMailed()
        Dim transaction = ClosedSale()
        Dim invoice = Transactions.GetInvoiceReportsOnDemandWithStandardFormat(Login, Shift, transaction)(0)
        Dim attributes = Addressee(transaction, invoice, "Guest " & transaction.Id)

        ' Print, export and mail are only requested here. Their output appears later, so each one
        ' is awaited below.
        Assert.True(Transactions.PrintInvoiceReport(Login, Shift, transaction, attributes, invoice).Value)
        Assert.True(Transactions.ExportInvoiceReport(Login, Shift, transaction, attributes, invoice).Value)
        Assert.True(Transactions.SendInvoiceReport(Login, Shift, transaction, attributes, invoice, "guest" & transaction.Id & "@example.org").Value)

        ' The guest name holds the transaction Id, so the search finds this test's invoice among
        ' earlier ones in the shared printer log.
        Dim printed = Await(Function() {File.ReadAllText(Path.Combine(Folder, "run", "local", "Devices", "Printer.txt"))}, "Name=Guest " & transaction.Id & " |")
        Assert.Contains("Amount=84.83", printed)
        Dim exports = Path.Combine(Folder, "run", "ExportedDocuments", "DeliveryNotes")
        ' Every exported PDF matching the pattern is read on each attempt; a file still being
        ' written throws and is tried again.
        Dim exported = Await(Function() Directory.GetFiles(exports, "Receipt - Valley Lifts - *.pdf").Select(Function(f) File.ReadAllText(f)), "Name=Guest " & transaction.Id & " |")
        Assert.Contains("Amount=34.93", exported)
        Dim mail = Await(AddressOf SmtpReceiver.Messages, "X-Envelope-To: guest" & transaction.Id & "@example.org")
        Assert.Contains("Subject: Your receipt from Valley Lifts of ", mail)
        ' The Base64 body is the text after the first blank line (CRLF or LF) following the
        ' attachment's filename, cut at the first dash. Base64 holds no dash, so the cut falls
        ' where the MIME boundary begins.
        Dim attachment = mail.Substring(mail.IndexOf("filename=""Receipt - Valley Lifts")).Split({vbCrLf & vbCrLf, vbLf & vbLf}, 2, StringSplitOptions.None)(1).Split("-"c)(0)
        Assert.Contains("Name=Guest " & transaction.Id & " |", Text.Encoding.UTF8.GetString(Convert.FromBase64String(attachment)))
    End Sub

    <Fact>
    Public Sub AnUnknownAddresseeDoesNotValidateAndAnEMailNeedsAnAddress()
        Dim transaction = ClosedSale()
        Dim invoice = Transactions.GetInvoiceReportsOnDemandWithStandardFormat(Login, Shift, transaction)(0)

        ' Neither an empty value nor an unknown one validates as an addressee.
        Assert.False(Transactions.ValidateInvoiceAttribute(Login, Shift, transaction, "", invoice).Value)
        Assert.False(Transactions.ValidateInvoiceAttribute(Login, Shift, transaction, "1;NOBODY", invoice).Value)
        ' A single space is no address, so the send returns Value False with the message checked
        ' below.
        Dim unsent = Transactions.SendInvoiceReport(Login, Shift, transaction, Addressee(transaction, invoice, "Nobody"), invoice, " ")
        Assert.Equal("The invoice cannot be produced.", unsent.Message)
        Assert.False(unsent.Value)
        ' Without attributes the proposed e-mail has no recipient but already carries its subject.
        Dim email = Transactions.GetInvoiceEMail(Login, Shift, transaction, Nothing, invoice)
        Assert.Null(email.AddressTo)
        Assert.StartsWith("Your receipt from Valley Lifts of ", email.Subject)
        Assert.Empty(Transactions.GetInvoiceEMailAttributeType(Login, Shift, transaction, Nothing, invoice).List)
    End Sub

    <Fact>
    Public Sub TheReducedInvoiceCarriesTheSale()
        Dim transaction = ClosedSale()
        Dim invoice = Transactions.GetInvoiceReportsOnDemandWithReducedFormat(Login, Shift, transaction)(0)

        Dim text = Render(Transactions.GetInvoiceReport(Login, Shift, transaction, Nothing, invoice))

        ' Rows of type 1 are left out. Each other amount is parsed with the invariant culture, so
        ' the dot decimal reads the same on any machine, and rounded to two places before it is
        ' compared as a double.
        Dim amounts = Function(report As String) Rows(report, "SOperation").Where(Function(l) l("OperationType") <> "1").Select(Function(l) Math.Round(Double.Parse(l("Amount"), Globalization.CultureInfo.InvariantCulture), 2))
        Assert.Equal({49.9, 34.93, 84.83}, amounts(text))
        ' A report built without a login takes the sale's company.
        Assert.Equal({49.9, 34.93, 84.83}, amounts(Render(Transactions.GetInvoiceReport(Nothing, Shift, transaction, Nothing, invoice))))
    End Sub

    <Fact>
    Public Sub TheReportMenuFindsASaleByItsNumberAndGivesItsInvoice()
        Dim transaction = ClosedSale()
        ' A separate sign-in is switched to single-screen mode, and the report menu is queried
        ' with it rather than with the shared Login.
        Dim singleScreen = SignIn("ADMIN", "admin")
        singleScreen.LoginMode = LoginModeEnum.SingleScreenCashDesk
        Dim reports = ReportServiceManager.MyInstance
        ' The invoice search is the last A4 report offered, as the name check below confirms.
        Dim view = reports.GetReports(singleScreen, Shift, ReportTypeEnum.A4Report).Last()
        ' The three criteria follow the order of the view's attribute types; each call fills
        ' either the number or the card.
        Dim search = Function(number As String, card As String) {New AttributeView("Number", "", "Number", number, AttributeViewSource.DeclarationValue),
                                                                New AttributeView("Card", "", "Card", card, AttributeViewSource.DeclarationValue),
                                                                New AttributeView("Name", "", "Name", "", AttributeViewSource.DeclarationValue)}
        ' Blank addressee attributes, built from the standard invoice's types with an empty name.
        Dim blank = Addressee(transaction, Transactions.GetInvoiceReportsOnDemandWithStandardFormat(Login, Shift, transaction)(0), "")

        Dim text = Render(reports.GetReportDocument(singleScreen, Shift, view, search(transaction.Id, ""), blank))

        Assert.Equal("Invoice", view.StringRepresentation)
        Assert.Equal({"First transaction", "Card serial number", "Customer name"}, reports.GetReportAttributeTypes(singleScreen, Shift, view).Select(Function(t) t.StringRepresentation))
        ' The first row is skipped; the remaining amounts are the two passes and their sum.
        Assert.Equal({"49.9", "34.93", "84.83"}, Rows(text, "SOperation").Skip(1).Select(Function(l) l("Amount")))
        Assert.StartsWith("Your receipt from Valley Lifts", reports.GetReportEMail(singleScreen, Shift, view, search(transaction.Id, ""), blank).Subject)
        ' An unknown number and an invalid card each still produce a document, one that carries an
        ' ErrorMessage field.
        Assert.Equal("No sale was found.", Field(Render(reports.GetReportDocument(singleScreen, Shift, view, search("9999", ""), blank)), "ErrorMessage"))
        Assert.Equal("The card number is not valid.", Field(Render(reports.GetReportDocument(singleScreen, Shift, view, search("", "12345"), blank)), "ErrorMessage"))
    End Sub

End Class
