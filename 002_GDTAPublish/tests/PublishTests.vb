Imports System.IO
Imports GDTAPublish
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The catalogue publishing as its caller uses it, on a copy of the example's settings and data.
''' </summary>
Public Class PublishTests

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so every test gets its own freshly
    ''' named temporary folder and copy of the data.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "dtapublish-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _catalogue As New GDta.GTicketCatalogue
    Private ReadOnly _contractor As New GDta.GContractor

    Public Sub New()
        Dim example = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example")
        For Each file In Directory.GetFiles(example, "*", SearchOption.AllDirectories)
            ' Cutting the example folder's length plus one character removes the folder and its
            ' separator. The copy then keeps each file's path relative to the example folder.
            Dim target = Path.Combine(_folder, file.Substring(example.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            System.IO.File.Copy(file, target)
        Next
        ' The library reads its settings through this process-wide variable. Pointing it at the
        ' copied G7.ini lets tests edit settings or delete message files without touching the
        ' originals. Because the variable is shared, the assembly disables parallel test runs.
        Environment.SetEnvironmentVariable("G7INI", Path.Combine(_folder, "G7.ini"))
        _catalogue.Partner_Code.Value = "TRAVEL1"
        _catalogue.Contract_CompanyCode.Value = "1"
        _catalogue.Contract_Code.Value = "WINTER"
        _catalogue.Catalogue.Value = System.IO.File.ReadAllText(Path.Combine(_folder, "catalogue.xml"))
        _contractor.Contractor.Value = System.IO.File.ReadAllText(Path.Combine(_folder, "contractor.xml"))
    End Sub

    Private Function Report() As String
        ' This assumes the copied settings place GLocalPath at run\local inside the test folder,
        ' where the library writes its report.
        Return System.IO.File.ReadAllText(Path.Combine(_folder, "run", "local", "Log", "DTA", "catalogue.txt"))
    End Function

    Private Shared ReadOnly Property LastError As GBasic.GError
        Get
            ' This reads the error the library last set, through a fresh GBGlobal as the example
            ' program does.
            Return New GBasic.GBGlobal().GB.Error
        End Get
    End Property

    <Fact>
    Public Sub InitStartsTheLibrariesAndFailsWithoutTheMessageTexts()
        Assert.True(GGDTAPublish.Init())

        ' The first Init succeeds. Deleting the message texts before the second call shows that
        ' Init reloads them each time and fails, with that message, when they are missing.
        System.IO.File.Delete(Path.Combine(_folder, "Message", "GMGDTAPublish.txt"))
        Assert.False(GGDTAPublish.Init())
        Assert.Equal("Message initialisation failed: GDTAPublish", LastError.message.Message)
    End Sub

    <Fact>
    Public Sub DetailledCatalogueListsEachProductWithItsPricesLinksAndSaleProfile()
        Assert.True(GGDTAPublish.Init())

        Assert.True(GGDTAPublish.PrintDetailledCatalogue(_catalogue, _contractor))

        Dim text = Report()
        Assert.StartsWith("Valley Lifts TRAVEL1 WINTER", text)
        Assert.Contains("Based on sale profile : WEB", text)
        Assert.Contains(vbTab & "Day pass (DAY)", text)
        Assert.Contains(vbTab & vbTab & "Group (GROUP) PerGroup", text)
        Assert.Contains(vbTab & vbTab & "Public (PUBLIC) PerPerson", text)
        Assert.Contains("] 45.50 EUR", text)
        Assert.Contains("] 52.00 EUR", text)
        Assert.Contains(" ATTRIBUTE : HOLDER", text)
        Assert.Contains(" LINKED PRODUCT MANDATORY   : DAY  *  1", text)
    End Sub

    <Fact>
    Public Sub MissingPriceListTimePeriodAndContractArePrintedAsSuch()
        Assert.True(GGDTAPublish.Init())
        ' The first replacement points a price map at a list that does not exist. The second moves
        ' the item whose amount starts with 5 from period LOW to the unknown MID. The SUMMER
        ' contract then drops the sale profile line.
        _catalogue.Catalogue.Value = _catalogue.Catalogue.Value.Replace("<PriceListId>PL-CHILD</PriceListId>", "<PriceListId>PL-NONE</PriceListId>").Replace("<TimePeriodId>LOW</TimePeriodId><UnitPrice><Amount>5<", "<TimePeriodId>MID</TimePeriodId><UnitPrice><Amount>5<")
        _catalogue.Contract_Code.Value = "SUMMER"

        Assert.True(GGDTAPublish.PrintDetailledCatalogue(_catalogue, _contractor))

        Dim text = Report()
        Assert.Contains("Price not found (PL-NONE)", text)
        Assert.Contains("[Time period not found (MID)] 5.00 EUR", text)
        Assert.DoesNotContain("Based on sale profile", text)
    End Sub

    <Fact>
    Public Sub ObjectsAreListedInEveryLanguage()
        Assert.True(GGDTAPublish.Init())

        Assert.True(GGDTAPublish.PrintObjectInLanguage(_catalogue, _contractor))

        Dim text = Report()
        ' The entries for an object follow its name line, each as "code : text" in en-then-fr
        ' order, separated by CRLF.
        Assert.Contains("Name : PC-GROUP" & vbCrLf & "en : Group" & vbCrLf & "fr : Groupe", text)
        Assert.Contains("Name : X-DAY" & vbCrLf & "en : Day pass" & vbCrLf & "fr : Forfait journée", text)
        Assert.Contains("Name : X-HOLDER" & vbCrLf & "en : Holder name", text)
    End Sub

    <Fact>
    Public Sub TheCatalogueIsPrintedInTheLanguageOfTheSettings()
        ' The language switch has to be written into the copied G7.ini before Init, since Init is
        ' where the settings are read.
        System.IO.File.WriteAllText(Path.Combine(_folder, "G7.ini"), System.IO.File.ReadAllText(Path.Combine(_folder, "G7.ini")).Replace("Language=en", "Language=fr"))
        Assert.True(GGDTAPublish.Init())

        Assert.True(GGDTAPublish.PrintDetailledCatalogue(_catalogue, _contractor))

        Assert.StartsWith("Remontées de la Vallée TRAVEL1 WINTER", Report())
        Assert.Contains(vbTab & "Forfait journée (DAY)", Report())
    End Sub

    <Fact>
    Public Sub AnEmptyCatalogueOrXmlThatDoesNotReadIsRefusedWithItsError()
        Assert.True(GGDTAPublish.Init())
        Dim broken As New GDta.GTicketCatalogue
        broken.Partner_Code.Value = "TRAVEL1"
        broken.Contract_Code.Value = "WINTER"

        ' A catalogue with no XML is refused before any parsing. The error's Info combines the
        ' partner and contract codes as "TRAVEL1-WINTER".
        Assert.False(GGDTAPublish.PrintObjectInLanguage(broken, _contractor))
        Assert.Equal("Catalogue not found", LastError.message.Message)
        Assert.Equal("TRAVEL1-WINTER", LastError.Info)

        ' Unreadable XML is reported through the serialization error set in Catalog.deserialize.
        broken.Catalogue.Value = "<Catalog>"
        Assert.False(GGDTAPublish.PrintDetailledCatalogue(broken, _contractor))
        Assert.Equal("The published data could not be read", LastError.message.Message)
    End Sub

End Class
