' Supplies the cash desk's online-status data: a sorted list of access control counters with
' availability text and icons, a list of backing servers with their current connection state, and
' a chain of reconnect attempts. Server state is held in four parallel lists that share one index
' per server. MakeServerList fills them once, and UpdateServerList rewrites each entry's text and
' image on every GetServers call. When access control is present, a one-second timer drives
' AccessControlServerManager, which throttles its own checks and caches the result that
' UpdateServerList then reads. The shared message strings are filled by the singleton constructor
' and are read by that nested manager.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports System.Drawing
Imports GApplication
Imports GBasic
Imports GData
Imports GDriverFactory
Imports SkiData.Resources

Public Class GOnLineService
    Inherits OnLineService

#Region "Localization"
    Private Const _cLocalizationDomain As Integer = 27 'CashDeskServices OnLineService
    ''' <summary>
    ''' Shared so the nested AccessControlServerManager can read them. They hold String.Empty until
    ''' MyInstance is first accessed and the constructor runs.
    ''' </summary>
    Private Shared _msgServerName As String = String.Empty
    Private Shared _msgPermissionPending As String = String.Empty
    Private Shared _msgPhotoPending As String = String.Empty
    Private Shared _msgServerConnected As String = String.Empty
    Private Shared _msgServerDisconnected As String = String.Empty

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.StyleCop.CSharp.OrderingRules", "SA1202")>
    Private Enum LocalizationEnum As Integer
        ''' <summary>
        ''' Values run from 0 upward in declaration order, so EConnectionFailed is 5. Each value is
        ''' passed as the message number within domain 27.
        ''' </summary>
        EStatusConnected = 0
        EStatusDisconnected
        EACServerName
        EPendingPermission
        EPendingPhoto
        EConnectionFailed
    End Enum

    Private Function FindMessage(localizationNumber As LocalizationEnum) As String
        Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

#End Region 'Localization

#Region "Singleton"
    Private Sub New()
        ' Localized texts are loaded once here, before any server manager is built, because
        ' MakeServerList passes _msgServerName on and the manager's Name property formats its text
        ' with the pending messages.
        _msgServerName = FindMessage(LocalizationEnum.EACServerName)
        _msgPermissionPending = FindMessage(LocalizationEnum.EPendingPermission)
        _msgPhotoPending = FindMessage(LocalizationEnum.EPendingPhoto)
        _msgServerConnected = FindMessage(LocalizationEnum.EStatusConnected)
        _msgServerDisconnected = FindMessage(LocalizationEnum.EStatusDisconnected)
    End Sub

    Public Shared ReadOnly Property MyInstance As GOnLineService
        Get
            ' The instance is created on first access and reused afterwards, so the server lists
            ' below persist for the rest of the session.
            If _myInstance Is Nothing Then
                _myInstance = New GOnLineService()
            End If
            Return _myInstance
        End Get
    End Property
    Private Shared _myInstance As GOnLineService
#End Region 'Singleton

#Region "OnLineService"
    ''' <summary>
    '''  Gets the counters of the a given company.
    ''' </summary>
    ''' <param name="login">
    ''' The <see cref="LoginView">LoginView</see> of the current user.
    ''' </param>
    ''' <returns>
    '''  An array of <seealso cref="OnLineServiceShortView">OnLineService status views</seealso> 
    '''  representing the counters of a given company.
    ''' </returns>
    Public Overrides Function GetCounters(login As LoginView) _
   As OnLineServiceShortView()
        ' Stays Nothing when no access control is active, and the method then returns Nothing
        ' rather than an empty array.
        Dim counters() As GSDControl.CounterView = Nothing
        If GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing Then
            counters = GSDControl.GAccessControl.CurrentAccessControl.GetCounters(
                                  login.CompanyId,
                                  GSDControl.CounterTypeEnum.All)
        End If
        If counters Is Nothing Then
            Return Nothing
        Else
            Dim lst As New SortedList(Of String, OnLineServiceShortView)
            Dim oonv As OnLineServiceShortView
            For Each counter As GSDControl.CounterView In counters
                ' The key sorts by counter type first and then by Id. For example, type 3 with Id
                ' "A12" gives "00000003-A12". Two counters with the same type and Id would make
                ' SortedList.Add throw an ArgumentException.
                Dim key As String = CInt(counter.Type).ToString("00000000") + "-" + counter.Id
                oonv = New OnLineServiceShortView(counter.Id, counter.Name, Nothing, Nothing)

                ' Availability is occupancy: 120 entries and 45 exits give "75", and an upper
                ' limit of 100 turns that into "75 / 100". A limit of 0 or less shows the count
                ' alone.
                oonv.AvailabilityString = (counter.Entries - counter.Exits).ToString()
                If counter.UpperLimit > 0 Then
                    oonv.AvailabilityString += " / " + counter.UpperLimit.ToString
                End If

                Dim resource As String = String.Empty
                ' The image resource depends on the counter type. Turnstile and unlisted types
                ' leave resource empty, so such counters are still listed but get no image.
                Select Case counter.Type
                    Case GSDControl.CounterTypeEnum.Venue
                        resource = "SkiData.Resources.Objects.Venue"
                        Exit Select
                    Case GSDControl.CounterTypeEnum.Layout
                        resource = "SkiData.Resources.CashDeskServices.Objects.Layout-Area"
                        Exit Select
                    Case GSDControl.CounterTypeEnum.Area
                        resource = "SkiData.Resources.Objects.Area"
                        Exit Select
                    Case GSDControl.CounterTypeEnum.Gate
                        resource = "SkiData.Resources.Objects.GateEntry"
                        Exit Select
                    Case GSDControl.CounterTypeEnum.Checkpoint
                        resource = "SkiData.Resources.Objects.Checkpoint"
                        Exit Select
                    Case GSDControl.CounterTypeEnum.Turnstile
                        ' Access control turnstiles should not be shown in OnLineServices view
                    Case Else
                        'do nothing
                        Exit Select
                End Select
                If Not String.IsNullOrEmpty(resource) Then
                    Dim s As System.IO.Stream = Nothing
                    ' A locked counter gets its 48-pixel base icon combined with a 32-pixel lock
                    ' overlay at the bottom right. The base icon is looked up in
                    ' ResourceAccessorNew first and then in the cash desk services accessor.
                    If counter.IsCurrentlyLocked Then
                        Dim s2 As System.IO.Stream = ResourceAccessorNew.MyInstance.GetResourceStream(resource)
                        If s2 Is Nothing Then
                            s2 = CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetResourceStream(resource)
                        End If
                        If s2 IsNot Nothing Then
                            Using s2
                                Using locked As System.IO.Stream = ResourceAccessorNew.MyInstance.GetResourceStream("SkiData.Resources.Status.Locked")
                                    s = IconGenerator.CombineIcons(s2, StartSize.FortyEight, ContentAlignment.MiddleCenter, locked, StartSize.ThirtyTwo, ContentAlignment.BottomRight)
                                End Using
                            End Using
                        End If
                    Else
                        s = ResourceAccessorNew.MyInstance.GetResourceStream(resource)
                        If s Is Nothing Then
                            s = CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetResourceStream(resource)
                        End If
                    End If

                    If s IsNot Nothing Then
                        Using s
                            ' The stream is rewound because the combined icon stream may be
                            ' positioned at its end. The icon is then read at 24x24 and converted
                            ' to a bitmap for the view.
                            s.Position() = 0

                            Using ic As New Icon(s, 24, 24)
                                oonv.AvailabilityImage = ic.ToBitmap()
                            End Using
                            s.Close()
                        End Using
                    End If
                End If
                lst.Add(key, oonv)
            Next
            ' The array is sized to the list count. With zero counters, the upper bound is -1,
            ' which yields an empty array.
            Dim vRet((lst.Values.Count - 1)) As OnLineServiceShortView
            lst.Values.CopyTo(vRet, 0)
            Return vRet
        End If
    End Function

    ''' <summary>
    ''' These four lists are parallel: index i in each refers to the same server, so entries must
    ''' always be added to all four together.
    ''' </summary>
    Private _servers As List(Of OnLineServiceShortView)
    Private _resourceManagers As List(Of IServerManager)
    Private _connectedImages As List(Of System.Drawing.Image)
    Private _disconnectedImages As List(Of System.Drawing.Image)
    ''' <summary>
    ''' Created only when access control is present. It keeps polling the access control manager for
    ''' the life of the singleton.
    ''' </summary>
    Private _acmTimer As ServerManagerTimer

    ''' <summary>
    '''  Gets the servers connected to the current application.
    ''' </summary>
    ''' <param name="login">
    ''' The <see cref="LoginView">LoginView</see> of the current user.
    ''' </param>
    ''' <returns>
    '''  An array of <seealso cref="OnLineServiceShortView">OnLineService status views</seealso> 
    '''  representing the servers used by a given service configuration.
    ''' </returns>
    Public Overrides Function GetServers(login As LoginView) As OnLineServiceShortView()
        'Make server list one time per application session
        Dim needsInit As Boolean = (_servers Is Nothing)
        ' The list is built from the first caller's login and rights. Every call, even with
        ' another login, refreshes the connection status of that same list.
        If needsInit Then
            ' Runs once per singleton lifetime. Servers allowed by later logins' rights are never
            ' added.
            MakeServerList(login)
        End If
        'Update connection status
        UpdateServerList()
        Return _servers.ToArray

    End Function

    Private Sub MakeServerList(login As LoginView)
        Dim MyServer As IServerManager

        ' Remote sale is always entry 0. Access control, client management and stock follow only
        ' when their conditions hold, so the positions of these three entries vary.
        _servers = New List(Of OnLineServiceShortView)
        _resourceManagers = New List(Of IServerManager)
        _connectedImages = New List(Of Image)
        _disconnectedImages = New List(Of Image)

        MyServer = GGlobal.MyGSale
        _resourceManagers.Add(MyServer)
        ' Both status images are loaded once here, so UpdateServerList only swaps references
        ' instead of reloading resources.
        _connectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.CashDesk-Success", 24, 24))
        _disconnectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.CashDesk-Error", 24, 24))
        _servers.Add(New OnLineServiceShortView("Server-RemoteSale", MyServer.Name, MyServer.Name, Nothing))

        If GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing Then
            ' The manager is given the company code and the localized server name. Its status is
            ' refreshed by the timer started below, not by GetServers.
            MyServer = New AccessControlServerManager(GGBasic.GetCodeFromId(login.CompanyId).Value, _msgServerName)
            _resourceManagers.Add(MyServer)
            _connectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.FreemotionReader-Success", 24, 24))
            _disconnectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.FreemotionReader-Error", 24, 24))
            _servers.Add(New OnLineServiceShortView("Server-AccessControl", MyServer.Name, MyServer.Name, Nothing))

            _acmTimer = New ServerManagerTimer(MyServer)
            _acmTimer.Start()
        End If

        ' B2C online version fo FEMI - there is no GClient in FEMI
        ' but GCRMService.ClientAPI is called which calls GClientNew
        If IsServerNeeded(login.UserId, "SCRMClientManagement") Then
            MyServer = GGlobal.MyGClient
            _resourceManagers.Add(MyServer)
            _connectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.Family-Success", 24, 24))
            _disconnectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.Family-Error", 24, 24))
            _servers.Add(New OnLineServiceShortView("Server-B2C", MyServer.Name, MyServer.Name, Nothing))
        End If

        ' check if GStock is used by current Gateway
        If IsServerNeeded(login.UserId, "SSTK") _
           AndAlso StockFeature.StockHelper.InitStockHelper(login) Then
            ' Because of AndAlso, InitStockHelper runs only for cashiers who hold the SSTK right,
            ' and stock is listed only if that initialization succeeds.
            MyServer = GStock.GGStock.GetServerManager
            _resourceManagers.Add(MyServer)
            _connectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.Stock-Success", 24, 24))
            _disconnectedImages.Add(CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Status.Stock-Error", 24, 24))
            _servers.Add(New OnLineServiceShortView("Server-Stock", MyServer.Name, MyServer.Name, Nothing))
        End If

    End Sub

    Private Sub UpdateServerList()
        ' Reads IsConnected from each manager in list order. For access control this is the cached
        ' value set by the timer, and Name may add a pending count, e.g. "Server, 3 pending
        ' (connected)".
        For i = 0 To _servers.Count - 1
            Dim myConnectionTest As OnLineServiceShortView = _servers(i)
            With myConnectionTest
                If _resourceManagers(i).IsConnected Then
                    .AvailabilityString = String.Format(_resourceManagers(i).Name + " ({0})", _msgServerConnected)
                    .AvailabilityImage = _connectedImages(i)
                Else
                    .AvailabilityString = String.Format(_resourceManagers(i).Name + " ({0})", _msgServerDisconnected)
                    .AvailabilityImage = _disconnectedImages(i)
                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' A user id with no matching cashier yields False, so that server is left out of the list.
    ''' </summary>
    Private Function IsServerNeeded(UserId As String, Right As String) As Boolean
        Dim GCashier As GCashier = GeneralModule.GetGCashier(UserId)
        If GCashier Is Nothing Then
            Return False
        Else
            Return GCashier.Allow(Right)
        End If
    End Function

#End Region 'OnLineService

    ''' <summary>
    '''  Tries to reconnect the remote sale and to Stock connection.
    ''' </summary>
    ''' <param name="login">
    ''' The <see cref="LoginView">LoginView</see> of the current user.
    ''' </param>
    ''' <returns>
    ''' A <seealso cref="ValidationView">ValidationView</seealso> indicating whether 
    ''' or not the reconnection was successful.
    ''' </returns>
    Public Overrides Function ReconnectServerOffLine(login As LoginView) As ValidationView
        ' Reconnects run in order (sale, then client, then SD370) and stop at the first failure. A
        ' server that is already connected leaves success True.
        Dim success As Boolean = True
        If Not GGlobal.MyGSale.IsConnected Then
            success = GGlobal.MyGSale.Reconnect
        End If
        If Not success Then
            Return New ValidationView(False,
                           "Gsale " + FindMessage(LocalizationEnum.EConnectionFailed))
        Else
            If Not GGlobal.MyGClient.IsConnected Then
                success = GGlobal.MyGClient.Reconnect
            End If
            If Not success Then
                Return New ValidationView(False,
                               "GGClient " + FindMessage(LocalizationEnum.EConnectionFailed))
            Else
                ' For SD370, the link is always dropped and rebuilt, even when it was connected,
                ' and the result of ConnectSD370 decides success.
                If GSDControl.GAccessControl.CurrentAccessControlType() = GSDControl.GAccessControl.AccessControlTypeEnum.SD370 Then
                    GGlobal.MyGSD370.DisconnectSD370()
                    success = GGlobal.MyGSD370.ConnectSD370
                End If
                If Not success Then
                    Return New ValidationView(False,
                               "Access control " + FindMessage(LocalizationEnum.EConnectionFailed))
                Else
                    Return New ValidationView(True)
                End If
            End If
        End If
    End Function

#Region "Timers"
    ''' <summary>
    ''' Class for periodic checking of servers' status
    ''' </summary>
    Private Class ServerManagerTimer
        ''' <summary>
        ''' Runs TestConnection(True) on the given manager about once per second, so the manager's
        ''' cached state stays current without blocking GetServers.
        ''' </summary>
        Public Sub New(serverManager As IServerManager)
            _serverManager = serverManager
        End Sub

        Private _serverManager As IServerManager

        ''' <summary>
        ''' Starts timer which tests server connection
        ''' </summary>
        Public Sub Start()
            _timer.Start()
        End Sub

        ''' <summary>
        ''' Interval of 1000 ms. System.Timers.Timer raises Elapsed on a thread-pool thread, not on
        ''' the UI thread.
        ''' </summary>
        Private WithEvents _timer As New System.Timers.Timer(1000)

        Private Sub TimerElapsed(source As Object, e As System.Timers.ElapsedEventArgs) _
           Handles _timer.Elapsed
            ' If the previous test is still running, a tick is skipped rather than starting a
            ' second concurrent test on the same manager.
            Static alreadyRunning As Boolean = False
            If _serverManager IsNot Nothing _
               And Not alreadyRunning Then
                alreadyRunning = True
                _serverManager.TestConnection(True)
                alreadyRunning = False
            End If
        End Sub

        ''' <summary>
        ''' Stops the timer before disposing it so no further Elapsed events start.
        ''' </summary>
        Public Sub Dispose()
            _timer.Stop()
            _timer.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Class for checking Access control server status
    ''' </summary>
    Private Class AccessControlServerManager
        Implements IServerManager

        ''' <summary>
        ''' Starts True, so access control shows as connected until the first real check completes.
        ''' </summary>
        Private _isConnected As Boolean = True
        Private _Name As String
        Private _companyCode As String
        Private _pendingNumber As Integer = 0

        ''' <summary>
        ''' Both intervals count timer ticks rather than seconds; at one tick per second they
        ''' roughly match seconds.
        ''' </summary>
        Const INTERVAL_CHECK_PENDING As Integer = 5
        Const INTERVAL_CHECK_SERVER As Integer = 30

        Public Sub New(CompanyCode As String, Name As String)
            _companyCode = CompanyCode
            _Name = Name
        End Sub

        Public ReadOnly Property IsConnected As Boolean Implements IServerManager.IsConnected
            Get
                Return _isConnected
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IServerManager.Name
            Get
                ' With pending items, the name gains a count and a message that depends on the
                ' access control type, e.g. "Name, 4 <pending photo text>".
                If _pendingNumber = 0 Then
                    Return _Name
                Else
                    Dim ConnectionStatus As String
                    If GSDControl.GAccessControl.CurrentAccessControlType() = GSDControl.GAccessControl.AccessControlTypeEnum.SD370 Then
                        ConnectionStatus = _msgPhotoPending
                    Else
                        ConnectionStatus = _msgPermissionPending
                    End If
                    Return String.Format(_Name + ", {0} {1}", _pendingNumber, ConnectionStatus)
                End If
            End Get
        End Property

        Public Function Reconnect() As Boolean Implements IServerManager.Reconnect
            ' Nothing converts to False for a Boolean, so this manager always reports that
            ' reconnecting did not succeed.
            Return Nothing
        End Function

        Public Function TestConnection(UpdateStatus As Boolean) As Boolean Implements IServerManager.TestConnection
            If GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
                Return False
            End If
            ' SD370 is checked on every call. All other access control types go through the
            ' throttled standard check.
            Select Case GSDControl.GAccessControl.CurrentAccessControlType()
                Case GSDControl.GAccessControl.AccessControlTypeEnum.SD370
                    Return TestConnection_370(UpdateStatus)
                Case Else
                    Return TestConnection_Standard(UpdateStatus)
            End Select
        End Function

        Private Function TestConnection_370(UpdateStatus As Boolean) As Boolean
            ' UpdateStatus is not consulted here, so _isConnected is overwritten on every tick.
            ' The link counts as connected only when photo control is online and the server check
            ' returns True.
            _pendingNumber = GIssuingService.MyInstance.CountPendingPhotoControl
            _isConnected = GIssuingService.MyInstance.IsPhotoControlOnline _
                         AndAlso GSDControl.GAccessControl.CurrentAccessControl.CheckOnlineServer(_companyCode).Value
            Return _isConnected
        End Function

        Private Function TestConnection_Standard(UpdateStatus As Boolean) As Boolean

            ' Static locals keep their values between calls of this manager. Start: 29 becomes 30,
            ' and 30 <= 30 returns the cached value, so the first real check runs on the second
            ' tick. After that, a check runs every 6 ticks while permissions are pending and every
            ' 31 ticks otherwise.
            Static lastPendingCheck As Integer = INTERVAL_CHECK_SERVER - 1
            Static lastOnlineCheck As Integer = INTERVAL_CHECK_SERVER
            Dim retVal As Boolean = False
            lastPendingCheck += 1
            If lastPendingCheck <= lastOnlineCheck Then
                Return _isConnected
            End If

            ' The counter is reset before the check runs, so the next interval is measured from
            ' this check.
            lastPendingCheck = 0
            _pendingNumber = GSDControl.GAccessControl.CurrentAccessControl.CountPendingPermissions(_companyCode)

            ' Pending permissions count as disconnected without asking the server, and they
            ' shorten the interval so the backlog is rechecked sooner.
            If _pendingNumber > 0 Then
                lastOnlineCheck = INTERVAL_CHECK_PENDING
                retVal = False
            Else
                lastOnlineCheck = INTERVAL_CHECK_SERVER
                retVal = GSDControl.GAccessControl.CurrentAccessControl.CheckOnlineServer(_companyCode).Value
            End If

            ' When UpdateStatus is False, the fresh result is returned but the cached state that
            ' IsConnected reports is left unchanged.
            If UpdateStatus Then
                _isConnected = retVal
            End If
            Return retVal
        End Function

    End Class
#End Region
End Class
