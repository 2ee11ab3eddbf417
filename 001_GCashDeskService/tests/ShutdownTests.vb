Imports Xunit

''' <summary>
''' Runs after every other collection (see ShutdownLast): it shuts the shared cash desk down.
''' </summary>
Public Class ShutdownTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub DisposeBlanksAndReleasesTheCustomerDisplay()
        GGCashDeskService.MyInstance.Dispose()

        Dim lines = DeviceLines("Display")
        Assert.EndsWith(" | ", lines(lines.Length - 2))
        Assert.EndsWith("close", lines.Last())
    End Sub

End Class
