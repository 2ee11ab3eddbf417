Imports System.IO
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit
Imports Xunit.Abstractions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("GCashDeskService.Tests.ShutdownLast", "GCashDeskService.Tests")>

''' <summary>
''' The example cash desk, started once per run as its host starts it, on a copy of the example's
''' settings and data (the G7INI variable points the libraries at it): splash screen, login
''' services, login, shift. The example's company requires the dongle, which is never present: the
''' sale runs behind that check with the admin cashier, whom the code's own rule exempts
''' (GLoginService.vb:485-486).
''' </summary>
Public Module CashDesk

    Public Folder As String
    Public SplashResult, LoginInitResult, SetLoginResult As ValidationView
    Public Login As LoginView
    Public Shift As ShiftView
    Private _started As Boolean

    Public ReadOnly Property Logins As LoginServiceManager = LoginServiceManager.MyInstance
    Public ReadOnly Property Shifts As ShiftServiceManager = ShiftServiceManager.MyInstance
    Public ReadOnly Property Transactions As TransactionServiceManager = TransactionServiceManager.MyInstance
    Public ReadOnly Property Products As ProductOperationServiceManager = ProductOperationServiceManager.MyInstance
    Public ReadOnly Property Payments As PaymentOperationServiceManager = PaymentOperationServiceManager.MyInstance

    Public Sub Start()
        If _started Then Return
        Folder = Path.Combine(Path.GetTempPath(), "cashdesk-" & Guid.NewGuid().ToString("N"))
        CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example"), Folder)
        ' The company mails to the run's SMTP receiver.
        Dim dataFile = Path.Combine(Folder, "data", "GData.xml")
        SmtpReceiver.Start()
        System.IO.File.WriteAllText(dataFile, System.IO.File.ReadAllText(dataFile).Replace("<MailServerPort>2525<", "<MailServerPort>" & SmtpReceiver.Port & "<"))
        Environment.SetEnvironmentVariable("G7INI", Path.Combine(Folder, "G7.ini"))
        SplashResult = GGCashDeskService.MyInstance.InitForSplashScreen()
        LoginInitResult = GGCashDeskService.MyInstance.InitForLogin()
        If Not LoginInitResult.Value Then Throw New InvalidOperationException(SplashResult.Message & LoginInitResult.Message)
        Login = SignIn("ADMIN", "admin")
        Dim validation = Logins.ValidateLogin(Login)
        If validation.ValidationValue <> LoginValidationValueEnum.Accepted Then Throw New InvalidOperationException(validation.Message)
        SetLoginResult = Logins.SetLogin(Login)
        Login.LoginMode = LoginModeEnum.SALE
        OpenCurrentShift()
        _started = True
    End Sub

    Private Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file In Directory.GetFiles(source)
            System.IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each subfolder In Directory.GetDirectories(source)
            CopyFolder(subfolder, Path.Combine(target, Path.GetFileName(subfolder)))
        Next
    End Sub

    ''' <summary>
    ''' A login as the host's login screen makes it: the desk's first sale profile and its
    ''' password, the user and the password typed.
    ''' </summary>
    Public Function SignIn(ByVal user As String, ByVal password As String) As LoginView
        Dim result As New LoginView With {.LoginMode = LoginModeEnum.BeforeSale, .CompanyId = "1"}
        For Each type In Logins.GetLoginAttributeTypes(result)
            Dim value As Object = password
            If type.Id = "SaleProfileAttributeType" Then value = DirectCast(type, ListAttributeTypeView).List(0)
            If type.Id = "SaleProfilePasswordAttributeType" Then value = "winter"
            If type.Id = "UserAttributeType" Then value = user
            Logins.SetLoginAttribute(result, New AttributeView(type.Id, type.Id, type.Id, value, AttributeViewSource.DeclarationValue))
        Next
        Return Logins.UpdateLoginFromAttributes(result)
    End Function

    Public Function OpenCurrentShift() As ValidationView
        Shifts.ValidateCurrentShift(Login)
        Shift = Shifts.GetCurrentShift(Login)
        Return Shifts.OpenShift(Login, Shift)
    End Function

    ''' <summary>
    ''' A new transaction; one an earlier test left unpaid is paid by card first.
    ''' </summary>
    Public Function NewTransaction() As TransactionView
        Dim transaction = Transactions.CreateTransaction(Login, Shift)
        If transaction.Amount = 0D Then Return transaction
        Pay(transaction, transaction.Amount)
        Return Transactions.CreateTransaction(Login, Shift)
    End Function

    ''' <summary>
    ''' A line of a product for today, priced as the host prices it.
    ''' </summary>
    Public Function NewLine(ByVal productId As String, Optional ByVal priceCategoryId As String = "1;PUBLIC") As ProductOperationView
        Dim product = Products.GetProduct(Login, productId)
        Dim line As New ProductOperationView With {.Id = Guid.NewGuid().ToString(), .Quantity = 1, .CurrencyId = "1;EUR",
            .PriceCategoryId = priceCategoryId, .ProductId = productId, .ProductCategoryId = product.ProductCategoryId,
            .ValidityCategoryId = product.ValidityCategoryId, .ConsumerCategoryId = product.ConsumerCategoryId, .ValidityStartDate = Date.Today}
        Products.SetProductUnitPrice(Login, Shift, Nothing, line)
        Products.SetProductValidityEndDate(Login, Shift, Nothing, line)
        line.Amount = line.UnitPrice * line.Quantity
        Return line
    End Function

    Public Function Sell(ByVal transaction As TransactionView, ByVal productId As String) As ProductOperationView
        Dim line = NewLine(productId)
        Assert.True(Transactions.AddProductOperation(Login, Shift, transaction, line).Value)
        Return line
    End Function

    Public Function Pay(ByVal transaction As TransactionView, ByVal amount As Decimal, Optional ByVal paymentTypeId As String = "1;CARD>1;EUR") As PaymentOperationView
        Dim payment As New PaymentOperationView With {.Id = Guid.NewGuid().ToString(), .PaymentTypeId = paymentTypeId, .Amount = amount, .AmountInMainCurrency = amount}
        Assert.True(Transactions.AddPaymentOperation(Login, Shift, transaction, payment).Value)
        Return payment
    End Function

    ''' <summary>
    ''' The last lines a device stand-in wrote (run\local\Devices\&lt;device&gt;.txt).
    ''' </summary>
    Public Function DeviceLines(ByVal device As String) As String()
        Return File.ReadAllLines(Path.Combine(Folder, "run", "local", "Devices", device & ".txt"))
    End Function

End Module

''' <summary>
''' Runs the shutdown collection after the others: it disposes the cash desk they share; before it,
''' the master data collection, which changes a price the others sell at.
''' </summary>
Public Class ShutdownLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) c.DisplayName.Contains("Shutdown")).ThenBy(Function(c) c.DisplayName.Contains("MasterData"))
    End Function
End Class
