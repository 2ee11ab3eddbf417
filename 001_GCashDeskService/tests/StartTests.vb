Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub InitForLoginRegistersTheLoginServices()
        CashDesk.UseFreshData()
        Assert.True(GCashDeskService.GGCashDeskService.MyInstance.InitForSplashScreen().Value)

        Dim result = GCashDeskService.GGCashDeskService.MyInstance.InitForLogin()

        Assert.True(result.Value, result.Message)
        Assert.Contains(GCashDeskService.GLoginService.MyInstance, LoginServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GCashDeskService.GShiftService.MyInstance, ShiftServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GCashDeskService.StockFeature.GShiftService.MyInstance, ShiftServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GCashDeskService.GOnLineService.MyInstance, OnLineServiceManager.MyInstance.RegisteredServices)
        Assert.Contains(GCashDeskService.GApplicationService.MyInstance, ApplicationServiceManager.MyInstance.RegisteredServices)
    End Sub

End Class
