' Offers the cash desk actions on a read data carrier and on its access-control application and
' permissions: recycling the carrier, blocking and unblocking through the current access-control
' system, and opening a web ride history in the browser. For each level the host calls a
' Get…Actions method, which builds the list from the login's rights and the carrier's block
' status. It then calls Validate…Action, which accepts known action ids, and Get…AttributeTypes,
' which supplies the input fields. Perform…Action then dispatches by action id. Blocking,
' unblocking and per-permission lookups rely on the last-read permission data and do nothing when
' that data belongs to a different carrier than the one passed in.
Option Explicit On
Imports Skidata.CashDeskServices
Imports System.Drawing
Imports Skidata.Services

Namespace AccessControl
Partial Public Class GDataCarrierService
    Inherits DataCarrierService

    ''' <summary>
    ''' Keys handed to FindMessage for user-facing texts. Values are implicit except where assigned,
    ''' which leaves gaps: AccessControl is 1 and BlockingDatesNotValid 2, so 3 and 4 are unused
    ''' before Owner = 5. Name and CustomerNumber become 6 and 7, so 8 is skipped by PermissionLabel
    ''' = 9. DomainString lands on 21, so 22 is skipped by Issuing = 23. Inserting or reordering a
    ''' member changes the value of every later member up to the next explicit assignment.
    ''' </summary>
    Private Enum LocalizationEnum As Integer
        'UnableToReadPermissions
        UnableToReadPermissions
        'AccessControl
        AccessControl
        'BlockingDatesNotValid
        BlockingDatesNotValid
        'Owner
        Owner = 5
        'Name
        Name
        'CustomerNumber
        CustomerNumber
        'PermissionLabel
        PermissionLabel = 9
        'ValidityStartDate
        ValidityStartDate
        'ValidityEndDate
        ValidityEndDate
        'LastUseDate
        LastUseDate
        'B2BCustomer
        B2BCustomer
        'B2CCustomer
        B2CCustomer
        'Features
        Features
        'NotUsedYet
        NotUsedYet
        'UnknownDate
        UnknownDate
        'DepositTicket
        DepositTicket
        'ValidityPeriod
        ValidityPeriod
        'LastUse
        LastUse
        'DomainString
        DomainString
        'Issuing
        Issuing = 23
        'Issuer
        Issuer
        'CashDesk
        CashDesk
        'TicketNumber
        TicketNumber
        'Voucher
        Voucher
        'Consumption
        Consumption
        'DetailedInfo
        DetailedInfo
        'Blocking
        Blocking
        'Cancellation
        Cancellation
        'Reloading
        Reloading
        'Refund
        Refund
        'PriceCategory
        PriceCategory
        'Price
        Price
        'SerialNumber
        SerialNumber
        'PermissionNumber
        PermissionNumber
        'BeginDate
        BeginDate
        'EndDate
        EndDate
        'TitleReport
        TitleReport
        'HistorySource
        HistorySource
        'Location
        Location
        'DateTranslation
        DateTranslation
        'Operation
        Operation
        'DebitCredit
        DebitCredit
        'Remaining
        Remaining
        'Filters
        Filters
        'Ride
        Ride
        'DataCarrier
        DataCarrier
        'Identification
        Identification
        'AccessControlPermission
        AccessControlPermission
        'Validity
        Validity
        'Company
        Company
        ''' <summary>
        ''' Everything from here to the end of the enum is numbered on from Issuing = 23 (Blocking
        ''' is 30, Company 53, this member 54). Adding a member anywhere below Issuing shifts the
        ''' value of all members after it.
        ''' </summary>
        ReservedForExperts
        '''Unita da riciclare;
        RecyclingQuantity
        RecyclingError
        Recycling
        ReadDataCarrierNeeded
        VoucherNotCompatible
        B2BCustomerNotCompatible
        ChangingB2BCustomerIsNotAllowed
        ReloadingProduct
        NullDataCarrier
        DataCarrierIdBadFormat
        RefundProduct
        RefundCredit
        UnitPrice
        BlockingStartDate
        BlockingEndDate
        BlockingMessage
        BlockedApplication
        BlockedPermission
        BlockingSuccess
        AccessControlNotAvailable
        ReloadUnit
        CreditTotalPrice
        GrandTotal
        DataCarrierUnknown
        UnusedPermission
        UseHistory
        AdditionalProducts
        SalesHistory
        PaylaterAction
        PaylaterProduct
        PaylaterTimeOver
        Unblocking
        UnblockingSuccess
        RecyclingPermissionQuantity
        ShiftTransaction
        QuantityProduct
        Amount
        Credit
        UnusedDataCarrier
        Rides
        TicketingNumber
        ControlPermissionNumber
        NoCommunication
        BlockedValue
        Miles
        WebRideHistory
        NoRideData
        TicketOutOfSeasonRange
    End Enum

    ''' <summary>
    ''' Implicit values 0, 1 and 2 in declaration order.
    ''' </summary>
    Private Enum SaleOperationsReportType As Integer
        DataCarrier
        Permission
        AdditionalProducts
    End Enum

    ''' <summary>
    ''' Right identifiers checked through GetRight together with the login. In this file Recycle
    ''' gates the carrier recycling action, Block gates the application block list, and Unblock adds
    ''' the unblock entries within that list.
    ''' </summary>
    Private Enum RightEnum As Integer
        Recycle
        RecycledKeycardReport
        CancellationByCard
        Refund
        PartialRefund
        Paylater
        PermissionRecycling
        Block
        Unblock
    End Enum

    ''' <summary>
    ''' Permission view that stands in for an entry that could not be read as a permission. It
    ''' carries only an error text and reports Unknown for both type properties. It answers False to
    ''' every capability check, so no cancel, refund, reload or paylater operation is offered for
    ''' it.
    ''' </summary>
    Private Class NotAPermission
        Inherits GSDControl.PermissionView

        ''' <summary>
        ''' The error message is stored in Label, so wherever the permission's label is shown the
        ''' user sees the error instead.
        ''' </summary>
        Public Sub New(ByVal datacarrierId As GSDControl.DataCarrierIdView, ByVal errorMessage As String)
            MyBase.New(datacarrierId)
            Label = errorMessage
        End Sub

        Public Overrides ReadOnly Property AccessControlType As GSDControl.GAccessControl.AccessControlTypeEnum
            Get
                Return GSDControl.GAccessControl.AccessControlTypeEnum.Unknown
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing rather than an empty list, so callers must check for Nothing before
        ''' iterating.
        ''' </summary>
        Public Overrides Function FindReloadTickets(ByVal CompanyCode As String, ByVal CashDeskModelCode As String, ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup, ByVal B2BCustomer As GData.GContractCustomer) As GBasic.GItemList
            Return Nothing
        End Function
        Public Overrides Function FindPaylaterData(ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup) As GSDControl.PaylaterView
            Return Nothing
        End Function
        ''' <summary>
        ''' Both property getters return Nothing, not an empty array, so display code must handle a
        ''' missing array.
        ''' </summary>
        Public Overrides Function GetDisplayProperties() As GSDControl.PermissionView.DisplayProperty()
            Return Nothing
        End Function
        Public Overrides Function GetMoreInfoProperties() As GSDControl.PermissionView.MoreInfoProperty()
            Return Nothing
        End Function
        Public Overrides Function IsCancelable() As Boolean
            Return False
        End Function
        Public Overrides Function IsRefundable() As Boolean
            Return False
        End Function

        Public Overrides Function IsReloadable() As Boolean
            Return False
        End Function
        Public Overrides Function IsPaylaterAble() As Boolean
            Return False
        End Function
        Public Overrides ReadOnly Property TicketPermissionType As GData.GDeclaration.ETicketPermissionType
            Get
                Return GData.GDeclaration.ETicketPermissionType.Unknown
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Writes one recycled-keycard row per serial number in the request, reusing a single record
    ''' object for every row. Returns True when all inserts succeed or the list is empty. It returns
    ''' False at the first failed AddNew, and rows added before that failure stay in place.
    ''' </summary>
    Private Function AddNewUpdateRKeycard(ByVal Request As GDevice.GRequest) As Boolean
        Dim mRecykeyCard As GSale.GSRecycledKeycard

        mRecykeyCard = New GSale.GSRecycledKeycard
        Dim i As Integer
        Dim boolresult As Boolean

        boolresult = True

        ' The upper bound is evaluated once, before the first pass, while boolresult is still
        ' True, so the loop runs over indexes 1 to Count, stopping at the first failed AddNew, and
        ' reads the collection as 1-based. An empty list skips the loop and returns True.
        For i = 1 To (Request.RRecycledKeycards.Count) And boolresult
            ' Each row is tied to the current company and the current cash state. RecycledDate is
            ' read from Now on every pass, so rows in one call can carry slightly different times.
            mRecykeyCard.CompanyCode.Value = MyGData.CompanyCode.Value
            mRecykeyCard.SCashState_InternalRef.Value = MyGSale.SCashState.InternalRef.Value
            mRecykeyCard.SerialNumber.Value = Request.RRecycledKeycards.Item(i)
            mRecykeyCard.RecycledDate.Value = Now
            boolresult = mRecykeyCard.AddNew
            ' Raz runs on the shared record after every AddNew, the failing one included, before
            ' the next serial is written into it.
            mRecykeyCard.Raz()
            If Not boolresult Then Exit For
        Next
        AddNewUpdateRKeycard = boolresult
    End Function

    ''' <summary>
    ''' Recycles the client badge history of every serial number in the request for the given
    ''' company. A null request or serial list, or serials with no history found, leave the result
    ''' True. Any failed Recycle turns the result False.
    ''' </summary>
    Private Function RemoveClientBadgeHisto(ByVal request As GDevice.GRequest, ByVal companyId As GBasic.GBString) As Boolean
        Dim boolresult As Boolean = True
        Dim mBadgeHisto As GGCLient.GBadgeHisto

        If request IsNot Nothing AndAlso request.RRecycledKeycards IsNot Nothing Then
            mBadgeHisto = Nothing
            For Each serial As String In request.RRecycledKeycards
                mBadgeHisto = New GGCLient.GBadgeHisto
                If MyGClient.FindBadgeHistoFromSerialNumber(companyId, New GBasic.GBString(serial), False, mBadgeHisto) Then
                    ' The Recycle call sits left of AndAlso, so it still runs for later serials
                    ' after an earlier failure. With the operands swapped, the short-circuit would
                    ' skip every remaining recycle once the result turned False.
                    boolresult = mBadgeHisto.Recycle(True) AndAlso boolresult
                End If
            Next
        End If
        RemoveClientBadgeHisto = boolresult
    End Function

    ''' <summary>
    ''' Carrier-level actions hold at most one entry: recycling, and only when the login has the
    ''' Recycle right. Without it the array is empty, not Nothing.
    ''' </summary>
    Public Overrides Function GetDataCarrierActions(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView) As DataCarrierActionView()
        Dim result As New List(Of DataCarrierActionView)
        If GetRight(login, RightEnum.Recycle) Then
            Dim action As New DataCarrierActionView(_cRecyclingId, FindMessage(LocalizationEnum.Recycling), DataCarrierActionTypeEnum.Immediate)
            action.Image = _imgRecycling
            action.ImagePlacement = ImagePlacementEnum.Left
            result.Add(action)
        End If
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Only the recycling id is known at carrier level, and it needs no further checks. A missing
    ''' carrier or any other id yields Nothing.
    ''' </summary>
    Public Overrides Function ValidateDataCarrierAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal action As DataCarrierActionView) As ValidationView
        If (dataCarrier Is Nothing) Then
            Return Nothing
        End If
        If action.Id = _cRecyclingId Then
            Return New ValidationView(True)
        End If
        Return Nothing
    End Function

    Public Overrides Function GetDataCarrierActionAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal action As DataCarrierActionView) As AttributeTypeView()
        If (dataCarrier Is Nothing) Then
            Return Nothing
        End If
        If action.Id = _cRecyclingId Then
            ' Recycling asks for a single input, the recycling media choice built by
            ' GetRecyclingMedia.
            Return New AttributeTypeView() {GetRecyclingMedia(login, shift, transaction, productOperation)}
        End If
        Return Nothing
    End Function

    Public Overrides Function PerformDataCarrierAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal action As DataCarrierActionView, ByVal attributes() As AttributeView) As ValidationView
        If (dataCarrier Is Nothing) Then
            Return Nothing
        End If
        If action.Id = _cRecyclingId Then
            ' The first attribute whose type is the media id and whose value is a ListItemView is
            ' passed to RecycleInternal_ with Nothing as the permission, so the whole carrier is
            ' recycled. If no such attribute exists, including an empty or missing array, the
            ' RecyclingError message is returned instead.
            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                For Each att As AttributeView In attributes
                    If att.AttributeTypeId = _cRecyclingMediaId AndAlso TypeOf att.Value Is ListItemView Then
                        Return RecycleInternal_(login, productOperation, dataCarrier, Nothing, CType(att.Value, ListItemView))
                    End If
                Next
            End If
            Return New ValidationView(False, FindMessage(LocalizationEnum.RecyclingError))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the action list for this service's own application only, and Nothing for other
    ''' applications. The ride history action is added whenever it has been prepared. Blocking
    ''' entries depend on the Block right and the current status: Blocked offers unblock only if the
    ''' Unblock right is present; OK offers block plus unblock with that right; Incomplete offers
    ''' block only; any other status adds nothing.
    ''' </summary>
    Public Overrides Function GetApplicationActions(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView) As DataCarrierActionView()
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            Dim result As New List(Of DataCarrierActionView)
            If _ActionWebRideHistory IsNot Nothing Then
                result.Add(_ActionWebRideHistory)
            End If
            If GetRight(login, RightEnum.Block) Then
                ' The Unblock right only matters inside the Block check, so a login with Unblock
                ' but without Block gets no blocking entries at all.
                Dim unblock As Boolean = GetRight(login, RightEnum.Unblock)
                ' With no access-control system available the status stays OK, so block (and
                ' unblock with the right) are still listed. Performing them then reports
                ' AccessControlNotAvailable.
                Dim status As GSDControl.DataCarrierStatusEnum = GSDControl.DataCarrierStatusEnum.OK
                If (GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing) Then
                    status = GSDControl.GAccessControl.CurrentAccessControl.IsDataCarrierBlocked(login.CompanyId, New GSDControl.DataCarrierIdView(dataCarrier.Id))
                End If
                Dim action As DataCarrierActionView
                Select Case status
                    Case GSDControl.DataCarrierStatusEnum.Blocked
                        If unblock Then
                            action = New DataCarrierActionView(_cUnblockingId, FindMessage(LocalizationEnum.Unblocking), DataCarrierActionTypeEnum.Immediate)
                            action.Image = _imgUnblocking
                            action.ImagePlacement = ImagePlacementEnum.Left
                            result.Add(action)
                        End If
                    Case GSDControl.DataCarrierStatusEnum.OK
                        action = New DataCarrierActionView(_cBlockingId, FindMessage(LocalizationEnum.Blocking), DataCarrierActionTypeEnum.Immediate)
                        action.Image = _imgBlocking
                        action.ImagePlacement = ImagePlacementEnum.Left
                        result.Add(action)
                        If unblock Then
                            action = New DataCarrierActionView(_cUnblockingId, FindMessage(LocalizationEnum.Unblocking), DataCarrierActionTypeEnum.Immediate)
                            action.Image = _imgUnblocking
                            action.ImagePlacement = ImagePlacementEnum.Left
                            result.Add(action)
                        End If
                    Case GSDControl.DataCarrierStatusEnum.Incomplete
                        action = New DataCarrierActionView(_cBlockingId, FindMessage(LocalizationEnum.Blocking), DataCarrierActionTypeEnum.Immediate)
                        action.Image = _imgBlocking
                        action.ImagePlacement = ImagePlacementEnum.Left
                        result.Add(action)
                End Select
            End If
            Return result.ToArray
        End If
        Return Nothing
    End Function

    Public Overrides Function ValidateApplicationAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal action As DataCarrierActionView) As ValidationView
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            ' Blocking, unblocking and ride history are accepted without checks at this stage. The
            ' real checks (read data match, dates, availability) happen when the action is
            ' performed.
            If action.Id = _cBlockingId OrElse action.Id = _cUnblockingId OrElse action.Id = _cWebRideHistory Then
                Return New ValidationView(True)
            End If
        End If
        Return Nothing
    End Function

    Public Overrides Function GetApplicationActionAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal action As DataCarrierActionView) As AttributeTypeView()
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            If action.Id = _cBlockingId Then
                ' Only blocking needs input. The False argument selects the application-level set
                ' of block fields (start, end, message) rather than the permission-level one.
                Return GetAccessControlAttributeTypesForBlocking(False)
            End If
        End If
        Return Nothing
    End Function

    Public Overrides Function PerformApplicationAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal action As DataCarrierActionView, ByVal attributes() As AttributeView) As ValidationView
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            If action.Id = _cBlockingId Then
                ' The permission argument is Nothing and forPermission is False, so the whole
                ' carrier is blocked or unblocked rather than one permission.
                Return PerformBlockingAction(login, productOperation, dataCarrier, application, Nothing, attributes, False)
            ElseIf action.Id = _cUnblockingId Then
                Return PerformUnblockingAction(login, productOperation, dataCarrier, application, Nothing, False)
            ElseIf action.Id = _cWebRideHistory Then
                ' The history range runs from the configured start date to the day after the
                ' configured end date, both as yyyy-MM-dd, so the last configured day is included
                ' in full. The browser is opened and Nothing is returned, so no result message is
                ' shown.
                Dim _StartDate As String = GGlobal.MyGData.GDConfig.StartDate.Value.ToString("yyyy-MM-dd")
                Dim _EndDate As String = GGlobal.MyGData.GDConfig.EndDate.Value.AddDays(1).ToString("yyyy-MM-dd")
                GBasicCS.Tool.ShowInBrowser(MyGSDControl.MakeReqWebRideHistory(dataCarrier.Id, "*", "", _StartDate, _EndDate))
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Blocks either the whole carrier or one permission through the current access-control system,
    ''' using the last-read permission data. The default window runs from now to the last second of
    ''' the configured end date. Attributes may override the start, the end and the message. Success
    ''' returns the BlockingSuccess text, and access-control failures return their own error
    ''' message.
    ''' </summary>
    Private Function PerformBlockingAction(ByVal login As LoginView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, ByVal attributes() As AttributeView, ByVal forPermission As Boolean) As ValidationView
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            Dim permissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
            ' If the stored read data came from a different carrier than the one being acted on,
            ' nothing is blocked and Nothing is returned. This keeps an action from landing on the
            ' card read previously.
            If dataCarrier.Id <> permissionData.SerialNumberAndChipId Then
                Return Nothing
            End If
            Dim start As DateTime = Date.Now
            ' Moving to the next midnight and stepping back one second gives the last moment of
            ' the day. For example, a configured end date of day D yields D at 23:59:59.
            Dim [end] As DateTime = GGlobal.MyGData.GDConfig.EndDate.Value.Date.AddDays(1).AddSeconds(-1)
            Dim msg As String = CStr(IIf(forPermission, FindMessage(LocalizationEnum.BlockedPermission), FindMessage(LocalizationEnum.BlockedApplication)))
            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                For Each att As AttributeView In attributes
                    Select Case att.AttributeTypeId
                        Case _cBlockingStartDateId
                            ' The start attribute is used with its time as entered, while an end
                            ' attribute is stretched to 23:59:59 of its day in the same way as the
                            ' default.
                            start = CType(att.Value, DateTime)
                        Case _cBlockingEndDateId
                            [end] = CType(att.Value, DateTime).Date.AddDays(1).AddSeconds(-1)
                        Case _cBlockingMessageId
                            msg = att.Value.ToString
                    End Select
                Next
            End If
            ' Because the end is pushed to the close of its day, a start and end on the same day
            ' always pass. A start later than the end is rejected, for example a start today with
            ' an end of yesterday, which stops at yesterday 23:59:59.
            If start > [end] Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.BlockingDatesNotValid))
            End If
            If GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.AccessControlNotAvailable))
            End If
            If forPermission Then
                Dim permissionView As GSDControl.PermissionView = Nothing
                Dim newVt As Integer
                ' The permission id is read as a position in the last-read Permissions array. For
                ' example, id "2" selects the third entry.
                If Integer.TryParse(permission.Id, newVt) AndAlso permissionData.Permissions IsNot Nothing AndAlso newVt < permissionData.Permissions.Length Then
                    permissionView = permissionData.Permissions(newVt)
                End If
                If permissionView IsNot Nothing Then
                    Dim list As New GSDControl.GPermissionCollection
                    list.Add(permissionView)
                    ' BlockPermissions takes a collection, so the single selected permission is
                    ' wrapped in a one-item list.
                    Dim res = GSDControl.GAccessControl.CurrentAccessControl.BlockPermissions(login.CompanyId, list, start, [end], msg)
                    If Not res.Value Then
                        Return New ValidationView(False, res.ErrorMessage)
                    End If
                End If
            Else
                ' The carrier is identified by the chip id and serial number from the read data,
                ' not by parsing dataCarrier.Id.
                Dim res As GSDControl.ValidationView = GSDControl.GAccessControl.CurrentAccessControl.BlockDataCarrier(login.CompanyId, New GSDControl.DataCarrierIdView(permissionData.ChipId, permissionData.SerialNumber), start, [end], msg)
                If Not res.Value Then
                    Return New ValidationView(False, res.ErrorMessage)
                End If
            End If
            Return New ValidationView(True, FindMessage(LocalizationEnum.BlockingSuccess))
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves a permission id to the matching entry of the last-read permission data. It returns
    ''' Nothing when that data belongs to another carrier, when the id is not an integer, when no
    ''' permissions were read, or when the position is beyond the array.
    ''' </summary>
    Private Function GetPermissionView(ByVal login As LoginView,
                                       ByVal productOperation As ProductOperationView,
                                       ByVal dataCarrier As DataCarrierView,
                                       ByVal application As DataCarrierApplicationView,
                                       ByVal permission As DataCarrierPermissionView) As GSDControl.PermissionView
        Dim permissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        If dataCarrier.Id <> permissionData.SerialNumberAndChipId Then
            Return Nothing
        End If
        Dim pos As Integer
        If Integer.TryParse(permission.Id, pos) AndAlso permissionData.Permissions IsNot Nothing AndAlso pos < permissionData.Permissions.Length Then
            Return permissionData.Permissions(pos)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Mirrors PerformBlockingAction without dates or message. It lifts the block from the whole
    ''' carrier, or from one permission chosen by its position in the last-read data, and reports
    ''' UnblockingSuccess or the access-control error.
    ''' </summary>
    Private Function PerformUnblockingAction(ByVal login As LoginView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, ByVal forPermission As Boolean) As ValidationView
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            Dim permissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
            If dataCarrier.Id <> permissionData.SerialNumberAndChipId Then
                Return Nothing
            End If
            If GSDControl.GAccessControl.CurrentAccessControl Is Nothing Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.AccessControlNotAvailable))
            End If
            If forPermission Then
                Dim permissionView As GSDControl.PermissionView = Nothing
                Dim newVt As Integer
                If Integer.TryParse(permission.Id, newVt) AndAlso permissionData.Permissions IsNot Nothing AndAlso newVt < permissionData.Permissions.Length Then
                    permissionView = permissionData.Permissions(newVt)
                End If
                If permissionView IsNot Nothing Then
                    ' The permission is unblocked by its own Id together with the carrier's chip
                    ' id and serial, not by its position.
                    Dim res = GSDControl.GAccessControl.CurrentAccessControl.UnblockPermission(login.CompanyId, New GSDControl.DataCarrierIdView(permissionData.ChipId, permissionData.SerialNumber), permissionView.Id)
                    If Not res.Value Then
                        Return New ValidationView(False, res.ErrorMessage)
                    End If
                End If
            Else
                Dim res As GSDControl.ValidationView = GSDControl.GAccessControl.CurrentAccessControl.UnblockDataCarrier(login.CompanyId, New GSDControl.DataCarrierIdView(permissionData.ChipId, permissionData.SerialNumber))
                If Not res.Value Then
                    Return New ValidationView(False, res.ErrorMessage)
                End If
            End If
            Return New ValidationView(True, FindMessage(LocalizationEnum.UnblockingSuccess))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Permission-level dispatch. Blocking and unblocking pass the permission with forPermission
    ''' set to True, recycling passes the permission to RecycleInternal_, and ride history is
    ''' filtered by the permission's ticket number when it can be resolved.
    ''' </summary>
    Public Overrides Function PerformPermissionAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, ByVal action As DataCarrierActionView, ByVal attributes() As AttributeView) As ValidationView
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) Then
            Return Nothing
        End If
        If application.Id = _cApplicationId Then
            If action.Id = _cBlockingId Then
                Return PerformBlockingAction(login, productOperation, dataCarrier, application, permission, attributes, True)
            ElseIf action.Id = _cUnblockingId Then
                Return PerformUnblockingAction(login, productOperation, dataCarrier, application, permission, True)
            ElseIf action.Id = _cRecyclingId Then
                If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                    For Each att As AttributeView In attributes
                        ' Unlike carrier-level recycling, the media attribute value is passed on
                        ' without checking that it is a ListItemView. The first attribute with the
                        ' media id wins, and without one the RecyclingError text is returned.
                        If att.AttributeTypeId = _cRecyclingMediaId Then
                            Return RecycleInternal_(login, productOperation, dataCarrier, permission, att.Value)
                        End If
                    Next
                End If
                Return New ValidationView(False, FindMessage(LocalizationEnum.RecyclingError))
            ElseIf action.Id = _cWebRideHistory Then
                Dim _StartDate As String = GGlobal.MyGData.GDConfig.StartDate.Value.ToString("yyyy-MM-dd")
                Dim _EndDate As String = GGlobal.MyGData.GDConfig.EndDate.Value.AddDays(1).ToString("yyyy-MM-dd")
                ' When the permission cannot be resolved from the last-read data, the request
                ' falls back to "*" in the ticket-number position, the same call the
                ' application-level action makes.
                Dim permissionView As GSDControl.PermissionView = GetPermissionView(login, productOperation, dataCarrier, application, permission)
                Dim meses As String
                If permissionView IsNot Nothing Then
                    meses = GGlobal.MyGSDControl.MakeReqWebRideHistory(dataCarrier.Id, permissionView.TicketNumber.ToString, "", _StartDate, _EndDate)
                Else
                    meses = GGlobal.MyGSDControl.MakeReqWebRideHistory(dataCarrier.Id, "*", "", _StartDate, _EndDate)
                End If
                GBasicCS.Tool.ShowInBrowser(meses)
            End If
        End If
        Return Nothing
    End Function

End Class
End Namespace
