Imports System.IO
Imports Xunit

''' <summary>
''' The master data the head office sends to the desk (job 4).
''' </summary>
Public Class MasterDataTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub TheMasterDataSentByTheHeadOfficeIsReceivedIntoTheLocalData()
        Dim desk = GGCashDeskService.MyInstance
        Dim sent = Path.Combine(Folder, "master", "GD", "GDPrices.xml")

        Assert.True(desk.CheckReceiveGD(Login))
        Dim received = desk.ReceiveGD(Login)

        Assert.True(received.Value, received.Message)
        Assert.Equal(File.ReadAllText(sent), File.ReadAllText(Path.Combine(Folder, "run", "local", "data", "GDPrices.xml")))
        Assert.EndsWith("taken #GD GDPrices.xml into " & Path.Combine(Folder, "run", "local", "data"), DeviceLines("Transmission").Last())
    End Sub

End Class
