' Stand-in for the maker's GSDControl library: the access-control system as the cash desk sees it.
' A plain stand-in of the server that commands the gates: it keeps the cards (data carriers), their
' permissions, blocks, counters and rides in memory and in the store "GSDControl" (committed on each
' write, read again at Init), and answers reads, blocks, ride history, cancellations and the
' refund, reload and pay-later checks from them. A read is an id given as input: no hardware.
Imports System.Collections.Generic
Imports System.Globalization
Imports GDevice.GDeclaration

Namespace GSDControl

    Public Class GSDGlobal
        Private Shared ReadOnly _ggsdc As New GGSDControl
        Private Shared ReadOnly _ggsd370 As New GGSD370

        Public ReadOnly Property GGSDC As GGSDControl
            Get
                Return _ggsdc
            End Get
        End Property

        Public ReadOnly Property GGSD370 As GGSD370
            Get
                Return _ggsd370
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The access-control system of the cash desk: its settings ([GSDControl] of the settings file)
    ''' and the store of what it was given.
    ''' </summary>
    Public Class GGSDControl
        Friend Const StoreName As String = "GSDControl"
        Private _initialized As Boolean

        Public Property WebServerName As String = ""
        Public Property MoreInfoPhotoControl As String = ""
        Friend Property AccessControlType As GAccessControl.AccessControlTypeEnum = GAccessControl.AccessControlTypeEnum.Unknown
        Friend Property EncodingMode As GAccessControl.EncodingModeEnum
        Friend ReadOnly Property Features As New List(Of GAccessControl.AccessControlFeaturesEnum)
        ''' <summary>
        ''' Whether the server answers: [GSDControl] Online, changed by disconnecting and reconnecting.
        ''' </summary>
        Friend Property Online As Boolean = True

        ''' <summary>
        ''' Reads the settings and the store. [GSDControl] AccessControlType names the system (an
        ''' AccessControlTypeEnum name, Reader when unset; None for no access control).
        ''' </summary>
        Public Function Init() As Boolean
            Dim gb = New GBasic.GBGlobal().GB
            Try
                GBasic.GStore.Open(StoreName)
                WebServerName = gb.Setting("GSDControl", "WebServerName", "")
                MoreInfoPhotoControl = gb.Setting("GSDControl", "MoreInfoPhotoControl", "")
                Online = GBasic.GStore.FromText(gb.Setting("GSDControl", "Online", "true"), GetType(Boolean))
                Dim typeName = gb.Setting("GSDControl", "AccessControlType", "Reader")
                AccessControlType = GAccessControl.AccessControlTypeEnum.Unknown
                If Not typeName.Equals("None", StringComparison.OrdinalIgnoreCase) Then
                    AccessControlType = [Enum].Parse(GetType(GAccessControl.AccessControlTypeEnum), typeName, True)
                End If
                Dim defaultMode = If(AccessControlType = GAccessControl.AccessControlTypeEnum.BarCode, "BarCode", "DataCarrier")
                EncodingMode = [Enum].Parse(GetType(GAccessControl.EncodingModeEnum), gb.Setting("GSDControl", "EncodingMode", defaultMode), True)
                Features.Clear()
                Dim names = gb.Setting("GSDControl", "Features", String.Join(",", [Enum].GetNames(GetType(GAccessControl.AccessControlFeaturesEnum))))
                For Each name In names.Split(","c)
                    If name.Trim() <> "" Then Features.Add([Enum].Parse(GetType(GAccessControl.AccessControlFeaturesEnum), name.Trim(), True))
                Next
                _initialized = True
                Return True
            Catch ex As Exception
                gb.Error.InitWithException(ex, "GGSDControl", "Init")
                Return False
            End Try
        End Function

        Friend Sub EnsureInit()
            If Not _initialized Then Init()
        End Sub

        ''' <summary>
        ''' Splits a data carrier id "chip type-serial number": True when the chip type is a number
        ''' and the serial number is not empty.
        ''' </summary>
        Public Shared Function CheckSerialNumber(ByVal id As String, ByRef firstPart As String, ByRef secondPart As String, ByRef numberPart As Integer) As Boolean
            Dim cut = If(id, "").IndexOf("-"c)
            If cut < 0 Then Return False
            firstPart = id.Substring(0, cut)
            secondPart = id.Substring(cut + 1)
            Return Integer.TryParse(firstPart, NumberStyles.Integer, CultureInfo.InvariantCulture, numberPart) AndAlso secondPart.Trim() <> ""
        End Function

        ''' <summary>
        ''' The address of the ride history page of the web server for a card ("*" for every
        ''' permission) between two dates (yyyy-MM-dd).
        ''' </summary>
        Public Function MakeReqWebRideHistory(ByVal dataCarrierId As String, ByVal ticketNumber As String, ByVal location As String, ByVal startDate As String, ByVal endDate As String) As String
            Return String.Format("http://{0}/RideHistory?DataCarrier={1}&Permission={2}&Location={3}&StartDate={4}&EndDate={5}",
                                 WebServerName, Uri.EscapeDataString(If(dataCarrierId, "")), Uri.EscapeDataString(If(ticketNumber, "")),
                                 Uri.EscapeDataString(If(location, "")), startDate, endDate)
        End Function

        ''' <summary>
        ''' Takes a permission the cash desk issued or encoded (the encoder of the devices hands it
        ''' over): the card is added when the system does not know it, the permission gets an id (its
        ''' UPID) when it has none, and stays pending while the server is offline.
        ''' </summary>
        Public Function AddPermission(ByVal permission As PermissionView) As Boolean
            EnsureInit()
            Try
                If permission.DataCarrierId IsNot Nothing Then
                    If GDataCarrier.Find(permission.DataCarrierId.SerialNumber) Is Nothing Then
                        Dim carrier As New GDataCarrier With {.ChipType = permission.DataCarrierId.ChipType, .SerialNumber = permission.DataCarrierId.SerialNumber}
                        carrier.Save(True)
                    End If
                End If
                If permission.Id = "" Then permission.Id = New GBasic.GBGlobal().GB.InternalRef().ToString("0", CultureInfo.InvariantCulture)
                permission.Pending = Not Online
                Return permission.Save(True)
            Catch ex As Exception
                Call New GBasic.GBGlobal().GB.Error.InitWithException(ex, "GGSDControl", "AddPermission")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Recycles a card (the encoder of the devices hands it over): its permissions, or only the
        ''' given one, are removed and the card loses its owner. Rides stay.
        ''' </summary>
        Public Function RecycleDataCarrier(ByVal dataCarrierId As DataCarrierIdView, Optional ByVal permissionId As String = "") As Boolean
            EnsureInit()
            For Each permission In PermissionView.FindAll(dataCarrierId.SerialNumber)
                If permissionId = "" OrElse permission.Id = permissionId Then permission.Remove()
            Next
            Dim carrier = GDataCarrier.Find(dataCarrierId.SerialNumber)
            If carrier IsNot Nothing AndAlso permissionId = "" Then
                carrier.ClientCode = ""
                carrier.ContractCode = ""
                carrier.Save(False)
            End If
            GBasic.GStore.Get(StoreName).Commit()
            Return True
        End Function

        ''' <summary>
        ''' What a read of the card with the given id ("chip type-serial number") gives: its
        ''' permissions (blank for a card the system does not know yet) and its owner.
        ''' </summary>
        Friend Function ReadPermissions(ByVal id As String) As IReaderPermission.ReadPermissionData
            EnsureInit()
            Dim first As String = "", second As String = "", number As Integer
            If Not CheckSerialNumber(id, first, second, number) Then
                Return New IReaderPermission.ReadPermissionData With {.ErrorStatus = "Unknown data carrier " & id}
            End If
            Dim carrierId As New DataCarrierIdView(id)
            Dim permissions = PermissionView.FindAll(carrierId.SerialNumber)
            Dim rides = GRideView.FindAll(carrierId.SerialNumber)
            For Each permission In permissions
                permission.DataCarrierId = carrierId
                For Each ride In rides
                    If ride.PermissionId = permission.Id AndAlso ride.RideDate > permission.LastUseDate Then permission.LastUseDate = ride.RideDate
                Next
            Next
            Dim result As New IReaderPermission.ReadPermissionData(carrierId, permissions.ToArray())
            Dim carrier = GDataCarrier.Find(carrierId.SerialNumber)
            If carrier IsNot Nothing AndAlso carrier.ClientCode <> "" Then
                result.PersoClient = New IReaderPermission.ReadPermissionData.PersoClientView With {
                    .ClientCode = carrier.ClientCode, .CardType = carrier.CardType, .ContractCode = carrier.ContractCode}
            End If
            Return result
        End Function

        ''' <summary>
        ''' Sends what waited for the server: the pending permissions are no longer pending.
        ''' </summary>
        Friend Sub SendPending()
            For Each permission In PermissionView.FindPending("")
                permission.Pending = False
                permission.Save(False)
            Next
            GBasic.GStore.Get(StoreName).Commit()
        End Sub
    End Class

    ''' <summary>
    ''' The connection to the 370 server.
    ''' </summary>
    Public Class GGSD370
        Public Function ConnectSD370() As Boolean
            Dim gsdc = New GSDGlobal().GGSDC
            gsdc.EnsureInit()
            Dim gb = New GBasic.GBGlobal().GB
            If Not GBasic.GStore.FromText(gb.Setting("GSDControl", "Online", "true"), GetType(Boolean)) Then
                gb.Error.InitWithString("The access control server does not answer", GBasic.GDeclaration.EErrorLevel.error, "GGSD370", "ConnectSD370", "")
                Return False
            End If
            gsdc.Online = True
            gsdc.SendPending()
            Return True
        End Function

        Public Sub DisconnectSD370()
            Dim gsdc = New GSDGlobal().GGSDC
            gsdc.Online = False
        End Sub
    End Class

    ''' <summary>
    ''' The access-control database of the cash desk.
    ''' </summary>
    Public Class GSDControl
        Private Shared ReadOnly _myInstance As New GSDControl

        Public Shared ReadOnly Property MyInstance As GSDControl
            Get
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Writes what the store holds and releases it at logout.
        ''' </summary>
        Public Function UnLockDatabase() As Boolean
            Try
                GBasic.GStore.Get(GGSDControl.StoreName).Commit()
                Return True
            Catch ex As Exception
                Call New GBasic.GBGlobal().GB.Error.InitWithException(ex, "GSDControl", "UnLockDatabase")
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Holds the answer to a command (GSDControl.ValidationView). It is nested in a module so that
    ''' an unqualified ValidationView in a file that also imports the host's contracts still means
    ''' the host's one: VB looks into modules only when no imported namespace has the type.
    ''' </summary>
    Public Module GSDControlViews
        Public Class ValidationView
            Public Property Value As Boolean
            Public Property ErrorMessage As String = ""

            Public Sub New(ByVal value As Boolean, Optional ByVal errorMessage As String = "")
                Me.Value = value
                Me.ErrorMessage = If(errorMessage, "")
            End Sub
        End Class
    End Module

    ''' <summary>
    ''' A card id: its chip type and serial number, written "chip type number-serial number".
    ''' </summary>
    Public Class DataCarrierIdView
        Public Property ChipType As EChipType = EChipType.Unknown
        Public Property SerialNumber As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal chipType As EChipType, ByVal serialNumber As String)
            Me.ChipType = chipType
            Me.SerialNumber = If(serialNumber, "")
        End Sub

        ''' <summary>
        ''' From "chip type-serial number"; an id without a chip type is a serial number of an
        ''' unknown chip.
        ''' </summary>
        Public Sub New(ByVal id As String)
            Dim first As String = "", second As String = "", number As Integer
            If GGSDControl.CheckSerialNumber(id, first, second, number) Then
                ChipType = number
                SerialNumber = second
            Else
                SerialNumber = If(id, "")
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return CInt(ChipType).ToString(CultureInfo.InvariantCulture) & "-" & SerialNumber
        End Function
    End Class

    ''' <summary>
    ''' A reader of cards (a class, as the callers import it). It reads the id it is given.
    ''' </summary>
    Public MustInherit Class IReaderPermission
        ''' <summary>
        ''' The id on the reader (a data carrier id or a barcode); Nothing when there is no card.
        ''' </summary>
        Public MustOverride Function ReadDataCarrierId(ByVal source As EPaperSource) As String
        Public MustOverride Sub EndReadPermission(ByVal source As EPaperSource)

        Public Class ReadPermissionData
            Public Property ReadedOk As Boolean
            Public Property ErrorStatus As String = ""
            Public Property DataCarrierId As DataCarrierIdView
            Public Property Permissions As PermissionView()
            Public Property PersoClient As PersoClientView

            Public Class PersoClientView
                Public Property ClientCode As String = ""
                Public Property CardType As GData.GDeclaration.ECardType
                Public Property ContractCode As String = ""
            End Class

            Public Sub New()
            End Sub

            Public Sub New(ByVal dataCarrierId As DataCarrierIdView, ByVal permissions As PermissionView())
                Me.DataCarrierId = dataCarrierId
                Me.Permissions = permissions
                ReadedOk = True
            End Sub

            Public ReadOnly Property SerialNumberAndChipId As String
                Get
                    Return If(DataCarrierId Is Nothing, "", DataCarrierId.ToString())
                End Get
            End Property

            Public ReadOnly Property SerialNumber As String
                Get
                    Return If(DataCarrierId Is Nothing, "", DataCarrierId.SerialNumber)
                End Get
            End Property

            Public ReadOnly Property ChipId As EChipType
                Get
                    Return If(DataCarrierId Is Nothing, EChipType.Unknown, DataCarrierId.ChipType)
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' A card the system knows (table GDataCarrier): its owner and its block.
    ''' </summary>
    Friend Class GDataCarrier
        Inherits GBasic.GRecord
        Public ChipType As EChipType = EChipType.Unknown
        Public SerialNumber As String = ""
        Public BarCode As String = ""
        Public Status As DataCarrierStatusEnum = DataCarrierStatusEnum.OK
        Public BlockStart As Date
        Public BlockEnd As Date
        Public BlockingMessage As String = ""
        Public ClientCode As String = ""
        Public CardType As GData.GDeclaration.ECardType
        Public ContractCode As String = ""

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGSDControl.StoreName
            End Get
        End Property

        Friend Shared Function Find(ByVal serialNumber As String) As GDataCarrier
            Dim carrier As New GDataCarrier
            Return If(carrier.StoreRows("SerialNumber", serialNumber).Count > 0 AndAlso carrier.StoreFind("SerialNumber", serialNumber), carrier, Nothing)
        End Function

        Friend Shared Function FindBarCode(ByVal barCode As String) As GDataCarrier
            Dim carrier As New GDataCarrier
            Return If(carrier.StoreRows("BarCode", barCode).Count > 0 AndAlso carrier.StoreFind("BarCode", barCode), carrier, Nothing)
        End Function

        Friend Function Save(ByVal commit As Boolean) As Boolean
            Return If(IsStored, StoreUpdate(commit), StoreAdd(commit))
        End Function

        ''' <summary>
        ''' The status now: a block whose period is over, or not begun, leaves the card OK.
        ''' </summary>
        Friend Function CurrentStatus() As DataCarrierStatusEnum
            If Status <> DataCarrierStatusEnum.OK AndAlso
               ((BlockEnd <> Date.MinValue AndAlso BlockEnd < Now) OrElse BlockStart > Now) Then Return DataCarrierStatusEnum.OK
            Return Status
        End Function
    End Class

    ''' <summary>
    ''' A permission on a card (table PermissionView): what was sold, its validity, use and block.
    ''' </summary>
    Public Class PermissionView
        Inherits GBasic.GRecord

        Public Class MoreInfoProperty
            Inherits GBasic.GRecord
            Public Property PermissionId As String = ""
            Public Property CompanyCode As String = ""
            Public Property Code As String = ""
            Public Property Value As String = ""

            Protected Overrides ReadOnly Property StoreName As String
                Get
                    Return GGSDControl.StoreName
                End Get
            End Property

            Friend Function FindAll(ByVal permissionId As String) As List(Of MoreInfoProperty)
                Return StoreFindAll(Of MoreInfoProperty)("PermissionId", permissionId)
            End Function
        End Class

        Public Class DisplayProperty
            Inherits GBasic.GRecord
            Public Property PermissionId As String = ""
            Public Property Name As String = ""
            Public Property Value As String = ""

            Protected Overrides ReadOnly Property StoreName As String
                Get
                    Return GGSDControl.StoreName
                End Get
            End Property

            Friend Function FindAll(ByVal permissionId As String) As List(Of DisplayProperty)
                Return StoreFindAll(Of DisplayProperty)("PermissionId", permissionId)
            End Function
        End Class

        Public Enum StatusCodeEnum
            None = 0
            LimitedUsagePermission = 1
        End Enum

        Public Sub New()
        End Sub

        Public Sub New(ByVal dataCarrierId As DataCarrierIdView)
            Me.DataCarrierId = dataCarrierId
        End Sub

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGSDControl.StoreName
            End Get
        End Property

        ''' <summary>
        ''' The unique permission id (UPID).
        ''' </summary>
        Public Property Id As String = ""
        Public Property CompanyCode As String = ""
        Public Property Label As String = ""
        Public Property TicketCompanyCode As String = ""
        Public Property TicketCode As String = ""
        Public Property TicketUsage As Short
        Public Property PriceGroupCompanyCode As String = ""
        Public Property PriceGroupCode As String = ""
        Public Property B2BCustomerCompanyCode As String = ""
        Public Property B2BCustomerCode As String = ""
        Public Property B2CCustomerCompanyCode As String = ""
        Public Property B2CCustomerCode As String = ""
        Public Property StartValididityDate As Date
        Public Property EndValidityDate As Date
        Public Property IsValidityDateAndHour As Boolean
        Public Property IsDeposit As Boolean
        Public Property TicketPrice As Double
        Public Property RemainingCredit As Integer
        Public Property TicketNumber As Integer
        Public Property LastUseDate As Date
        Public Property Voucher As String = ""
        ''' <summary>
        ''' The access control's own number of the permission.
        ''' </summary>
        Public Property AccessControlPermId As String = ""
        Public Property TicketingPermId As String = ""
        Public Property CashDeskCode As String = ""
        Public Property IssuerG7CompanyCode As String = ""
        Public Property IssuerCompanyLabel As String = ""
        Public Property IssuerControlId As Integer
        Public Property DomainLabel As String = ""
        Public Property InfoDetail As String = ""
        Public Property IsCanceled As Boolean
        Public Property Blocked As Boolean
        Public Property BlockStart As Date
        Public Property BlockEnd As Date
        Public Property BlockingMessage As String = ""
        ''' <summary>
        ''' Written while the server was offline and not sent yet.
        ''' </summary>
        Public Property Pending As Boolean
        Public Property StatusCode As StatusCodeEnum
        Public Property StatusMsg As String = ""
        ''' <summary>
        ''' The card it is on. Stored as its serial number (column SerialNumber).
        ''' </summary>
        Public Property DataCarrierId As DataCarrierIdView

        Public Property SerialNumber As String
            Get
                Return If(DataCarrierId Is Nothing, "", DataCarrierId.SerialNumber)
            End Get
            Set(ByVal value As String)
                If DataCarrierId Is Nothing Then DataCarrierId = New DataCarrierIdView
                DataCarrierId.SerialNumber = If(value, "")
            End Set
        End Property

        Public Overridable ReadOnly Property AccessControlType As GAccessControl.AccessControlTypeEnum
            Get
                Return GAccessControl.CurrentAccessControlType
            End Get
        End Property

        Public Overridable ReadOnly Property TicketPermissionType As GData.GDeclaration.ETicketPermissionType
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsBlocked As Boolean
            Get
                Return Blocked AndAlso BlockStart <= Now AndAlso (BlockEnd = Date.MinValue OrElse BlockEnd >= Now)
            End Get
        End Property

        Public ReadOnly Property IsKnownStartValididityDate As Boolean
            Get
                Return StartValididityDate <> Date.MinValue
            End Get
        End Property

        Public ReadOnly Property IsKnownB2BCustomer As Boolean
            Get
                Return B2BCustomerCode <> ""
            End Get
        End Property

        Public ReadOnly Property IsKnownB2CCustomer As Boolean
            Get
                Return B2CCustomerCode <> ""
            End Get
        End Property

        ''' <summary>
        ''' The price is known for what a cash desk sold, or when it was given.
        ''' </summary>
        Public ReadOnly Property IsKnownTicketPrice As Boolean
            Get
                Return CashDeskCode <> "" OrElse TicketPrice <> 0
            End Get
        End Property

        Public ReadOnly Property IsAlreadyUsed As Boolean
            Get
                Return LastUseDate <> Date.MinValue
            End Get
        End Property

        Public ReadOnly Property IsCapableLastUse As Boolean
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property IsExpired As Boolean
            Get
                Return EndValidityDate <> Date.MinValue AndAlso If(IsValidityDateAndHour, EndValidityDate, EndValidityDate.Date.AddDays(1)) <= Now
            End Get
        End Property

        Public Overridable Function IsCancelable() As Boolean
            Return Not IsCanceled AndAlso Not IsAlreadyUsed AndAlso Not IsExpired
        End Function

        Public Overridable Function IsRefundable() As Boolean
            Return Not IsCanceled AndAlso Not IsExpired AndAlso (RemainingCredit > 0 OrElse Not IsAlreadyUsed)
        End Function

        Public Overridable Function IsReloadable() As Boolean
            Return Not IsCanceled AndAlso Not IsBlocked
        End Function

        Public Overridable Function IsPaylaterAble() As Boolean
            Return Not IsCanceled AndAlso RemainingCredit < 0
        End Function

        ''' <summary>
        ''' A cancelled or expired permission may be removed from the card.
        ''' </summary>
        Public Function IsDeleteable() As Boolean
            Return IsCanceled OrElse IsExpired
        End Function

        ''' <summary>
        ''' The products that reload this permission: those of the reload group of its product.
        ''' </summary>
        Public Overridable Function FindReloadTickets(ByVal CompanyCode As String, ByVal CashDeskModelCode As String, ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup, ByVal B2BCustomer As GData.GContractCustomer) As GBasic.GItemList
            Dim result As New GBasic.GItemList
            Dim product = GProductView.Find(TicketCompanyCode, TicketCode, TicketUsage)
            If product Is Nothing OrElse product.ReloadGroup = "" Then Return result
            For Each reload In GProductView.FindReloadGroup(product.ReloadGroup)
                result.Add(New GBasic.GItem With {.Code = reload.TicketCode, .Suffix = reload.TicketUsage.ToString(CultureInfo.InvariantCulture)})
            Next
            Return result
        End Function

        ''' <summary>
        ''' What paying the overdrawn units later costs: the pay-later product of the permission's
        ''' product, for as many units as the credit is below zero.
        ''' </summary>
        Public Overridable Function FindPaylaterData(ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup) As PaylaterView
            Dim product = GProductView.Find(TicketCompanyCode, TicketCode, TicketUsage)
            If product Is Nothing OrElse product.PaylaterTicketCode = "" OrElse RemainingCredit >= 0 Then Return Nothing
            Dim usage As New GBasic.GTicketCodeUsage(product.PaylaterTicketUsage.ToString(CultureInfo.InvariantCulture), product.PaylaterTicketCode)
            usage.CompanyCode = TicketCompanyCode
            Return New PaylaterView With {.TicketCodeUsage = usage, .PermissionNumberOfUnits = -RemainingCredit, .Amount = product.PaylaterUnitPrice}
        End Function

        Public Overridable Function GetDisplayProperties() As DisplayProperty()
            Return New DisplayProperty().FindAll(Id).ToArray()
        End Function

        Public Overridable Function GetMoreInfoProperties() As MoreInfoProperty()
            Return New MoreInfoProperty().FindAll(Id).ToArray()
        End Function

        ''' <summary>
        ''' Puts the permission's ids on the ticket data the encoder writes, so the encoding reloads
        ''' this permission.
        ''' </summary>
        Public Sub UpdateRTicket(ByVal rticket As GDevice.GRTicketCode)
            Dim ticket As Object = rticket
            ticket.PermissionUPID = Id
            ticket.PermissionSerialNumber = AccessControlPermId
        End Sub

        ''' <summary>
        ''' A permission as text (a card answer's raw data): its id.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Id
        End Function

        Friend Shared Function FindAll(ByVal serialNumber As String) As List(Of PermissionView)
            Return New PermissionView().StoreFindAll(Of PermissionView)("SerialNumber", serialNumber)
        End Function

        Friend Shared Function FindPending(ByVal companyCode As String) As List(Of PermissionView)
            Dim result = New PermissionView().StoreFindAll(Of PermissionView)()
            result.RemoveAll(Function(p) Not p.Pending OrElse (companyCode <> "" AndAlso p.CompanyCode <> companyCode))
            Return result
        End Function

        ''' <summary>
        ''' The stored permission with the view's id (and card, when the view has one).
        ''' </summary>
        Friend Shared Function FindStored(ByVal id As String, ByVal serialNumber As String) As PermissionView
            Dim stored As New PermissionView
            Dim found = If(serialNumber = "", stored.StoreRows("Id", id).Count > 0 AndAlso stored.StoreFind("Id", id),
                           stored.StoreRows("Id", id, "SerialNumber", serialNumber).Count > 0 AndAlso stored.StoreFind("Id", id, "SerialNumber", serialNumber))
            Return If(found, stored, Nothing)
        End Function

        Friend Function Save(ByVal commit As Boolean) As Boolean
            Return If(IsStored, StoreUpdate(commit), StoreAdd(commit))
        End Function

        Friend Sub Remove()
            StoreDelete(False)
        End Sub
    End Class

    Public Class GPermissionCollection
        Inherits List(Of PermissionView)
    End Class

    Public Class PaylaterView
        Public Property TicketCodeUsage As GBasic.GTicketCodeUsage
        Public Property PermissionNumberOfUnits As Integer
        ''' <summary>
        ''' The price of one unit.
        ''' </summary>
        Public Property Amount As Decimal
    End Class

    Public Enum CounterTypeEnum
        All = 0
        Venue = 1
        Layout = 2
        Area = 3
        Gate = 4
        Checkpoint = 5
        Turnstile = 6
    End Enum

    ''' <summary>
    ''' An occupancy counter of a venue, area or gate (table CounterView).
    ''' </summary>
    Public Class CounterView
        Inherits GBasic.GRecord
        Public Property CompanyCode As String = ""
        Public Property Id As String = ""
        Public Property Name As String = ""
        Public Property Type As CounterTypeEnum
        Public Property Entries As Integer
        Public Property Exits As Integer
        Public Property UpperLimit As Integer
        Public Property IsCurrentlyLocked As Boolean

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGSDControl.StoreName
            End Get
        End Property

        Friend Shared Function FindAll(ByVal companyCode As String) As List(Of CounterView)
            Return New CounterView().StoreFindAll(Of CounterView)("CompanyCode", companyCode)
        End Function
    End Class

    Public Enum DataCarrierStatusEnum
        OK = 0
        None = 1
        Blocked = 2
        BlockedApplication = 3
        IsPrintedBlocked = 4
        Incomplete = 5
    End Enum

    Public Class GRideFilter
        ''' <summary>
        ''' The card's id ("chip type-serial number").
        ''' </summary>
        Public Property CardSerialNumber As String = ""
        Public Property PermissionId As String = ""
        Public Property PermissionSerialNumber As String = ""
        Public Property TicketCompanyCode As String = ""
        Public Property TicketCode As String = ""
        Public Property Usage As Short
    End Class

    ''' <summary>
    ''' A use of a card at a gate (table GRideView).
    ''' </summary>
    Public Class GRideView
        Inherits GBasic.GRecord
        Public Property SerialNumber As String = ""
        Public Property PermissionId As String = ""
        Public Property RideDate As Date
        Public Property Location As String = ""
        Public Property Operation As String = ""
        Public Property DebitCredit As String = ""
        Public Property Remaining As String = ""
        Public Property ErrorStatus As String = ""

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGSDControl.StoreName
            End Get
        End Property

        Friend Shared Function FindAll(ByVal serialNumber As String) As List(Of GRideView)
            Return New GRideView().StoreFindAll(Of GRideView)("SerialNumber", serialNumber)
        End Function
    End Class

    Public Class GCollectionGRideView
        Inherits List(Of GRideView)
    End Class

    ''' <summary>
    ''' A product as the access control knows it (table GProductView): its duration, whether it
    ''' may be a deposit, whether the gates control it, its reload group and pay-later product.
    ''' </summary>
    Public Class GProductView
        Inherits GBasic.GRecord
        Public Property CompanyCode As String = ""
        Public Property TicketCode As String = ""
        Public Property TicketUsage As Short
        Public Property Duration As Integer
        Public Property IsDeposit As Boolean
        Public Property NotControlled As Boolean
        Public Property ReloadGroup As String = ""
        Public Property PaylaterTicketCode As String = ""
        Public Property PaylaterTicketUsage As Short
        Public Property PaylaterUnitPrice As Decimal

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGSDControl.StoreName
            End Get
        End Property

        Friend Shared Function Find(ByVal companyCode As String, ByVal ticketCode As String, ByVal usage As Short) As GProductView
            Dim product As New GProductView
            Dim criteria = New Object() {"CompanyCode", companyCode, "TicketCode", ticketCode, "TicketUsage", usage}
            Return If(product.StoreRows(criteria).Count > 0 AndAlso product.StoreFind(criteria), product, Nothing)
        End Function

        ''' <summary>
        ''' The product of a filter's ticket and usage.
        ''' </summary>
        Friend Shared Function Find(ByVal filter As GProductFilter) As GProductView
            If filter Is Nothing OrElse filter.Ticket Is Nothing Then Return Nothing
            Dim ticket As Object = filter.Ticket
            Return Find(ticket.CompanyCode.Value, ticket.Code.Value, filter.TicketUsage)
        End Function

        Friend Shared Function FindReloadGroup(ByVal reloadGroup As String) As List(Of GProductView)
            Return New GProductView().StoreFindAll(Of GProductView)("ReloadGroup", reloadGroup)
        End Function
    End Class

    Public Class GProductFilter
        Public Property Ticket As GData.GTicket
        Public Property TicketUsage As Short
        Public Property PriceGroup As GData.GPriceGroup
        Public Property ContractCustomer As GData.GContractCustomer
    End Class

    ''' <summary>
    ''' The access-control system in use, and the commands the cash desk gives it.
    ''' </summary>
    Public Class GAccessControl

        ''' <summary>
        ''' The features the system offers, listed in [GSDControl] Features (all when unset).
        ''' </summary>
        Public Enum AccessControlFeaturesEnum
            GAC_Blocking = 0
            GAC_CheckPermissionBlockEvent = 1
            ReloadingByCard = 2
            BLClientCode = 3
            BLUpid = 4
            GifGiftAttributeByCard = 5
            ModifyOrderVoucherEndDate = 6
        End Enum

        Public Enum AccessControlTypeEnum
            Unknown = 0
            Reader = 1
            SD370 = 2
            BarCode = 3
            MagneticStripe = 4
            eGACAutoCashDesk = 5
        End Enum

        Public Enum EncodingModeEnum
            DataCarrier = 0
            BarCode = 1
        End Enum

        Private Shared ReadOnly _current As New GAccessControl

        Private Shared ReadOnly Property Settings As GGSDControl
            Get
                Dim gsdc = New GSDGlobal().GGSDC
                gsdc.EnsureInit()
                Return gsdc
            End Get
        End Property

        ''' <summary>
        ''' The system in use; Nothing when the cash desk has none ([GSDControl] AccessControlType=None).
        ''' </summary>
        Public Shared ReadOnly Property CurrentAccessControl As GAccessControl
            Get
                Return If(Settings.AccessControlType = AccessControlTypeEnum.Unknown, Nothing, _current)
            End Get
        End Property

        Public Shared ReadOnly Property CurrentAccessControlType As AccessControlTypeEnum
            Get
                Return Settings.AccessControlType
            End Get
        End Property

        ''' <summary>
        ''' Whether the gates control a product: all do but those marked NotControlled.
        ''' </summary>
        Public Shared Function IsTicketControlled(ByVal ticketCodeUsage As GBasic.GTicketCodeUsage) As Boolean
            Dim usage As Short
            Short.TryParse(ticketCodeUsage.Usage, usage)
            Dim product = GProductView.Find(ticketCodeUsage.CompanyCode, ticketCodeUsage.Code, usage)
            Return product Is Nothing OrElse Not product.NotControlled
        End Function

        ''' <summary>
        ''' The card of a barcode (or of a serial number typed without its chip type); Nothing when
        ''' no card has it.
        ''' </summary>
        Public Shared Sub ReadPermissionsBarCode(ByVal companyId As String, ByVal barCode As String, ByRef dataCarrierId As DataCarrierIdView)
            Dim carrier = If(GDataCarrier.FindBarCode(barCode), GDataCarrier.Find(barCode))
            dataCarrierId = If(carrier Is Nothing, Nothing, New DataCarrierIdView(carrier.ChipType, carrier.SerialNumber))
        End Sub

        Public ReadOnly Property EncodingMode As EncodingModeEnum
            Get
                Return Settings.EncodingMode
            End Get
        End Property

        Public Function IsAccessControlFeatureSupported(ByVal feature As AccessControlFeaturesEnum) As Boolean
            Return Settings.Features.Contains(feature)
        End Function

        Public Function CheckOnlineServer(ByVal companyCode As String) As ValidationView
            Return New ValidationView(Settings.Online, If(Settings.Online, "", "The access control server does not answer"))
        End Function

        Public Function CountPendingPermissions(ByVal companyCode As String) As Integer
            Return PermissionView.FindPending(GBasic.GGBasic.GetCodeFromId(companyCode).Value).Count
        End Function

        Public Function GetCounters(ByVal companyId As String, ByVal type As CounterTypeEnum) As CounterView()
            Dim counters = CounterView.FindAll(GBasic.GGBasic.GetCodeFromId(companyId).Value)
            If type <> CounterTypeEnum.All Then counters.RemoveAll(Function(c) c.Type <> type)
            Return counters.ToArray()
        End Function

        ''' <summary>
        ''' The rides of a card (of one permission when the filter names it) between two days;
        ''' Nothing while the server does not answer.
        ''' </summary>
        Public Function GetRideHistory(ByVal companyId As String, ByVal beginDate As Date, ByVal endDate As Date, ByVal filter As GRideFilter, ByVal withErrors As Boolean) As GCollectionGRideView
            If Not Settings.Online Then Return Nothing
            Dim result As New GCollectionGRideView
            For Each ride In GRideView.FindAll(New DataCarrierIdView(filter.CardSerialNumber).SerialNumber)
                If (filter.PermissionId = "" OrElse ride.PermissionId = filter.PermissionId) AndAlso
                   ride.RideDate >= beginDate.Date AndAlso ride.RideDate < endDate.Date.AddDays(1) AndAlso
                   (withErrors OrElse ride.ErrorStatus = "") Then result.Add(ride)
            Next
            result.Sort(Function(a, b) a.RideDate.CompareTo(b.RideDate))
            Return result
        End Function

        Public Function GetAccessControlProduct(ByVal filter As GProductFilter) As GProductView
            Return GProductView.Find(filter)
        End Function

        ''' <summary>
        ''' Whether a product may be sold as a deposit: yes unless its access-control product says no.
        ''' </summary>
        Public Function IsProductDeposit(ByVal filter As GProductFilter) As Boolean
            Dim product = GProductView.Find(filter)
            Return product Is Nothing OrElse product.IsDeposit
        End Function

        Public Function IsDataCarrierBlocked(ByVal companyId As String, ByVal dataCarrierId As DataCarrierIdView) As DataCarrierStatusEnum
            Dim carrier = GDataCarrier.Find(dataCarrierId.SerialNumber)
            Return If(carrier Is Nothing, DataCarrierStatusEnum.OK, carrier.CurrentStatus())
        End Function

        Public Function GetBlockingMessage(ByVal companyId As String, ByVal dataCarrierId As DataCarrierIdView) As String
            Dim carrier = GDataCarrier.Find(dataCarrierId.SerialNumber)
            Return If(carrier Is Nothing OrElse carrier.CurrentStatus() = DataCarrierStatusEnum.OK, "", carrier.BlockingMessage)
        End Function

        Public Function BlockDataCarrier(ByVal companyId As String, ByVal dataCarrierId As DataCarrierIdView, ByVal start As Date, ByVal [end] As Date, ByVal message As String) As ValidationView
            Dim carrier = GDataCarrier.Find(dataCarrierId.SerialNumber)
            If carrier Is Nothing Then carrier = New GDataCarrier With {.ChipType = dataCarrierId.ChipType, .SerialNumber = dataCarrierId.SerialNumber}
            carrier.Status = DataCarrierStatusEnum.Blocked
            carrier.BlockStart = start
            carrier.BlockEnd = [end]
            carrier.BlockingMessage = If(message, "")
            Return Saved(carrier.Save(True))
        End Function

        Public Function UnblockDataCarrier(ByVal companyId As String, ByVal dataCarrierId As DataCarrierIdView) As ValidationView
            Dim carrier = GDataCarrier.Find(dataCarrierId.SerialNumber)
            If carrier Is Nothing Then Return New ValidationView(True)
            carrier.Status = DataCarrierStatusEnum.OK
            carrier.BlockStart = Date.MinValue
            carrier.BlockEnd = Date.MinValue
            carrier.BlockingMessage = ""
            Return Saved(carrier.Save(True))
        End Function

        Public Function BlockPermissions(ByVal companyId As String, ByVal permissions As GPermissionCollection, ByVal start As Date, ByVal [end] As Date, ByVal message As String) As ValidationView
            For Each permission In permissions
                Dim stored = PermissionView.FindStored(permission.Id, permission.SerialNumber)
                If stored Is Nothing Then Return Unknown(permission.Id)
                stored.Blocked = True
                stored.BlockStart = start
                stored.BlockEnd = [end]
                stored.BlockingMessage = If(message, "")
                stored.Pending = Not Settings.Online
                If Not stored.Save(True) Then Return Saved(False)
            Next
            Return New ValidationView(True)
        End Function

        Public Function UnblockPermission(ByVal companyId As String, ByVal dataCarrierId As DataCarrierIdView, ByVal permissionId As String) As ValidationView
            Dim stored = PermissionView.FindStored(permissionId, dataCarrierId.SerialNumber)
            If stored Is Nothing Then Return Unknown(permissionId)
            stored.Blocked = False
            stored.BlockStart = Date.MinValue
            stored.BlockEnd = Date.MinValue
            stored.BlockingMessage = ""
            stored.Pending = Not Settings.Online
            Return Saved(stored.Save(True))
        End Function

        Public Function CancelPermission(ByVal companyId As String, ByVal permission As PermissionView) As ValidationView
            Return CancelPermissionById(companyId, If(permission.DataCarrierId, New DataCarrierIdView), permission.Id, Date.MinValue)
        End Function

        ''' <summary>
        ''' Cancels a permission; the gates refuse it from now on.
        ''' </summary>
        Public Function CancelPermissionById(ByVal companyCode As String, ByVal dataCarrierId As DataCarrierIdView, ByVal permissionId As String, ByVal endDate As Date) As ValidationView
            Dim stored = PermissionView.FindStored(permissionId, dataCarrierId.SerialNumber)
            If stored Is Nothing Then Return Unknown(permissionId)
            stored.IsCanceled = True
            stored.Pending = Not Settings.Online
            Return Saved(stored.Save(True))
        End Function

        Private Shared Function Unknown(ByVal permissionId As String) As ValidationView
            Return New ValidationView(False, "Permission " & permissionId & " unknown to the access control")
        End Function

        Private Shared Function Saved(ByVal ok As Boolean) As ValidationView
            Return New ValidationView(ok, If(ok, "", New GBasic.GBGlobal().GB.Error.message.Message))
        End Function
    End Class

End Namespace
