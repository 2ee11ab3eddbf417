Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' Checks what the start sequence of the shared desk produced: the stored results of splash-screen
''' init, login init and SetLogin, the services each registers, and the application's name, version
''' and rights.
''' </summary>
Public Class StartTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub SplashScreenInitReadsTheSettingsOnceAndRegistersTheApplicationService()
        ' The result's message is given as the assertion message, so a failure shows why the step
        ' was refused.
        Assert.True(SplashResult.Value, SplashResult.Message)
        ' A second init still succeeds and leaves exactly one application service registered.
        Assert.True(GGCashDeskService.MyInstance.InitForSplashScreen().Value)
        Assert.Equal(1, ApplicationServiceManager.MyInstance.RegisteredServices.Count)
    End Sub

    <Fact>
    Public Sub LoginInitRegistersTheLoginServices()
        Assert.True(LoginInitResult.Value, LoginInitResult.Message)
        ' The splash screen's progress is full once login init is done.
        Assert.Equal(100, Skidata.Windows.Forms.Splasher.MyInstance.Progress)
        Assert.Contains(GLoginService.MyInstance, LoginServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GShiftService.MyInstance, ShiftServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(StockFeature.GShiftService.MyInstance, ShiftServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GTouchScreenService.MyInstance, TouchScreenServiceManager.MyInstance.RegisteredServices)
    End Sub

    <Fact>
    Public Sub SetLoginInitialisesTheCashDeskAndShowsTheDateOnTheDisplay()
        Assert.True(SetLoginResult.Value, SetLoginResult.Message)
        Assert.Contains(GTransactionService.MyInstance, Transactions.RegisteredServices)
        Assert.Contains(GPaymentOperationService.MyInstance, Payments.RegisteredServices)
        Assert.Contains(GLogoutService.MyInstance, LogoutServiceManager.MyInstance.RegisteredServices)
        ' The display lines are joined with line feeds; today's short date shows up followed by
        ' the " | " that separates the display's rows.
        Assert.Contains(Date.Today.ToShortDateString() & " | ", String.Join(vbLf, DeviceLines("Display")))
    End Sub

    <Fact>
    Public Sub ApplicationIdentityComesFromTheBrandingAndTheMessages()
        Dim application = ApplicationServiceManager.MyInstance
        Assert.Equal("Valley cash desk", application.GetApplicationName())
        ' The version text is "Version " followed by the installed version.
        Assert.Equal("Version " & GBasicCS.GG7.GetAppInstallVersion(), application.GetApplicationVersion())
    End Sub

    <Fact>
    Public Sub ConfiguratorIsAllowedAndAdministrationRefused()
        Assert.True(ApplicationServiceManager.MyInstance.GetApplicationRight(ApplicationFunctionEnum.Configurator).Value)
        Assert.False(ApplicationServiceManager.MyInstance.GetApplicationRight(ApplicationFunctionEnum.Administration).Value)
    End Sub

    <Fact>
    Public Sub TouchInputFollowsTheDeviceSettings()
        Assert.True(TouchScreenServiceManager.MyInstance.GetTouchScreenRight().Value)
    End Sub

End Class
