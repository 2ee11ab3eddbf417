Imports System.Threading
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

''' <summary>
''' The online view: the servers the cash desk works with, the access control's
''' counters and the reconnection of servers gone offline, from the state of the stand-ins.
''' </summary>
Public Class OnLineTests

    Public Sub New()
        CashDesk.Start()
    End Sub

    ''' <summary>
    ''' Every read returns OnLineServiceManager.MyInstance.
    ''' </summary>
    Private ReadOnly Property OnLine As OnLineServiceManager = OnLineServiceManager.MyInstance

    <Fact>
    Public Sub TheServersShowTheirLinkAndTheAccessControlItsWaitingPermissions()
        Dim server = New GSDControl.GSDGlobal().GGSD370
        ' The access control link is cut for this test and restored in Finally, so later tests
        ' find it connected even if an assertion fails.
        server.DisconnectSD370()
        Try
            ' The encoder hands a permission over while the access control does not answer.
            Dim permission As New GSDControl.PermissionView(New GSDControl.DataCarrierIdView("1-0FF11E01")) With {.CompanyCode = "1", .Label = "Day pass adult"}
            ' The permission is handed over while the link is down, so it stays waiting; the
            ' expected count of 1 holds only if no other permission is waiting.
            Assert.True(New GSDControl.GSDGlobal().GGSDC.AddPermission(permission))

            Dim servers = OnLine.GetServers(Login)

            ' The order matters: index 0 is read below as the remote sale server and index 1 as
            ' the access control.
            Assert.Equal({"Server-RemoteSale", "Server-AccessControl", "Server-B2C", "Server-Stock"}, servers.Select(Function(s) s.Id))
            Assert.Equal("GSale (connected)", OnLine.GetServers(Login)(0).AvailabilityString)
            ' The access control's link is tested in the background, once a second at most.
            Dim status = ""
            ' Up to 100 polls 100 ms apart, about ten seconds, wait for the background check to
            ' report the waiting permission; if it never comes, the last status read fails the
            ' assertion after the loop.
            For i = 1 To 100
                status = OnLine.GetServers(Login)(1).AvailabilityString
                If status.Contains("waiting") Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Equal("Access control, 1 permissions waiting (disconnected)", status)
        Finally
            server.ConnectSD370()
        End Try
    End Sub

    <Fact>
    Public Sub TheCountersShowTheOccupancyOfVenuesAndGates()
        Dim counters = OnLine.GetCounters(Login)

        Assert.Equal({"Valley area", "Gondola gate", "Turnstile 1"}, counters.Select(Function(c) c.StringRepresentation))
        ' The venue shows occupancy against capacity, 75 of 200, while each gate shows a single
        ' count; only the turnstile has no image.
        Assert.Equal({"75 / 200", "80", "8"}, counters.Select(Function(c) c.AvailabilityString))
        Assert.Equal({True, True, False}, counters.Select(Function(c) c.AvailabilityImage IsNot Nothing))
    End Sub

    <Fact>
    Public Sub ACustomerServerThatWasDownIsReconnected()
        Dim cards = DataCarrierServiceManager.MyInstance
        Dim card As New DataCarrierView("1-0C11E1A1", "1-0C11E1A1")
        Dim line As New ProductOperationView With {.ValidityStartDate = Date.Today}
        Dim customers = New GGCLient.GGCGlobal().GGC
        ' While the customer server is marked down, translating the card and reconnecting both
        ' fail, and the card offers only its AccessControl application; the flag is cleared in
        ' Finally whatever happens.
        customers.ServerDown = True
        Try
            cards.TranslateDataCarrierId(Login, Shift, Nothing, line, card.Id)
            Assert.Equal("GGClient connection failed", OnLine.ReconnectServerOffLine(Login).Message)
            Assert.Equal({"AccessControl"}, cards.GetApplications(Login, Shift, Nothing, line, card).Select(Function(a) a.Id))
        Finally
            customers.ServerDown = False
        End Try

        ' Once the server is up again, reconnection succeeds and a fresh translation of the same
        ' card adds the customer and loyalty application.
        Assert.True(OnLine.ReconnectServerOffLine(Login).Value)

        cards.TranslateDataCarrierId(Login, Shift, Nothing, line, card.Id)
        Assert.Equal({"AccessControl", "B2CCustomersAndLoyalty"}, cards.GetApplications(Login, Shift, Nothing, line, card).Select(Function(a) a.Id))
    End Sub

End Class
