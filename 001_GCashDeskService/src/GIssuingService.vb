' Turns sale and cancellation operations into device print or encode requests, queues them, and
' polls their status to report progress, errors and pauses back to the caller. Only one instance
' is ever used. A ticket issuing is followed through a TicketContext rebuilt on every poll from
' the operation's NumberOfPrinted and NumberOfDuplicate counters, so those saved counters are the
' shared state that moves issuing forward. Receipts and duplicates on demand are followed by
' request code alone. StartTicketsIssuing must run first to number the tickets and queue the
' requests; UpdateIssuing is then polled, and ContinueIssuing applies the operator's retry or
' cancel choice. Print data reaches the printing formats through MyGData globals that each
' preparation step overwrites, while a timer moves staged control photos to a shared folder and
' backs off when a copy fails.
Imports System.IO

Imports SkiData.Services
Imports SkiData.ConfiguratorServices
Imports Skidata.CashDeskServices
Imports Skidata.Internationalization

Imports GData
Imports GBasic
Imports GBasicCS
Imports GDevice
Imports GSale
Imports GGCLient
Imports GBCard
Imports GSDControl
Imports GDCReservation
Imports SkiData.FiscalDevices

''' <summary>
''' Overrides the framework issuing service's entry points. The constructor is private, so
''' MyInstance is the only way to get an instance, and the pause flag, fiscal state and photo queue
''' below are shared by every caller.
''' </summary>
Public Class GIssuingService
    Inherits Skidata.CashDeskServices.IssuingService


#Region " FIELDS AND ENUMERATIONS "
    ''' <summary>
    ''' MoreInfo code under which a ticket's serial number is stored for each order. AddSerialNumber
    ''' and both AddSerialNumberAndUPID overloads write it; UpdateDuplicateRequest and InfoToEdit
    ''' read it back for duplicates.
    ''' </summary>
    Private Const SNCODE As String = "CTNUM" 'Code MoreInfo numero de série
    ''' <summary>
    ''' Friend, so other cash desk classes can look up the UPID MoreInfo written by
    ''' AddSerialNumberAndUPID.
    ''' </summary>
    Friend Const PIDCODE As String = "UPID" 'Code MoreInfo UPID
    ''' <summary>
    ''' When a duplicate is printed, this value is copied into the first ticket code's
    ''' PermissionSerialNumber.
    ''' </summary>
    Private Const PSERNUM As String = "PSRNM" 'Code MoreInfo ParentSerialNumber


    ''' <summary>
    ''' Operator pause, set by PauseIssuing and cleared by RestartIssuing. SetPause combines it with
    ''' fiscal readiness, and the update methods use it to report IsPausedIssuing.
    ''' </summary>
    Private bIssuingInPause As Boolean = False
    ''' <summary>
    ''' Last state read by CheckFiscalDeviceState. It stays Nothing when no fiscal device is
    ''' configured, and IsFiscalDeviceReady treats that as ready.
    ''' </summary>
    Private _fiscalDeviceState As StateInfo
    ''' <summary>
    ''' Holds bare file names relative to PathPendingPhoto. It is filled on the issuing thread and
    ''' drained on the timer thread, so every access goes through SyncLock on the queue itself.
    ''' </summary>
    Private _queuePhotoControl As New Queue(Of String)
    ''' <summary>
    ''' Drives the copy of pending photos to the shared folder. Its interval is 2 s while copies
    ''' succeed and 60 s after a failure.
    ''' </summary>
    Private _timerPhotoControl As New Timers.Timer
    ''' <summary>
    ''' Result of the last copy attempt. It starts True, so the service reports online until a copy
    ''' to the shared folder fails.
    ''' </summary>
    Private _photoControlOnline As Boolean = True

    ''' <summary>
    ''' Without a known device state, the fiscal device never blocks issuing.
    ''' </summary>
    Private ReadOnly Property IsFiscalDeviceReady() As Boolean
        Get
            If _fiscalDeviceState Is Nothing Then
                Return True
            Else
                Return _fiscalDeviceState.FiscalDeviceReady
            End If
        End Get
    End Property

#Region " FIND MSG "
    ''' <summary>
    ''' Resolves a LabelEnum value to its localized text in the cash desk service message section.
    ''' </summary>
    Private Overloads Shared Function FindMsg(ByVal num As LabelEnum) As String
        Return MyGMessage.FindMessage(MsgSectionEnum.Gcashdeskservice, num)
    End Function
#End Region

    ''' <summary>
    ''' UpdateIssuing sends Ticket issuings through the TicketContext path and every other type
    ''' through UpdateIssuingReceiptDuplicate by request code. Duplicates on demand are created with
    ''' the Receipt type.
    ''' </summary>
    Private Enum IssuingTypeEnum As Integer
        Ticket = 0
        Receipt = 1
        DuplicateOnDemand = 2
    End Enum

    ''' <summary>
    ''' The values are the message numbers passed to FindMsg, so they must keep matching the entries
    ''' of the message table.
    ''' </summary>
    Private Enum LabelEnum As Integer
        ErrorGetIssuingRight = 0
        Ticket = 1
        Duplicate = 2
        Receipt = 3
        FirstDuplicateId = 8
        LastDuplicateId = 9
        ErrDuplicate_TicketNotPrinted = 10
        ErrNoDuplicateFormat = 11
        ErrNoDuplicateSupport = 12
        ErrReceiptNotDefined = 13
        StopIssuing = 14
        GrandTotal = 15
        PPrinterLabel = 16
        PUserLabel = 17
        ErrInvalidMediumForIssuing = 18
        ErrInvalidMediumForCancellation = 19
        ErrFiscalDeviceNotReady = 20
        ErrDuplicateOrderVoucherOperation = 21
        Cancelation = 22
        UnsecureDatacarrierWarning = 23
        UnsecureDatacarrierInformation = 24
    End Enum

    Friend Enum MediaLinkType As Integer
        Issuing = 0
        Cancellation = 1
    End Enum

#End Region

#Region " METHODS "
    ''' <summary>
    ''' Maps an issuing function to a cashier permission. A null login or an unknown cashier is
    ''' denied, and Issuing is granted to any known cashier. Any enum value not listed falls out of
    ''' the Select and returns the Boolean default, False.
    ''' </summary>
    Private Shared Function GetRight(ByVal login As LoginView, ByVal f As IssuingFunctionEnum) As Boolean

        If login Is Nothing Then Return False
        Dim cashier As GCashier = HelperModule.GetGCashier(login.UserId)
        If cashier Is Nothing Then Return False
        Select Case f
            Case IssuingFunctionEnum.DuplicateOnDemand
                Return cashier.Allow("SSDuplicateOnDemand")
            Case IssuingFunctionEnum.Issuing
                Return True
            Case IssuingFunctionEnum.Report
                Return cashier.Allow("SSRDefects")
        End Select

    End Function

    Public ReadOnly Property IsPhotoControlOnline() As Boolean
        Get
            Return _photoControlOnline
        End Get
    End Property

    ''' <summary>
    ''' Read under the same lock that the timer and HandleControlPhoto use, so the count never sees
    ''' a half-finished enqueue or dequeue.
    ''' </summary>
    Public ReadOnly Property CountPendingPhotoControl() As Integer
        Get
            SyncLock _queuePhotoControl
                Return _queuePhotoControl.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Local staging folder. Photos wait here until CopyControlPhoto moves them to the shared
    ''' folder, so they survive a restart.
    ''' </summary>
    Private ReadOnly Property PathPendingPhoto() As String
        Get
            Return IO.Path.Combine(MyGBasic.GLocalPath, "PendingPhoto")
        End Get
    End Property

    ''' <summary>
    ''' Call once at startup. It reloads the photos a previous run left in the pending folder, then
    ''' attaches the Elapsed handler and starts the timer. A second call would enqueue the same
    ''' files again and attach a second handler.
    ''' </summary>
    Public Function InitPhotoControlQueue() As ValidationView
        Try
            ' Creating a folder that already exists does nothing. If creation or the scan throws,
            ' the method returns before the timer starts, so queued photos are not copied until a
            ' later call succeeds.
            IO.Directory.CreateDirectory(PathPendingPhoto)
            Dim directory As New IO.DirectoryInfo(PathPendingPhoto)
            Dim listFiles As IO.FileInfo() = directory.GetFiles("*.jpg")
            For Each fileFound As IO.FileInfo In listFiles
                _queuePhotoControl.Enqueue(fileFound.Name)
            Next
        Catch ex As Exception
            TraceException(ex, PathPendingPhoto)
            Return New ValidationView(False, ex.ToString())
        End Try

        TraceMsg(TraceLevel.Info, "PhotoControlQueue initialized : {0} photo(s) in queue", _queuePhotoControl.Count)
        ' The handler is attached only after the queue is filled, so the first tick, 2 s later,
        ' already sees the photos found on disk.
        AddHandler _timerPhotoControl.Elapsed, AddressOf _timerPhotoControl_Elapsed
        _timerPhotoControl.Interval = 2000
        _timerPhotoControl.Start()
        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Copies at most one photo per tick, and the static flag drops any tick that arrives while a
    ''' copy is still running. On failure the name goes to the back of the queue and the interval
    ''' rises to 60 s. Example: two photos are queued and the share is offline; the first fails and
    ''' is requeued, and the next attempt, a minute later, is on the second photo.
    ''' </summary>
    Private Sub _timerPhotoControl_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Static working As Boolean

        If working Then Exit Sub

        working = True

        Try
            Dim fileName As String
            SyncLock _queuePhotoControl
                ' Leaving from inside the Try still runs Finally, so the working flag is reset
                ' even when the queue is empty.
                If _queuePhotoControl.Count = 0 Then Exit Sub
                fileName = _queuePhotoControl.Dequeue
            End SyncLock

            ' The copy runs outside the lock, so a slow shared folder does not stop
            ' HandleControlPhoto from enqueuing.
            If CopyControlPhoto(fileName) = True Then
                _photoControlOnline = True
                _timerPhotoControl.Interval = 2000
            Else
                _photoControlOnline = False
                SyncLock _queuePhotoControl
                    _queuePhotoControl.Enqueue(fileName)
                End SyncLock
                ' Backs off while the shared folder is unreachable; the next successful copy
                ' restores the 2 s interval.
                _timerPhotoControl.Interval = 60000
            End If

        Catch ex As Exception
            TraceException(ex)
        Finally
            working = False
        End Try

    End Sub

    ''' <summary>
    ''' Stages the control photo of a ticket that was just encoded. It acts only when the request
    ''' carries a serial number, access control is barcode based, the operation has a photo MoreInfo
    ''' for this order, and a target name can be built. Any failure simply skips the photo.
    ''' </summary>
    Private Sub HandleControlPhoto(ByVal issuing As InternalIssuingView _
                                   , ByVal cntx As TicketContext _
                                   , ByVal request As GDevice.GRequest)

        If String.IsNullOrEmpty(request.SerialNumber.Value) Then Exit Sub
        If GSDControl.GAccessControl.CurrentAccessControlType <> GSDControl.GAccessControl.AccessControlTypeEnum.BarCode Then Exit Sub

        Dim moreInfoPhoto As String = FindMoreInfoPhoto(cntx)
        If String.IsNullOrEmpty(moreInfoPhoto) Then Exit Sub

        Dim fileNameTarget As String = MakeFileNamePhotoControl(request)
        If String.IsNullOrEmpty(fileNameTarget) Then Exit Sub

        ' The source is the temporary photo named by the MoreInfo value. The target name comes
        ' from the request, so the shared copy can be matched to the ticket.
        Dim pathFileSource As String = IO.Path.Combine(GetPathTempPhoto, moreInfoPhoto)
        Dim pathFileTarget As String = IO.Path.Combine(PathPendingPhoto, fileNameTarget)

        Try
            ' Overwrite is allowed, so reissuing the same ticket replaces the staged photo. If the
            ' copy throws, nothing is queued.
            IO.File.Copy(pathFileSource, pathFileTarget, True)
        Catch ex As Exception
            TraceException(ex, pathFileSource & "->" & pathFileTarget)
            Exit Sub
        End Try

        SyncLock _queuePhotoControl
            _queuePhotoControl.Enqueue(fileNameTarget)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Moves one staged photo to Photo\Control under the shared path. A missing source counts as
    ''' success, so the name leaves the queue instead of being retried forever. Only a directory or
    ''' copy failure returns False and triggers the back-off.
    ''' </summary>
    Private Function CopyControlPhoto(ByVal photoFileName As String) As Boolean
        Dim pathFileSource As String = IO.Path.Combine(PathPendingPhoto, photoFileName)

        If IO.File.Exists(pathFileSource) = False Then
            Return True
        End If

        Dim directoryTarget As String = IO.Path.Combine(MyGData.GSharedPath, "Photo\Control")
        Dim pathFileTarget As String = IO.Path.Combine(directoryTarget, photoFileName)

        Try
            IO.Directory.CreateDirectory(directoryTarget)
        Catch ex As Exception
            TraceException(ex, directoryTarget)
            Return False
        End Try

        Try
            IO.File.Copy(pathFileSource, pathFileTarget, True)
        Catch ex As Exception
            TraceException(ex, pathFileSource & "->" & pathFileTarget)
            Return False
        End Try

        Try
            ' A failed delete is only traced, and the method still returns True. The leftover file
            ' is enqueued again by InitPhotoControlQueue at the next start and copied again with
            ' overwrite.
            IO.File.Delete(pathFileSource)
        Catch ex As Exception
            TraceException(ex, pathFileSource)
        End Try

        TraceMsg(TraceLevel.Info, "Copy Photo Control OK : {0} -> {1}", pathFileSource, pathFileTarget)

        Return True
    End Function

    ''' <summary>
    ''' A deposit request takes the configured end date instead of the request's stop validity date.
    ''' MyGData.PhotoFileName builds the name from the request and that date.
    ''' </summary>
    Private Function MakeFileNamePhotoControl(ByVal R As GRequest) As String
        Dim EndDate As Date

        If R.IsDeposit Then
            EndDate = MyGData.GDConfig.EndDate.Value
        Else
            EndDate = R.StopValidityDate.Value
        End If

        Return MyGData.PhotoFileName(R, EndDate)

    End Function

    ''' <summary>
    ''' Private, so the only call to the constructor is the one in MyInstance.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Private Shared _myInstance As GIssuingService

    ''' <summary>
    ''' Creates the instance on first access and returns the same object afterwards.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GIssuingService
        Get
            If _myInstance Is Nothing Then _myInstance = New GIssuingService
            Return _myInstance
        End Get
    End Property
    ''' <summary>
    ''' Keeps the printer spool paused while the operator has paused issuing or the fiscal device
    ''' reports not ready, and releases it only when both are clear. The argument 1 is passed to the
    ''' device layer unchanged.
    ''' </summary>
    Private Sub SetPause()
        If bIssuingInPause Or Not IsFiscalDeviceReady Then
            MyGDevice.StartPausePrint(1)
        Else
            MyGDevice.StopPausePrint(1)
        End If
    End Sub

    ''' <summary>
    ''' Clears the temporary photo folder, ignoring any file that cannot be deleted. It then asks
    ''' the device layer to remove the printer copies made by InfoToEdit, whose names all start with
    ''' the cash desk code and an underscore; for cash desk code C1 the filter is C1_*.*.
    ''' </summary>
    Friend Shared Sub DeleteTempPhotos()
        Try
            Dim listFiles As String() = System.IO.Directory.GetFiles(GetPathTempPhoto(), "*.*")
            For i As Integer = 0 To listFiles.Length - 1
                System.IO.File.Delete(listFiles(i))
            Next
        Catch ex As Exception
        End Try

        Dim filterFiles As String = MyGSale.SCashState.CashDeskCode.Value + "_*.*"
        MyGDevice.DeletePhoto(filterFiles)
    End Sub

    ''' <summary>
    ''' Refreshes the cached fiscal state and reapplies the pause. Without a fiscal device, the
    ''' previous state, normally Nothing, is kept.
    ''' </summary>
    Private Sub CheckFiscalDeviceState()
        Dim device As SkiData.FiscalDevices.IFiscalDevice
        device = GGCashDeskService.MyInstance.FiscalDevice
        If device IsNot Nothing Then
            _fiscalDeviceState = device.DeviceState
            SetPause()
        End If
    End Sub

    ''' <summary>
    ''' Order-entry B2B customers always get automatic issuing. For everyone else, a preference with
    ''' ImmediatIssuing turns automatic mode off; with no preference, or with the flag unset,
    ''' issuing stays automatic.
    ''' </summary>
    Public Overrides Function GetIssuingPreference(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingPreferenceView
        Dim gcustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
        If gcustomer IsNot Nothing AndAlso gcustomer.OrderEntry.Value = True Then
            Return New IssuingPreferenceView(IssuingAutomaticModeEnum.Automatic)
        Else
            Dim preference As PreferenceView = HelperModule.GetCurrentPreference(login)
            If preference IsNot Nothing AndAlso preference.ImmediatIssuing Then
                Return New IssuingPreferenceView(IssuingAutomaticModeEnum.None)
            End If
        End If
        Return New IssuingPreferenceView(IssuingAutomaticModeEnum.Automatic)
    End Function

    ''' <summary>
    ''' Issuing is refused for order-entry B2B customers, with no message text. Other functions
    ''' depend only on the cashier permission from GetRight.
    ''' </summary>
    Public Overrides Function GetIssuingRight(login As LoginView, shift As ShiftView, transaction As TransactionView _
                                              , [function] As IssuingFunctionEnum) As ValidationView


        If GetRight(login, [function]) = True Then
            Dim gcustomer As GData.GContractCustomer
            If [function] = IssuingFunctionEnum.Issuing Then
                gcustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
                If Not gcustomer Is Nothing AndAlso gcustomer.OrderEntry.Value Then
                    Return New ValidationView(False)
                End If
            End If
            Return New ValidationView(True)
        Else
            Return New ValidationView(False, GetExceptionString())
        End If

    End Function

    ''' <summary>
    ''' SetPause applies the new flag at once, so the spool stops before the next request is taken.
    ''' </summary>
    Public Overrides Function PauseIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
        bIssuingInPause = True
        SetPause()
        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' The spool stays paused after a restart if the fiscal device is still not ready.
    ''' </summary>
    Public Overrides Function RestartIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
        bIssuingInPause = False
        SetPause()
        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Derives the status from the operation counters. NumberOfPrinted -2 gives no status, -1 gives
    ''' NotStarted and 0 gives None. Issued needs every ticket printed and duplicates either
    ''' disabled (-2) or complete. Example: Quantity 3, printed 3 and duplicates 1 gives Issuing;
    ''' duplicates 3 gives Issued.
    ''' </summary>
    Public Overrides Function GetProductOperationIssuingStatus(login As LoginView, shift As ShiftView, transaction As TransactionView _
                                              , productOperation As ProductOperationView) As ProductOperationIssuingStatusView

        Dim Sope As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, Sope) = False Then Return Nothing
        ' Deposed, booked, used and modified operations produce no issuing, and neither do
        ' negative quantities.
        If Sope.OperationType = GSale.GDeclaration.EOperation.DEPOSED _
                OrElse Sope.OperationType = GSale.GDeclaration.EOperation.BOOKED _
                OrElse Sope.OperationType = GSale.GDeclaration.EOperation.USED _
                OrElse Sope.OperationType = GSale.GDeclaration.EOperation.MODIFIED Then
            Return Nothing
        End If
        If Sope.Quantity < 0 Then Return Nothing

        Select Case Sope.NumberOfPrinted
            Case -2
                Return Nothing
            Case -1
                Return New ProductOperationIssuingStatusView With {.Status = IssuingStatusEnum.NotStarted,
                                                                   .ProductOperationId = productOperation.Id}
            Case Else
                Dim result As New ProductOperationIssuingStatusView
                result.ProductOperationId = productOperation.Id
                ' The real counters count only media actually produced, so they can be lower than
                ' the logical counters after cancelled tickets.
                result.IssuingQuantity = Sope.RealNumberOfPrinted
                result.IssuingDuplicateTicketQuantity = Sope.RealNumberOfDuplicate

                If Sope.NumberOfPrinted = 0 Then
                    result.Status = IssuingStatusEnum.None
                ElseIf Sope.NumberOfPrinted = Sope.Quantity AndAlso (Sope.NumberOfDuplicate = -2 OrElse Sope.NumberOfDuplicate = Sope.Quantity) Then
                    result.Status = IssuingStatusEnum.Issued
                Else
                    result.Status = IssuingStatusEnum.Issuing
                End If

                Return result
        End Select

    End Function

    ''' <summary>
    ''' Polled status is left untouched while a persistence batch is open. Ticket issuings are
    ''' followed through their operation, and everything else through the request code.
    ''' </summary>
    Public Overrides Sub UpdateIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView _
                                       , issuing As IssuingView)
        If GGCashDeskService.MyInstance.BeginPersistenceWasCalled Then
            Return
        End If

        Dim myIssuing As InternalIssuingView = CType(issuing, InternalIssuingView)
        Select Case myIssuing.IssuingType
            Case IssuingTypeEnum.Ticket
                UpdateTicketIssuing(myIssuing, login, shift, transaction)
            Case Else
                UpdateIssuingReceiptDuplicate(myIssuing, login)
        End Select

    End Sub

    ''' <summary>
    ''' Applies the operator's choice for an issuing that is in error or in progress. For tickets,
    ''' the context is rebuilt from the operation counters to find the current request. MediaRetry
    ''' puts the request back as MEDIA_RETRY. Other modes cancel it and, for tickets, advance the
    ''' counters through TerminateRequest so that polling moves on to the next piece.
    ''' </summary>
    Public Overrides Function ContinueIssuing(login As LoginView _
                                              , shift As ShiftView _
                                              , transaction As TransactionView _
                                              , issuing As IssuingView _
                                              , mode As IssuingStatusManagementModeEnum _
                                              , message As String) As ValidationView

        Dim myIssuing As InternalIssuingView = CType(issuing, InternalIssuingView)
        If myIssuing.IssuingType = IssuingTypeEnum.Ticket Then
            Dim cntx As TicketContext = GetTicketContext(login, myIssuing.InternalRef, IsDuplicateAfterTickets(login))
            If cntx Is Nothing Then Return New ValidationView(True)
            If cntx.IssuingDone = True Then Return New ValidationView(True)

            Dim Request As GDevice.GRequest = cntx.GetRequest()
            ' No request is in process. If the fiscal device is not ready and the operator did not
            ' ask to retry, the current piece is counted as done and its waiting request is
            ' deleted, so issuing can move past it.
            If Request Is Nothing Then

                If Not IsFiscalDeviceReady Then
                    'Que faire dans le cas où la requête est perdue et l'imprimante non prête
                    If mode <> IssuingStatusManagementModeEnum.MediaRetry Then
                        cntx.TerminateOpe()
                        Request = cntx.GetRequestInWait()
                        If Request IsNot Nothing Then
                            Request.DeleteWait()
                        End If
                    End If
                End If

                Return New ValidationView(True)
            End If
            Select Case myIssuing.Status
                Case IssuingStatusEnum.Issuing
                    ' A request that is still running is flagged CANCELING for the device layer to
                    ' act on. The counters are not advanced here.
                    Request.Status = GDevice.GDeclaration.ERequestStatus.CANCELING
                    Request.UpdateInProcess()
                Case IssuingStatusEnum.InError
                    ' Bitwise test on the flags offered to the operator; only issuings whose
                    ' message allowed MediaRetry take this branch.
                    If issuing.MessageManagementMode And IssuingStatusManagementModeEnum.MediaRetry Then
                        ' Errors are logged only for originals, not duplicates. A retry is logged
                        ' with source Sale, and a cancel with source Cancel and the operator's
                        ' message.
                        If Not cntx.WaitDuplicate Then
                            If mode = IssuingStatusManagementModeEnum.MediaRetry Then
                                LogError(Request, cntx.SOpe, GSale.GSError.SErrorSource.Sale, Nothing)
                            Else
                                LogError(Request, cntx.SOpe, GSale.GSError.SErrorSource.Cancel, message)
                            End If
                        End If

                        If mode = IssuingStatusManagementModeEnum.MediaRetry Then
                            Request.Status = GDevice.GDeclaration.ERequestStatus.MEDIA_RETRY
                            Request.UpdateInProcess()
                        Else
                            CancelRequest(Request)
                            TerminateRequest(Request, cntx.WaitDuplicate, cntx.SOpe)
                        End If
                    ElseIf Not issuing.MessageManagementMode And IssuingStatusManagementModeEnum.Ignore Then
                        CancelRequest(Request)
                        TerminateRequest(Request, cntx.WaitDuplicate, cntx.SOpe)
                    End If
            End Select
        Else
            ' Receipts and duplicates on demand are found by their stored request code and printer
            ' codes. If the request has already left the in-process queue, there is nothing to
            ' continue.
            Dim Request As New GDevice.GRequest
            If MyGDevice.FindRequestInProcess(MyGSale.SCashState.CashDeskCode _
                                              , New GBString(myIssuing.RequestCode) _
                                              , myIssuing.LocalPrinterCode _
                                              , myIssuing.DistantPrinterCode _
                                              , Request) = False Then
                Return New ValidationView(True)
            End If
            If mode = IssuingStatusManagementModeEnum.MediaRetry Then
                Request.Status = GDevice.GDeclaration.ERequestStatus.MEDIA_RETRY
                Request.UpdateInProcess()
            Else
                CancelRequest(Request)
            End If
        End If
        Return New ValidationView(True)
    End Function

#Region " GETDUPLICATETICKETATTRIBUTETYPES "
    ''' <summary>
    ''' Offers two bounded integer attributes for choosing a sub-range of the printed tickets by
    ''' control number. No attributes are offered when there is no control number or fewer than two
    ''' tickets. Example: NumControlTicket 100 and Quantity 3 give bounds 100..102, with defaults
    ''' 100 and 102.
    ''' </summary>
    Public Overrides Function GetDuplicateTicketAttributeTypes(login As LoginView, shift As ShiftView _
                                                               , transaction As TransactionView _
                                                               , productOperation As ProductOperationView) As AttributeTypeView()

        Dim SOpe As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, SOpe) = False Then Return Nothing
        If SOpe.Quantity <= 0 Or SOpe.NumControlTicket = 0 Then Return Nothing
        If SOpe.Quantity = 1 Then Return Nothing
        Dim FirstTicketNum As Integer = SOpe.NumControlTicket
        Dim LastTicketNum As Integer = SOpe.NumControlTicket + SOpe.Quantity - 1
        ' The range text is appended to both labels, so the operator sees the allowed bounds.
        Dim sfilter As String = String.Format(" {0}..{1}", FirstTicketNum, LastTicketNum)
        Dim aItemFirst As New NumericAttributeTypeView(_attributeFirstDuplicateId,
                                                       FindMsg(LabelEnum.FirstDuplicateId) + sfilter,
                                                       FirstTicketNum,
                                                       AttributeValueRestrictionsEnum.LowerBound Or AttributeValueRestrictionsEnum.UpperBound,
                                                       FirstTicketNum,
                                                       LastTicketNum,
                                                       NumericAttributeTypeEnum.Integer)

        Dim aItemLast As New NumericAttributeTypeView(_attributeLastDuplicateId,
                                                       FindMsg(LabelEnum.LastDuplicateId) + sfilter,
                                                       LastTicketNum,
                                                       AttributeValueRestrictionsEnum.LowerBound Or AttributeValueRestrictionsEnum.UpperBound,
                                                       FirstTicketNum,
                                                       LastTicketNum,
                                                       NumericAttributeTypeEnum.Integer)
        Return New AttributeTypeView() {aItemFirst, aItemLast}
    End Function

    ''' <summary>
    ''' Attribute ids shared with StartDuplicateTicketIssuing, which reads the operator's values
    ''' back by these ids.
    ''' </summary>
    Const _attributeFirstDuplicateId As String = "FirstDuplicateId"
    Const _attributeLastDuplicateId As String = "LastDuplicateId"



#End Region
#Region " VALIDATEDUPLICATETICKETISSUING "
    ''' <summary>
    ''' Runs every check that StartDuplicateTicketIssuing depends on, without creating requests. The
    ''' operation must exist, must not be a voucher operation and must have printed media. Its
    ''' ticket must be found, along with a duplicate support with a valid printer and a source for
    ''' the duplicate format, using PrepareDuplicate in check-only mode.
    ''' </summary>
    Public Overrides Function ValidateDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView

        Dim SOpe As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, SOpe) = False Then Return New ValidationView(False, GetExceptionString())

        'Anullierung kann nicht duplizier werden
        If MyGSale.IsVoucherOperation(SOpe.OperationType) Then
            Return New ValidationView(False, FindMsg(LabelEnum.ErrDuplicateOrderVoucherOperation))
        End If

        'Das Bon wurde noch nicht ausgegeben
        If SOpe.Quantity <= 0 Or SOpe.RealNumberOfPrinted <= 0 Then
            Return New ValidationView(False, FindMsg(LabelEnum.ErrDuplicate_TicketNotPrinted))
        End If

        'ticket
        Dim gticket As GTicket = HelperModule.GetGTicket(GGBasic.FormatId(SOpe.CompanyCode, SOpe.PriceGroupCode), GGBasic.FormatId(SOpe.TicketCompanyCode, SOpe.TicketCode, SOpe.Usage))
        If gticket Is Nothing Then Return New ValidationView(False, GetExceptionString())

        Dim supportCode As GCodeAndCompany = FindDuplicateSupportCode(login, SOpe)
        If supportCode Is Nothing Then Return New ValidationView(False, FindMsg(LabelEnum.ErrNoDuplicateSupport))

        Dim pps As PrinterAndPaperStruct = FindPrinterAndPaper(supportCode.CompanyCode, supportCode.Code, SupportTypeEnum.ISSUING)
        If Not pps.Valid Then Return New ValidationView(False, pps.ErrorMessage)

        Dim Drequest As GRequest = Nothing
        Dim DPrintingFormat As GPrintingFormat = Nothing
        If PrepareDuplicate(login, SOpe, gticket, Drequest, DPrintingFormat, True) = False Then Return New ValidationView(False, FindMsg(LabelEnum.ErrNoDuplicateFormat))

        Return New ValidationView(True)

    End Function
#End Region

#Region " STARTDUPLICATETICKETISSUING "
    ''' <summary>
    ''' Creates one print request for each selected ticket and returns an issuing for each. Both
    ''' attributes must be positive; a reversed pair is swapped, and a pair outside the printed
    ''' range is ignored so the whole range is used. Example: control numbers 100..104 with
    ''' attributes 104 and 102 give 102..104, which become orders 3..5.
    ''' </summary>
    Public Overrides Function StartDuplicateTicketIssuing(login As LoginView _
                                                          , shift As ShiftView _
                                                          , transaction As TransactionView _
                                                          , productOperation As ProductOperationView _
                                                          , attributes As AttributeView()) As IssuingView()

        'Verification du ProductOperation
        Dim Sope As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, Sope) = False Then Return Nothing

        'Le bon a été imprimé
        If Sope.Quantity <= 0 Or Sope.RealNumberOfPrinted <= 0 Then Return Nothing

        Dim FirstTicketNum, LastTicketNum As Integer
        FirstTicketNum = Sope.NumControlTicket
        LastTicketNum = Sope.NumControlTicket + Sope.Quantity - 1

        Dim FirstTicketNumAttribute As Integer
        Dim LastTicketNumAttribute As Integer

        If attributes IsNot Nothing Then
            For Each attr As AttributeView In attributes
                If attr.AttributeTypeId = _attributeFirstDuplicateId Then
                    Try
                        ' A value that does not convert leaves 0, which makes the range check fall
                        ' back to all printed tickets.
                        FirstTicketNumAttribute = attr.Value
                    Catch ex As Exception
                        'NOP
                    End Try
                ElseIf attr.AttributeTypeId = _attributeLastDuplicateId Then
                    Try
                        LastTicketNumAttribute = attr.Value
                    Catch ex As Exception
                        'NOP
                    End Try
                End If
            Next
        End If

        If FirstTicketNumAttribute > 0 And LastTicketNumAttribute > 0 Then
            If FirstTicketNumAttribute > LastTicketNumAttribute Then
                Dim tmp As Integer = FirstTicketNumAttribute
                FirstTicketNumAttribute = LastTicketNumAttribute
                LastTicketNumAttribute = tmp
            End If
            If FirstTicketNumAttribute >= FirstTicketNum And LastTicketNumAttribute <= LastTicketNum Then
                FirstTicketNum = FirstTicketNumAttribute
                LastTicketNum = LastTicketNumAttribute
            End If
        End If

        Dim iFirst, iLast As Integer
        ' Converts control numbers to 1-based orders within the operation, the numbering used by
        ' request codes and MoreInfo ranges.
        iFirst = FirstTicketNum - Sope.NumControlTicket + 1
        iLast = LastTicketNum - Sope.NumControlTicket + 1

        Dim DPrintingFormat As GPrintingFormat = Nothing
        Dim MainSOperation As New GSOperation

        'Edit du ticket principal
        MyGData.MainTicketToEdit.MinUnit = 0
        MyGData.MainTicketToEdit.Code.Value = ""
        MyGData.MainTicketToEdit.Label.Value = ""
        If MyGSale.IsLinkOperation(Sope.OperationType) AndAlso MyGSale.FindSOperation(Sope.MainInternalRef, MainSOperation) Then
            MyGData.MainTicketToEdit.MinUnit = MainSOperation.Usage
            MyGData.MainTicketToEdit.Code.Value = MainSOperation.TicketCode.Value
            MyGData.MainTicketToEdit.Label.Value = MainSOperation.TicketLabel.Value
        End If
        Dim priceGroupId As String = Nothing
        If Not String.IsNullOrEmpty(Sope.PriceGroupCode.Value) Then
            priceGroupId = GGBasic.FormatId(Sope.CompanyCode, Sope.PriceGroupCode)
        End If
        ' The ticket is looked up without a price group when the operation has none. If no ticket
        ' is found, the whole duplicate run stops.
        MyGData.TicketToEdit = HelperModule.GetGTicket(priceGroupId, GGBasic.FormatId(Sope.TicketCompanyCode, Sope.TicketCode, Sope.TicketMinUnit))

        If MyGData.TicketToEdit Is Nothing Then Return Nothing
        SetGlobalGDataForPrinting(Sope)

        Dim IssuingList As New List(Of InternalIssuingView)
        ' Each duplicate gets a fresh request and is typed Receipt, so UpdateIssuing follows it by
        ' request code. A failure to prepare or edit stops the loop but keeps the issuings already
        ' created.
        For i As Integer = iFirst To iLast
            'request
            Dim Drequest As New GRequest

            If PrepareDuplicate(login, Sope, MyGData.TicketToEdit, Drequest, DPrintingFormat, False) = False Then Exit For

            ' The -D suffix tells the duplicate apart from the original ticket's request for the
            ' same order.
            Drequest.Code.Value = MakeDuplicateRequestCode(Sope, i)
            Drequest.Description = String.Format("{0} {1} ({2})", FindMsg(LabelEnum.Duplicate), Sope.TicketLabel.Value, i)

            SetNumTicketToEdit(MainSOperation, Sope, i)
            ' Passing True lets InfoToEdit copy the stored serial and parent serial numbers into
            ' the duplicate request.
            InfoToEdit(Drequest, Sope, i, True)
            Drequest.BatchNumOrder = i
            ' BatchQuantity is the last order, not the count: orders 3..5 print as 3, 4 and 5 of
            ' 5.
            Drequest.BatchQuantity = iLast

            If DPrintingFormat.PrepareToEdit(Drequest, False) = False Then Exit For

            Dim issuing As New InternalIssuingView(IssuingTypeEnum.Receipt)
            issuing.Status = IssuingStatusEnum.None
            issuing.RequestCode = Drequest.Code.Value
            issuing.DistantPrinterCode = Drequest.DistantPrinterCode
            issuing.LocalPrinterCode = Drequest.LocalPrinterCode
            issuing.SupportId = FindDuplicateSupportCode(login, Sope)

            IssuingList.Add(issuing)

        Next
        If IssuingList.Count = 0 Then Return Nothing
        Dim list(0 To IssuingList.Count - 1) As InternalIssuingView
        IssuingList.CopyTo(list)
        Return list

    End Function
#End Region

    ''' <summary>
    ''' Cancels this cash desk's queued device requests, then closes every printing sale operation
    ''' of the transaction. An operation with tickets left gets an Abort error at its first
    ''' unprinted ticket and is marked fully printed and duplicated. One with only duplicates left
    ''' is marked complete. Example: Quantity 4, printed 1 and NumControlTicket 200 log ticket 201
    ''' and set printed to 4.
    ''' </summary>
    Public Overrides Function ClearIssuingWaitingQueue(login As LoginView, shift As ShiftView, transaction As TransactionView, message As String) As ValidationView
        MyGDevice.CancelRequest(MyGSale.SCashState.CashDeskCode.Value + "_*.*")

        Dim SOpeList As New List(Of GSale.GSOperation)
        MyGSale.SCashState.FindAllSOperationsFromTransactionEx(transaction.Id, FindFirstSOperationFromTransactionModeEnum.ONLY_PRINTING, SOpeList)
        For Each sope As GSOperation In SOpeList
            If MyGSale.IsSaleOperation(sope.OperationType) Then
                If Not sope.NumberOfPrinted = -2 AndAlso sope.NumberOfPrinted < sope.Quantity Then
                    Dim SError As New GSale.GSError
                    With SError
                        ' Without an operator message, the standard stop-issuing text is logged.
                        If String.IsNullOrEmpty(message) Then
                            .Label.Value = FindMsg(LabelEnum.StopIssuing)
                        Else
                            .Label.Value = message
                        End If
                        .TicketNumber = sope.NumControlTicket + sope.NumberOfPrinted
                    End With
                    AddNewSError(SError, sope, GSale.GSError.SErrorSource.Abort)
                    sope.NumberOfPrinted = sope.Quantity
                    If sope.NumberOfDuplicate <> -2 Then sope.NumberOfDuplicate = sope.Quantity
                    sope.Update(False)
                ElseIf Not sope.NumberOfDuplicate = -2 AndAlso sope.NumberOfDuplicate < sope.Quantity Then
                    sope.NumberOfDuplicate = sope.Quantity
                    sope.Update(False)
                End If
            End If
        Next
        Return New ValidationView(True)

    End Function

    ''' <summary>
    ''' Picks the next piece to issue from the operation counters and returns its order, support and
    ''' printers. With bDuplicataAfterTickets, a duplicate is due only once all tickets are printed;
    ''' otherwise one is due whenever duplicates lag behind tickets. Example: with Quantity 2,
    ''' printed 1 and duplicates 0, interleaved mode gives the duplicate of order 1, while
    ''' after-tickets mode gives ticket 2.
    ''' </summary>
    Private Function GetTicketContext(login As LoginView, InternalRef As Double, bDuplicataAfterTickets As Boolean) As TicketContext


        Dim LocalPrinterCode, DistantPrinterCode As Short
        Dim bDuplicata As Boolean = False
        Dim Request As New GDevice.GRequest
        Dim supportId As GCodeAndCompany = Nothing
        Dim SOpe As New GSOperation
        If MyGSale.FindSOperation(InternalRef, SOpe) = False Then Return Nothing


        ' A finished operation returns a context flagged done, so callers stop without looking for
        ' a request.
        If SOpe.NumberOfPrinted = SOpe.Quantity AndAlso (SOpe.NumberOfDuplicate = -2 OrElse SOpe.NumberOfDuplicate = SOpe.Quantity) Then
            Return New TicketContext() With {.SOpe = SOpe, .IssuingDone = True}
        End If

        'Verifie si le bon a ete imprimé ou pour savoir si c'est un duplicata
        If SOpe.NumberOfDuplicate <> -2 Then
            If bDuplicataAfterTickets Then
                bDuplicata = (SOpe.NumberOfPrinted = SOpe.Quantity)
            Else
                bDuplicata = (SOpe.NumberOfDuplicate < SOpe.NumberOfPrinted)
            End If
        End If

        Dim numOrder As Short
        If bDuplicata Then
            numOrder = SOpe.NumberOfDuplicate + 1
            supportId = FindDuplicateSupportCode(login, SOpe)
            ' Without a duplicate support, or without a valid printer for it, the duplicate is
            ' dropped and the next ticket is issued instead.
            If supportId IsNot Nothing Then

                Dim pps As PrinterAndPaperStruct = FindPrinterAndPaper(supportId.CompanyCode, supportId.Code, SupportTypeEnum.ISSUING)

                If Not pps.Valid Then
                    bDuplicata = False
                Else
                    LocalPrinterCode = pps.Printer.LocalPrinterCode
                    DistantPrinterCode = pps.Printer.DistantPrinterCode
                End If
            Else
                bDuplicata = False
            End If
        End If

        ' The sale support entry covering the order gives the support and printers. When no entry
        ' covers it, Nothing is returned, and the callers treat issuing as finished.
        If bDuplicata = False Then
            numOrder = SOpe.NumberOfPrinted + 1
            Dim supportSope As New GSSaleSupport
            If SOpe.FindSSaleSupport(numOrder, supportSope) = False Then Return Nothing
            supportId = New GCodeAndCompany(supportSope.SupportCode.Value, supportSope.CompanyCode.Value)
            LocalPrinterCode = supportSope.LocalPrinterCode
            DistantPrinterCode = supportSope.DistantPrinterCode
        End If

        Return New TicketContext() With {.SOpe = SOpe, .IssuingDone = False, .NumOrder = numOrder, .WaitDuplicate = bDuplicata, .SupportId = supportId, .LocalPrinterCode = LocalPrinterCode, .DistantPrinterCode = DistantPrinterCode}

    End Function

    ''' <summary>
    ''' Brings the issuing view up to date with the device queue for the current piece. Message
    ''' fields are cleared first, so a resolved error does not linger. Each completed request is
    ''' terminated and the loop moves on to the next piece in the same call, so one poll can report
    ''' several tickets; any other status ends the poll.
    ''' </summary>
    Private Sub UpdateTicketIssuing(issuing As InternalIssuingView _
                                    , login As LoginView, shift As ShiftView, transaction As TransactionView)
        issuing.IssuingQuantity = 0
        issuing.IssuingDuplicateTicketQuantity = 0
        issuing.MessageId = Nothing
        issuing.MessageManagementMode = IssuingStatusManagementModeEnum.None
        issuing.MessageName = Nothing
        issuing.MessageSource = Nothing
        issuing.IsPausedIssuing = False

        Do
            Dim cntx As TicketContext = GetTicketContext(login, issuing.InternalRef, IsDuplicateAfterTickets(login))
            If cntx Is Nothing Then
                issuing.Status = IssuingStatusEnum.Issued
                Exit Sub
            End If

            issuing.IssuingQuantity = cntx.SOpe.RealNumberOfPrinted
            issuing.IssuingDuplicateTicketQuantity = cntx.SOpe.RealNumberOfDuplicate

            If cntx.IssuingDone = True Then
                issuing.Status = IssuingStatusEnum.Issued
                Exit Sub
            End If

            ' No request in process means it is still waiting, was lost, or the spool is paused.
            ' The fiscal state is refreshed to tell these cases apart.
            Dim Request As GDevice.GRequest = cntx.GetRequest()
            If Request Is Nothing Then

                CheckFiscalDeviceState()

                ' With the fiscal device not ready, a waiting request is reported InError with
                ' retry or cancel offered. With no waiting request, the piece is taken as gone and
                ' the issuing is reported Issued.
                If Not IsFiscalDeviceReady Then
                    'Que faire dans le cas où la requête est perdue et l'imprimante non prête

                    Request = cntx.GetRequestInWait()
                    If Request Is Nothing Then
                        issuing.Status = IssuingStatusEnum.Issued
                        Exit Sub
                    End If

                    issuing.Status = IssuingStatusEnum.InError

                    ' The state is set at this point, because IsFiscalDeviceReady is False only
                    ' after CheckFiscalDeviceState has stored one.
                    issuing.MessageId = _fiscalDeviceState.ErrorCode.ToString
                    issuing.MessageSource = MakeMessageTicketSource(cntx)
                    issuing.MessageName = FindMsg(LabelEnum.ErrFiscalDeviceNotReady) + " " + _fiscalDeviceState.Description
                    issuing.MessageManagementMode = IssuingStatusManagementModeEnum.MediaRetry Or IssuingStatusManagementModeEnum.Cancel
                    Exit Sub
                Else
                    ' The device is ready and nothing is in process, so the request is still
                    ' queued. Progress is reported according to whether any ticket has printed
                    ' yet.
                    If cntx.SOpe.NumberOfPrinted > 0 Then
                        issuing.Status = IssuingStatusEnum.Issuing
                    Else
                        issuing.Status = IssuingStatusEnum.None
                    End If

                    ' When paused, a second look after 50 ms decides whether the request has
                    ' really left the in-process queue before the pause is reported.
                    If bIssuingInPause Then
                        'verification que le thread spooler peut foutre la merde!!!
                        System.Threading.Thread.Sleep(50)
                        issuing.IsPausedIssuing = (cntx.GetRequest() Is Nothing)
                        Exit Sub
                    End If
                    Exit Sub
                End If
            End If

            ' A request without a serial number may be a duplicate, whose numbers must come from
            ' the stored MoreInfos before completion is handled.
            If Request.SerialNumber.Value = "" Then
                UpdateDuplicateRequest(cntx, Request)
            End If

            ' Statuses the device layer is still working on only report Issuing.
            Select Case Request.Status
                Case ERequestStatus.INITIALIZED _
                              , ERequestStatus.WAITING_FOR_DEVICE_FEEDBACK _
                              , ERequestStatus.CANCELING _
                              , ERequestStatus.START_PRINTING _
                              , ERequestStatus.CANCELED _
                              , ERequestStatus.MEDIA_RETRY
                    issuing.Status = IssuingStatusEnum.Issuing
                    Exit Sub
                ' Success. For originals, the control photo, serial number, UPIDs and any unsecure
                ' data carrier notice are recorded before TerminateRequest advances the counters
                ' and deletes the request; duplicates skip this recording. The operation is
                ' complete when printed equals Quantity and duplicates are disabled or equal its
                ' absolute value. Otherwise the loop fetches the next piece.
                Case ERequestStatus.SUPPORT_ADDED
                    'OK
                    If Not cntx.WaitDuplicate Then
                        HandleControlPhoto(issuing, cntx, Request)

                        If Not String.IsNullOrWhiteSpace(Request.SerialNumber.Value) Then
                            AddSerialNumberAndUPID(Request, cntx.SOpe, cntx.NumOrder)
                        End If

                        If Request.RFDataCarrier IsNot Nothing Then
                            Select Case Request.NotifyNotSecure
                                Case GDevice.GDeclaration.NotifyNotSecureEnum.NotifyInformation
                                    issuing.InformationMessage = String.Format(FindMsg(LabelEnum.UnsecureDatacarrierInformation), Request.RFDataCarrier.Descriptor.ToStringWithLuhnNumber)
                                Case GDevice.GDeclaration.NotifyNotSecureEnum.NotifyWarning
                                    issuing.WarningMessage = String.Format(FindMsg(LabelEnum.UnsecureDatacarrierWarning), Request.RFDataCarrier.Descriptor.ToStringWithLuhnNumber)
                            End Select
                        End If
                    End If

                    TerminateRequest(Request, cntx.WaitDuplicate, cntx.SOpe)
                    If cntx.SOpe.NumberOfPrinted = cntx.SOpe.Quantity AndAlso (cntx.SOpe.NumberOfDuplicate = -2 OrElse cntx.SOpe.NumberOfDuplicate = Math.Abs(cntx.SOpe.Quantity)) Then
                        issuing.Status = IssuingStatusEnum.Issued
                        issuing.IssuingQuantity = cntx.SOpe.RealNumberOfPrinted
                        issuing.IssuingDuplicateTicketQuantity = cntx.SOpe.RealNumberOfDuplicate

                        Exit Sub
                    Else
                        Continue Do
                    End If
                ' Unprocessable support leaves the issuing running, with a message the caller must
                ' manage.
                Case ERequestStatus.TEMPORARY_UNPROCESSABLE_SUPPORT _
                              , ERequestStatus.UNPROCESSABLE_SUPPORT
                    issuing.Status = IssuingStatusEnum.Issuing
                    issuing.MessageId = Request.Status.ToString()
                    issuing.MessageSource = MakeMessageTicketSource(cntx)
                    issuing.MessageName = MakeMessageTicketName(login, Request, cntx)
                    issuing.MessageManagementMode = IssuingStatusManagementModeEnum.ToBeManaged
                    Exit Sub
                ' Hard device errors are logged with source Cancel for originals, and reported
                ' InError for the caller to manage.
                Case ERequestStatus.SUPPORT_ACTION_REFUSED _
                                , ERequestStatus.SUPPORT_ACTION_TIMEOUT _
                                , ERequestStatus.WRITE_ERROR _
                                , ERequestStatus.PRINTER_ERROR _
                                , ERequestStatus.TRASHCAN_FULL _
                                , ERequestStatus.UNKNOWN_CARDS _
                                , ERequestStatus.SUPPORT_DISABLED
                    If Not cntx.WaitDuplicate Then
                        LogError(Request, cntx.SOpe, GSale.GSError.SErrorSource.Cancel, Nothing)
                    End If
                    issuing.Status = IssuingStatusEnum.InError
                    issuing.MessageId = Request.Status.ToString()
                    issuing.MessageSource = MakeMessageTicketSource(cntx)
                    issuing.MessageName = MakeMessageTicketName(login, Request, cntx)
                    issuing.MessageManagementMode = IssuingStatusManagementModeEnum.ToBeManaged
                    Exit Sub
                ' Any other status offers the operator MediaRetry or Cancel, which ContinueIssuing
                ' then handles.
                Case Else
                    issuing.Status = IssuingStatusEnum.InError
                    issuing.MessageId = Request.Status.ToString()
                    issuing.MessageSource = MakeMessageTicketSource(cntx)
                    issuing.MessageName = MakeMessageTicketName(login, Request, cntx)
                    issuing.MessageManagementMode = IssuingStatusManagementModeEnum.MediaRetry Or IssuingStatusManagementModeEnum.Cancel
                    Exit Sub
            End Select
        Loop

    End Sub

    ''' <summary>
    ''' Fills a duplicate request with the serial and parent serial stored on the original sale. A
    ''' duplicate context reads its own operation. A printing request on a local printer of the
    ''' duplicate type reads the main operation instead. Both values are looked up at the context's
    ''' order, and the request is saved only if one of them was found.
    ''' </summary>
    Private Sub UpdateDuplicateRequest(cntx As TicketContext, Request As GDevice.GRequest)
        Dim DupSOpe As GSOperation = Nothing

        If cntx.WaitDuplicate Then
            DupSOpe = cntx.SOpe
        ElseIf Request.RequestType = ERequestType.PRINTING Then
            Dim printer As GPrinter = GPrinter.GetPrinter(Request.LocalPrinterCode)
            If printer IsNot Nothing AndAlso printer.IsLocal AndAlso printer.PrinterType.Code = GDevice.GDeclaration.EPrinterType.DUPLICATE Then
                Dim SOpeOriginal As New GSOperation
                If MyGSale.FindSOperation(cntx.SOpe.MainInternalRef, SOpeOriginal) Then
                    DupSOpe = SOpeOriginal
                End If
            End If
        End If

        If DupSOpe IsNot Nothing Then
            Dim SInfo As New GSSaleMoreInfo
            Dim sCode As New GBString
            Dim sNum As New GBInteger

            sCode.Value = SNCODE
            sNum.Value = cntx.NumOrder
            Dim updated As Boolean = False
            If DupSOpe.FindSSaleMoreInfo(sCode, sNum, SInfo) Then
                Request.SerialNumber.Value = SInfo.Info.Value
                updated = True
            End If
            sCode.Value = PSERNUM
            sNum.Value = cntx.NumOrder
            If DupSOpe.FindSSaleMoreInfo(sCode, sNum, SInfo) Then
                ' The first ticket code is created if missing, so the parent serial has somewhere
                ' to go; the collection is indexed from 1.
                If Request.RTicketsCodes Is Nothing Then Request.RTicketsCodes = New GCollectionGRTicketCode
                If Request.RTicketsCodes.Count = 0 Then
                    Dim RTicket As New GRTicketCode
                    Request.RTicketsCodes.Add(RTicket)
                End If
                Request.RTicketsCodes.Item(1).PermissionSerialNumber = SInfo.Info.Value
                updated = True
            End If
            If updated Then
                Request.LogMessage = "UpdateDuplicateRequest"
                Request.UpdateInProcess()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A ticket without a control number is not reported as controlled. Otherwise access control
    ''' decides, by company, ticket code and usage.
    ''' </summary>
    Private Function CheckTicketControlled(SOpe As GSOperation) As Boolean
        If SOpe.NumControlTicket = 0 Then
            Return False
        End If
        Return GAccessControl.IsTicketControlled(New GBasic.GTicketCodeUsage(SOpe.TicketCompanyCode.Value, SOpe.TicketCode.Value, SOpe.Usage))
    End Function

    ''' <summary>
    ''' Returns the file name of the photo for this ticket order. Only SALE and RENEWAL operations
    ''' qualify. The first File-type MoreInfo at the context's order wins if its code matches the
    ''' configured photo control code, or any such MoreInfo wins when no code is configured.
    ''' </summary>
    Private Function FindMoreInfoPhoto(cntx As TicketContext) As String
        If cntx.SOpe.OperationType <> GSale.GDeclaration.EOperation.SALE AndAlso cntx.SOpe.OperationType <> GSale.GDeclaration.EOperation.RENEWAL Then
            Return Nothing
        End If

        Dim info As New GSSaleMoreInfo
        Dim infos As New List(Of GSSaleMoreInfo)

        cntx.SOpe.FindAllSSaleMoreInfos(infos)
        For Each info In infos
            Dim moreInfo As GMoreInfo = HelperModule.GetGMoreInfo(GGBasic.FormatId(cntx.SOpe.CompanyCode, info.Code))
            If moreInfo IsNot Nothing _
                    AndAlso moreInfo.MIType = GData.GDeclaration.EMoreInfoType.File _
                    AndAlso cntx.NumOrder = info.NumOrder _
                    AndAlso (moreInfo.Code.Value = MyGSDControl.MoreInfoPhotoControl _
                    OrElse MyGSDControl.MoreInfoPhotoControl = "") Then
                ' Ends the MoreInfo search before the early return.
                MyGSale.EndFindSSaleMoreInfo()
                Return info.Info.Value
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Polls a receipt or duplicate request by its stored code. A request that has left the
    ''' in-process queue is checked again after 50 ms; if it is still absent it counts as Issued,
    ''' and when issuing is paused it is also flagged as paused. A request still in the wait queue
    ''' keeps status None.
    ''' </summary>
    Private Sub UpdateIssuingReceiptDuplicate(issuing As InternalIssuingView, login As LoginView)
        issuing.IssuingQuantity = 0
        issuing.IssuingDuplicateTicketQuantity = 0
        issuing.MessageId = Nothing
        issuing.MessageManagementMode = IssuingStatusManagementModeEnum.None
        issuing.MessageName = Nothing
        issuing.MessageSource = Nothing
        issuing.IsPausedIssuing = False

        issuing.Status = IssuingStatusEnum.None
        Dim Request As GRequest = issuing.GetRequest()
        If Request Is Nothing Then
            If bIssuingInPause Then
                'verification que le thread spooler peut foutre la merde!!!
                System.Threading.Thread.Sleep(50)
                Request = issuing.GetRequest()
                If Request Is Nothing Then
                    issuing.IsPausedIssuing = True
                    issuing.Status = IssuingStatusEnum.Issued
                    Return
                End If
            Else
                If issuing.IsRequestInWait() Then
                    Return
                Else
                    'verification que le thread spooler peut foutre la merde!!!
                    System.Threading.Thread.Sleep(50)
                    Request = issuing.GetRequest()
                    If Request Is Nothing Then
                        issuing.Status = IssuingStatusEnum.Issued
                        Return
                    End If
                End If
            End If
        End If

        Select Case Request.Status
            Case ERequestStatus.INITIALIZED _
                            , ERequestStatus.WAITING_FOR_DEVICE_FEEDBACK _
                            , ERequestStatus.CANCELING _
                            , ERequestStatus.START_PRINTING _
                            , ERequestStatus.CANCELED _
                            , ERequestStatus.MEDIA_RETRY
                issuing.Status = IssuingStatusEnum.Issuing
            ' Unlike tickets, unprocessable support is cancelled automatically here, and the
            ' issuing keeps running.
            Case ERequestStatus.TEMPORARY_UNPROCESSABLE_SUPPORT _
                            , ERequestStatus.UNPROCESSABLE_SUPPORT
                Request.Status = ERequestStatus.CANCELING
                Request.UpdateInProcess()
                issuing.Status = IssuingStatusEnum.Issuing
            ' Each request is one receipt or duplicate, so completion deletes the request from the
            ' queue and sets the quantity to 1.
            Case ERequestStatus.SUPPORT_ADDED
                'OK
                Request.DeleteInProcess(False)
                issuing.IssuingQuantity = 1
                issuing.Status = IssuingStatusEnum.Issued

                Return
            ' Other statuses offer MediaRetry or Retry, and ContinueIssuing retries or cancels by
            ' request code.
            Case Else
                issuing.Status = IssuingStatusEnum.InError
                issuing.MessageId = Request.Status.ToString()
                issuing.MessageSource = MakeMessageSource(issuing, Request)
                issuing.MessageName = MakeMessageName(login, Request, issuing)
                issuing.MessageManagementMode = IssuingStatusManagementModeEnum.MediaRetry Or IssuingStatusManagementModeEnum.Retry
        End Select

    End Sub

    ''' <summary>
    ''' Builds the source label from the localized Duplicate or Ticket text, the ticket label and
    ''' the control number of the current order. Example: NumControlTicket 100 and NumOrder 3 show
    ''' number 102.
    ''' </summary>
    Private Function MakeMessageTicketSource(cntx As TicketContext) As String
        Dim msg As String
        If cntx.WaitDuplicate Then
            msg = FindMsg(LabelEnum.Duplicate)
        Else
            msg = FindMsg(LabelEnum.Ticket)
        End If
        msg += " " + cntx.SOpe.TicketLabel.Value + " (" + (cntx.SOpe.NumControlTicket + cntx.NumOrder - 1).ToString + ")"
        Return msg
    End Function

    ''' <summary>
    ''' Builds the operator message. It starts with the device status text, adds the number to check
    ''' for INVALID_NUMBERING, and adds any extra status text in parentheses except for
    ''' unprocessable support. On a new line it adds the printer name and support label when they
    ''' are found.
    ''' </summary>
    Private Function MakeMessageTicketName(login As LoginView, Request As GRequest, cntx As TicketContext) As String
        Dim gsupport As GSupport = HelperModule.GetGSupport(GGBasic.FormatId(New GBString(cntx.SupportId.CompanyCode), New GBString(cntx.SupportId.Code)))
        Dim gprinter As GPrinter = GPrinter.GetPrinter(Request.LocalPrinterCode)

        Dim msg As String
        msg = Request.GetStatus()

        If Request.Status = ERequestStatus.INVALID_NUMBERING Then
            msg = msg & " : " & Request.SerialNumberToCheck.Value
        End If

        If Request.StatusText <> "" And Request.Status <> ERequestStatus.UNPROCESSABLE_SUPPORT And Request.Status <> ERequestStatus.TEMPORARY_UNPROCESSABLE_SUPPORT Then
            msg = msg + " (" + Request.StatusText + ")"
        End If

        If msg <> String.Empty Then
            msg = msg + vbNewLine
        End If

        If gprinter IsNot Nothing Then msg = msg + gprinter.PrinterName + ","
        If gsupport IsNot Nothing Then 'theoriquement il y aura toujours un GSupport : since mobilé!!!
            msg = msg + " " + MyGData.GetLabel(gsupport)
        End If

        Return msg
    End Function

    ''' <summary>
    ''' Only receipts and duplicates on demand get a label; other types return an empty string.
    ''' </summary>
    Private Function MakeMessageSource(issuing As InternalIssuingView, Request As GRequest) As String
        Dim str As String = String.Empty
        Select Case issuing.IssuingType
            Case IssuingTypeEnum.Receipt
                str = FindMsg(LabelEnum.Receipt)
            Case IssuingTypeEnum.DuplicateOnDemand
                str = FindMsg(LabelEnum.Duplicate)

        End Select

        Return str

    End Function

    ''' <summary>
    ''' Same layout as MakeMessageTicketName, used for receipts and duplicates, except that the
    ''' status text is added for every status and without parentheses.
    ''' </summary>
    Private Function MakeMessageName(login As LoginView, Request As GRequest, issuing As InternalIssuingView) As String
        Dim gsupport As GSupport = HelperModule.GetGSupport(GGBasic.FormatId(New GBString(issuing.SupportId.CompanyCode), New GBString(issuing.SupportId.Code)))
        Dim gprinter As GPrinter = GPrinter.GetPrinter(Request.LocalPrinterCode)

        Dim msg As String
        msg = Request.GetStatus()
        If Request.Status = ERequestStatus.INVALID_NUMBERING Then
            msg = msg & " : " & Request.SerialNumberToCheck.Value
        End If

        If Request.StatusText <> "" Then
            msg = msg + " " + Request.StatusText
        End If

        If msg <> String.Empty Then
            msg = msg + vbNewLine
        End If
        msg = msg + gprinter.PrinterName + ","
        If gsupport IsNot Nothing Then 'theoriquement il y aura toujours un GSupport : since mobilé!!!
            msg = msg + " " + MyGData.GetLabel(gsupport)
        End If

        Return msg
    End Function

    ''' <summary>
    ''' Logs a device error on the operation. The ticket number is the control number of the next
    ''' unprinted ticket: control number 100 with 2 printed logs 102. The label is the caller's
    ''' message, or else the status text, or else the status description flattened to one line.
    ''' </summary>
    Private Sub LogError(Request As GDevice.GRequest, SOpe As GSOperation, source As GSale.GSError.SErrorSource, message As String)
        Dim SError As New GSale.GSError
        With SError
            .ErrorCode = Request.Status
            .TicketNumber = SOpe.NumControlTicket + SOpe.NumberOfPrinted
            .PrinterCode = Request.LocalPrinterCode
            ' Printer details are looked up only for a positive local printer code.
            If Request.LocalPrinterCode > 0 Then
                Dim gprinter As GPrinter = GPrinter.GetPrinter(Request.LocalPrinterCode)
                SError.PrinterLabel.Value = gprinter.PrinterName
                SError.PrinterTypeCode = gprinter.PrinterTypeCode
            End If
            If message = "" Then
                If Request.StatusText = "" Then
                    .Label.Value = Request.GetStatus.Replace(vbNewLine, " ")
                Else
                    .Label.Value = Request.StatusText
                End If
            Else
                .Label.Value = message
            End If
        End With
        AddNewSError(SError, SOpe, source)

    End Sub

    ''' <summary>
    ''' Numbers the error one above the highest existing error of the operation, so existing refs 1
    ''' and 3 give 4. The error also gets the operation's keys and the current time, and it is
    ''' written at once unless a persistence batch is open.
    ''' </summary>
    Private Sub AddNewSError(SError As GSale.GSError, SOpe As GSOperation, source As GSale.GSError.SErrorSource)

        Dim Error_ As New GSale.GSError
        Dim maxRef As Integer = 0
        Dim SErrorList As New List(Of GSale.GSError)
        SOpe.FindAllSErrors(SErrorList)
        For Each Error_ In SErrorList
            If Error_.ErrorInternalRef > maxRef Then
                maxRef = Error_.ErrorInternalRef
            End If
        Next
        With SError
            .CompanyCode.Value = SOpe.CompanyCode.Value
            .SCashState_InternalRef.Value = SOpe.SCashState_InternalRef.Value
            .InternalRef = SOpe.InternalRef
            .TransactionCode = SOpe.TransactionCode
            .ErrorInternalRef = maxRef + 1
            .ErrorDate.Value = Now
            .Source = source
            SOpe.AddNewSError(SError, (Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled))
        End With

    End Sub

    ''' <summary>
    ''' Marks the request cancelled for the device layer and waits 100 ms before returning. Callers
    ''' that also terminate the request delete it right after.
    ''' </summary>
    Private Sub CancelRequest(Request As GDevice.GRequest)

        Request.Status = ERequestStatus.CANCELED
        Request.UpdateInProcess()

        System.Threading.Thread.Sleep(100)

    End Sub

    ''' <summary>
    ''' Always advances the logical counter for the piece; the real counter advances only when media
    ''' was produced or was left unprocessable. For a real ticket, the sale support entry at the new
    ''' real count gets one more used unit. The operation is saved before the request is deleted, so
    ''' the next GetTicketContext already sees the new counters.
    ''' </summary>
    Private Sub TerminateRequest(Request As GDevice.GRequest, WaitDuplicate As Boolean, SOpe As GSOperation)

        If WaitDuplicate Then
            SOpe.NumberOfDuplicate = SOpe.NumberOfDuplicate + 1
            If Request.Status = ERequestStatus.SUPPORT_ADDED _
                Or Request.Status = ERequestStatus.UNPROCESSABLE_SUPPORT Then
                SOpe.RealNumberOfDuplicate = SOpe.RealNumberOfDuplicate + 1
            End If
        Else
            SOpe.NumberOfPrinted = SOpe.NumberOfPrinted + 1
            If Request.Status = ERequestStatus.SUPPORT_ADDED _
                Or Request.Status = ERequestStatus.UNPROCESSABLE_SUPPORT Then
                SOpe.RealNumberOfPrinted = SOpe.RealNumberOfPrinted + 1
                Dim ssupport As New GSSaleSupport
                If SOpe.FindSSaleSupport(SOpe.RealNumberOfPrinted, ssupport) Then
                    ssupport.RealQuantityUsed = ssupport.RealQuantityUsed + 1
                    SOpe.UpdateSSaleSupport(ssupport, (Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled))
                End If
            End If
        End If

        SOpe.Update(False)
        Request.DeleteInProcess(False)

    End Sub

#Region " VALIDATERECEIPTISSUING "

    ''' <summary>
    ''' Checks that the login's company defines a receipt support, that the support has a valid
    ''' printer, and that a receipt format exists for that printer type.
    ''' </summary>
    Public Overrides Function ValidateReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView

        Dim gcompany As GCompany = Nothing
        If login IsNot Nothing Then gcompany = HelperModule.GetGCompany(login.CompanyId)
        If gcompany Is Nothing OrElse String.IsNullOrEmpty(gcompany.ReceiptSupport_Code.Value) Then 'apparition des erreurs apres la validation avec le service helper
            Return New ValidationView(False, FindMsg(LabelEnum.ErrReceiptNotDefined))
        End If

        Dim pps As PrinterAndPaperStruct = FindPrinterAndPaper(gcompany.ReceiptSupport_CompanyCode.Value, gcompany.ReceiptSupport_Code.Value, SupportTypeEnum.ISSUING)
        If Not pps.Valid Then Return New ValidationView(False, pps.ErrorMessage)

        Dim DPrintingFormat As New GPrintingFormat()
        If gcompany.FindReceiptPrintingFormat(pps.Printer.PrinterTypeCode, DPrintingFormat) = False Then
            Return New ValidationView(False, FindMsg(LabelEnum.ErrReceiptNotDefined))
        End If

        Return New ValidationView(True)

    End Function

#End Region

    ''' <summary>
    ''' Builds and queues one receipt request. The code is R, the transaction id, a dash and a
    ''' counter that restarts at 0 for each new transaction: two receipts for transaction 57 get
    ''' R57-0 and R57-1. The counter advances even when a later check returns Nothing.
    ''' </summary>
    Public Overrides Function StartReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingView

        Dim DPrintingFormat As New GPrintingFormat()
        Dim DRequest As New GRequest()
        Dim billNum As String
        Static lastBill As Integer
        Static subbillNum As Integer

        Dim bill As Integer = transaction.Id

        If bill = lastBill Then
            subbillNum = subbillNum + 1
        Else
            lastBill = bill
            subbillNum = 0
        End If

        billNum = "R" + bill.ToString() + "-" + subbillNum.ToString()

        Dim gcompany As GCompany = Nothing

        If login IsNot Nothing Then gcompany = HelperModule.GetGCompany(login.CompanyId)

        If gcompany Is Nothing OrElse String.IsNullOrEmpty(gcompany.ReceiptSupport_Code.Value) Then
            Return Nothing
        End If

        Dim pps As PrinterAndPaperStruct = FindPrinterAndPaper(gcompany.ReceiptSupport_CompanyCode.Value, gcompany.ReceiptSupport_Code.Value, SupportTypeEnum.ISSUING)
        If Not pps.Valid Then Return Nothing

        If gcompany.FindReceiptPrintingFormat(pps.Printer.PrinterTypeCode, DPrintingFormat) = False Then Return Nothing
        MyGSale.PreparePrintingReceipt(bill)

        'request
        DRequest.RequestType = ERequestType.PRINTING
        DRequest.Description = FindMsg(LabelEnum.Receipt)
        DRequest.CompanyCode.Value = MyGSale.SCashState.CompanyCode.Value
        DRequest.CashDeskCode.Value = MyGSale.SCashState.CashDeskCode.Value
        DRequest.PaperSource = pps.PaperSource
        DRequest.Support = New GCodeAndCompany(gcompany.ReceiptSupport_Code.Value, gcompany.ReceiptSupport_CompanyCode.Value)
        DRequest.LocalPrinterCode = pps.Printer.LocalPrinterCode
        DRequest.DistantPrinterCode = pps.Printer.DistantPrinterCode
        DRequest.Quantity = 1
        DRequest.PrintingFormatCode.Value = DPrintingFormat.Code.Value
        DRequest.Code.Value = billNum
        DRequest.Status = ERequestStatus.INITIALIZED

        ' No issuing is returned if the format cannot prepare the request.
        If DPrintingFormat.PrepareToEdit(DRequest, False) = False Then Return Nothing

        Dim issuing As New InternalIssuingView(IssuingTypeEnum.Receipt)
        issuing.Status = IssuingStatusEnum.None
        issuing.RequestCode = DRequest.Code.Value
        issuing.DistantPrinterCode = DRequest.DistantPrinterCode
        issuing.LocalPrinterCode = DRequest.LocalPrinterCode
        issuing.SupportId = New GCodeAndCompany(gcompany.ReceiptSupport_Code.Value, gcompany.ReceiptSupport_CompanyCode.Value)

        Return issuing

    End Function

    ''' <summary>
    ''' Acts only on a barcode cancellation request whose access control supports both client codes
    ''' and UPIDs. It loads the permission ids of the given order from the database into the ticket
    ''' code, and sets the data carrier id as the serial number to check.
    ''' </summary>
    Private Sub AddUpidInRequestForBarcodeCancellation(r As GRequest, sope As GSOperation, numOrder As Integer, rticket As GRTicketCode)

        If r.RequestType = ERequestType.POSSESOR_CANCELING AndAlso
                GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing AndAlso
                GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.BLClientCode) AndAlso
                GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.BLUpid) Then

            Dim datacarrierId As String = String.Empty
            Dim upid As String = String.Empty
            Dim orderItemId As String = String.Empty
            If sope.FindPermissionIdInDB(numOrder, datacarrierId, upid, orderItemId) = True Then
                rticket.PermissionUPID = upid
                rticket.OrderItemId = orderItemId
                r.SerialNumberToCheck.Value = datacarrierId
            End If

        End If

    End Sub

    ''' <summary>
    ''' Cancels the access control permission behind a cancel-with-refund operation that prints
    ''' nothing. A permission found through the data carrier is cancelled directly and its ids are
    ''' stored on the operation; otherwise the cancellation goes through CancelFromDB. In both cases
    ''' the operation is then marked fully printed. Nothing happens unless access control supports
    ''' both UPIDs and client codes.
    ''' </summary>
    Private Sub CancelPermission(SOpe As GSOperation, login As LoginView, productOperation As ProductOperationView)

        If GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing AndAlso
                GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.BLUpid) AndAlso
                GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.BLClientCode) = True Then

            Dim serialNumber As String = String.Empty
            Dim permission As PermissionView = Nothing
            GCashDeskService.AccessControl.GDataCarrierService.MyInstance.GetDataCarrierInformationFromProductOperation(login, productOperation, serialNumber, permission)
            If permission IsNot Nothing Then
                GSDControl.GAccessControl.CurrentAccessControl.CancelPermission(login.CompanyId, permission)
                AddSerialNumberAndUPID(permission, serialNumber, productOperation)
            Else
                CancelFromDB(SOpe)
            End If
            SOpe.NumberOfPrinted = SOpe.Quantity
            SOpe.RealNumberOfPrinted = SOpe.Quantity
            SOpe.Update(False)

        End If

    End Sub

    ''' <summary>
    ''' Cancels permissions from stored ids, for the operation itself and for its linked operations
    ''' with a negative NumberOfPrinted, but only those of a cancel type. The result is that of the
    ''' last cancellation attempted, or False when none applied.
    ''' </summary>
    Private Function CancelFromDB(SOpe As GSOperation) As Boolean

        Dim SOperationList As New List(Of GSOperation)
        Dim result As Boolean = False
        MyGSale.SCashState.FindAllSOperationsFromTransactionEx(SOpe.TransactionCode, FindFirstSOperationFromTransactionModeEnum.ONLY_PRINTING, SOperationList)
        For Each so As GSOperation In SOperationList
            If so.InternalRef = SOpe.InternalRef OrElse (so.MainInternalRef = SOpe.InternalRef And so.NumberOfPrinted < 0) Then 'allow New
                If so.OperationType = GSale.GDeclaration.EOperation.CANCEL_WITH_REFUND OrElse so.OperationType = GSale.GDeclaration.EOperation.CANCEL_WITHOUT_REFUND Then
                    result = CancelOperationFromDB(so)
                End If
            End If

        Next
        Return result

    End Function

    ''' <summary>
    ''' Cancels the permission of each order by id. The end date passed on is the configured end
    ''' date plus one day for deposits or operations without an end date, and otherwise the end
    ''' validity date plus two days. The first missing id, unparsable data carrier id or refused
    ''' cancellation stops the loop and returns False.
    ''' </summary>
    Private Function CancelOperationFromDB(sope As GSOperation) As Boolean
        Dim datacarrierId As String = ""
        Dim uid As String = ""
        Dim oid As String = ""
        Dim endDate As Date

        If sope.EndValidityDate.DateIsNull OrElse sope.Deposit.Value Then
            endDate = MyGData.GDConfig.EndDate.Value.AddDays(1)
        Else
            endDate = (sope.EndValidityDate.Value).AddDays(2)
        End If

        For i As Integer = 1 To Math.Abs(sope.Quantity)
            If sope.FindPermissionIdInDB(i, datacarrierId, uid, oid) = True Then
                ' The stored data carrier id is read as chip type, dash, serial; any text after a
                ' second dash is dropped.
                Dim id As String() = datacarrierId.Split("-"c)
                Dim parsedId As DataCarrierIdView
                If id.Length > 1 Then
                    parsedId = New DataCarrierIdView(CType(id(0), GDevice.GDeclaration.EChipType), id(1))
                Else
                    Return False
                End If
                If GAccessControl.CurrentAccessControl Is Nothing OrElse GAccessControl.CurrentAccessControl.CancelPermissionById(sope.CompanyCode.Value, parsedId, uid, endDate).Value = False Then _
                        Return False
            Else
                Return False
            End If
        Next
        Return True

    End Function

#Region " STARTBATCHTICKETSISSUING "
    ''' <summary>
    ''' Starts each product operation in turn and leaves out those that produce no issuing. A null
    ''' array returns Nothing.
    ''' </summary>
    Public Overrides Function StartBatchTicketsIssuing(login As LoginView _
                                                       , shift As ShiftView _
                                                       , transaction As TransactionView _
                                                       , productOperations As ProductOperationView()) As IssuingView()
        If productOperations Is Nothing Then Return Nothing
        Dim result As New List(Of IssuingView)
        For Each prodOpe As ProductOperationView In productOperations
            Dim issuing As IssuingView = StartTicketsIssuing(login, shift, transaction, prodOpe)
            If issuing IsNot Nothing Then result.Add(issuing)
        Next
        Return result.ToArray()
    End Function
#End Region

#Region " STARTTICKETSISSUING "
    ''' <summary>
    ''' Entry point for a product operation's tickets. With NumberOfPrinted -2 nothing is printed,
    ''' but a cancel with refund has its permission cancelled. With -1 all requests are created and
    ''' queued. Any other value resumes an issuing already under way by polling it once, unless
    ''' every ticket is already printed.
    ''' </summary>
    Public Overrides Function StartTicketsIssuing(login As LoginView _
                                                  , shift As ShiftView _
                                                  , transaction As TransactionView _
                                                  , productOperation As ProductOperationView) As IssuingView

        Dim SOpe As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, SOpe) = False Then Return Nothing
        If SOpe.OperationType = GSale.GDeclaration.EOperation.DEPOSED _
                OrElse SOpe.OperationType = GSale.GDeclaration.EOperation.BOOKED _
                OrElse SOpe.OperationType = GSale.GDeclaration.EOperation.USED _
                OrElse SOpe.OperationType = GSale.GDeclaration.EOperation.MODIFIED Then
            Return Nothing
        End If

        Select Case SOpe.NumberOfPrinted
            Case -2
                If SOpe.OperationType = GSale.GDeclaration.EOperation.CANCEL_WITH_REFUND Then CancelPermission(SOpe, login, productOperation)
                Return Nothing
            Case -1
                If Not StartTicketsIssuing_(SOpe, login, productOperation) Then Return Nothing
                Return New InternalIssuingView(IssuingTypeEnum.Ticket) With {.InternalRef = SOpe.InternalRef _
                                                                             , .ProductOperationId = productOperation.Id _
                                                                             , .Status = IssuingStatusEnum.None}
            Case Else
                If SOpe.NumberOfPrinted = SOpe.Quantity Then Return Nothing
                Dim Result2 As New InternalIssuingView(IssuingTypeEnum.Ticket)
                Result2.InternalRef = SOpe.InternalRef
                Result2.ProductOperationId = productOperation.Id
                UpdateTicketIssuing(Result2, login, shift, transaction)
                Return Result2
        End Select

    End Function

    ''' <summary>
    ''' Queues every request of an operation. It numbers the tickets and fills the print globals,
    ''' then creates one ticket request per order plus the duplicate requests, either interleaved or
    ''' after the tickets depending on the preference. It returns False before any request is made
    ''' when the operation, ticket, support or price group is unsuitable.
    ''' </summary>
    Private Function StartTicketsIssuing_(SOpe As GSOperation _
                                         , login As LoginView _
                                         , productOperation As ProductOperationView) As Boolean

        Dim MainSOpe As New GSOperation
        Dim isFirst As Boolean = True
        Dim bDuplicator As Boolean = False
        Dim DRequest As New GRequest
        Dim DDupRequest As GRequest = Nothing
        Dim DPrintingFormat As GPrintingFormat = Nothing
        Dim serialNumber As String = String.Empty
        Dim permission As PermissionView = Nothing

        ' Only sale-type operations with a non-negative quantity are issued here.
        If (MyGSale.IsSaleOperation(SOpe.OperationType) = False) OrElse SOpe.Quantity < 0 Then
            Return False
        End If

        'type de formulaire
        Dim PFType As GData.GDeclaration.EPFType
        If MyGSale.IsCancelOperation(SOpe.OperationType) = False Then
            PFType = GData.GDeclaration.EPFType.SALE
        Else
            PFType = GData.GDeclaration.EPFType.CANCEL
        End If

        Dim priceGroupId As String = Nothing
        If Not String.IsNullOrEmpty(SOpe.PriceGroupCode.Value) Then
            priceGroupId = GGBasic.FormatId(SOpe.CompanyCode, SOpe.PriceGroupCode)
        End If
        MyGData.TicketToEdit = HelperModule.GetGTicket(priceGroupId, GGBasic.FormatId(SOpe.TicketCompanyCode, SOpe.TicketCode, SOpe.TicketMinUnit))

        'TicketToEdit
        If MyGData.TicketToEdit Is Nothing Then Return False
        ' A sale needs a printable ticket, and a cancellation needs a ticket that allows
        ' retraining.
        If (PFType = GData.GDeclaration.EPFType.SALE AndAlso Not MyGData.TicketToEdit.Printable.Value OrElse
                    PFType = GData.GDeclaration.EPFType.CANCEL AndAlso Not MyGData.TicketToEdit.CRetraining.Value) Then
            Return False
        End If

        'edit du ticket principal
        MyGData.MainTicketToEdit.MinUnit = 0
        MyGData.MainTicketToEdit.Code.Value = ""
        MyGData.MainTicketToEdit.Label.Value = ""
        If MyGSale.IsLinkOperation(SOpe.OperationType) AndAlso MyGSale.FindSOperation(SOpe.MainInternalRef, MainSOpe) Then
            MyGData.MainTicketToEdit.MinUnit = MainSOpe.Usage
            MyGData.MainTicketToEdit.Code.Value = MainSOpe.TicketCode.Value
            MyGData.MainTicketToEdit.Label.Value = MainSOpe.TicketLabel.Value
        End If

        ' A sale takes Quantity consecutive ticket numbers from the cash desk counter, and the
        ' returned value becomes the control number. The first ticket number and the shift state
        ' are then updated, and link operations printed with this one inherit the numbers.
        If PFType = GData.GDeclaration.EPFType.SALE Then
            Dim myNumTicket As Integer = 0
            MyGGUISale.GetNextNumTicketAndUpdate(SOpe.CompanyCode, GGCashDeskService.MyInstance.CashDesk.Code, SOpe.Quantity, myNumTicket)
            SOpe.NumControlTicket = myNumTicket
            MyGSale.SetOperationNumFirstTicket(SOpe, False)
            GShiftService.MyInstance.UpdateSCashState(login, False, False)
            SetPrintedLinkTicketNumber(SOpe)
        End If

        If PFType = GData.GDeclaration.EPFType.SALE Then
            DRequest.RequestType = ERequestType.PRINTING
        Else
            DRequest.RequestType = ERequestType.POSSESOR_CANCELING
        End If
        ' The data carrier and permission read here are reused for every order, through
        ' SerialNumberToCheck and InfoToEdit.
        GCashDeskService.AccessControl.GDataCarrierService.MyInstance.GetDataCarrierInformationFromProductOperation(login, productOperation, serialNumber, permission)

        'request
        With DRequest
            .CompanyCode.Value = SOpe.CompanyCode.Value
            .CashDeskCode.Value = MyGSale.SCashState.CashDeskCode.Value
            .CashDeskModelCode.Value = MyGSale.SCashState.CashDeskModelCode.Value
            .UserCode.Value = MyGSale.SCashState.UserCode.Value
            .StartValidityDate.Value = SOpe.StartValidityDate.Value
            .StopValidityDate.Value = SOpe.EndValidityDate.Value
            .IsDeposit = SOpe.Deposit.Value
            .Quantity = 1
            .PriceGroupCode.Value = SOpe.PriceGroupCode.Value
            .ClientCode.Value = SOpe.ClientCode.Value
        End With
        DRequest.ContractCustomerCode.Value = SOpe.ContractCustomerCode.Value

        SetGlobalGDataForPrinting(SOpe)

        Dim DSSaleSupport As New GSSaleSupport
        ' The support entry of order 1 gives the starting printer and support; without it nothing
        ' is queued.
        If SOpe.FindSSaleSupport(1, DSSaleSupport) = False Then Return False
        SetRequestSupport(DRequest, DSSaleSupport)

        Dim gpriceGroup As GPriceGroup = HelperModule.GetGPriceGroup(GGBasic.FormatId(SOpe.TicketCompanyCode, SOpe.PriceGroupCode))
        If gpriceGroup Is Nothing Then Return False

        ' Moving off -1 marks the issuing as started. Duplicates stay disabled (-2) until a
        ' duplicate request can be prepared.
        SOpe.NumberOfPrinted = 0
        SOpe.NumberOfDuplicate = -2
        SOpe.Update(False)

        ' Refreshes the pause state before any request reaches the spool.
        CheckFiscalDeviceState()

        Dim DPrintingFormat1 As New GPrintingFormat()
        MyGData.TicketToEdit.FindPrintingFormatInPG(gpriceGroup, DSSaleSupport.CompanyCode, DSSaleSupport.SupportCode, DSSaleSupport.PrinterTypeCode, PFType, DPrintingFormat1)
        DRequest.PrintingFormatCode.Value = DPrintingFormat1.Code.Value

        ' Ticket code plus usage, with the Str$ padding trimmed: code DAY with usage 2 gives DAY2.
        DRequest.TicketCode.Value = SOpe.TicketCode.Value & Trim$(Str$(SOpe.Usage))
        ' Exchange cancellations carry no ticket code, which also makes InfoToEdit skip the main
        ' ticket code.
        If MyGSale.IsCancelOperation(SOpe.OperationType) And MyGData.TicketToEdit.CRetrainingType = GData.GDeclaration.ERetrainingType.Exchange Then
            DRequest.TicketCode.Value = ""
        End If
        DRequest.MainTicketCode.Value = DRequest.TicketCode.Value

        Dim i As Short
        For i = 1 To SOpe.Quantity
            DRequest.SerialNumberToCheck.Value = serialNumber

            Dim title As String = String.Format("{0} ({1}/{2})", SOpe.TicketLabel.Value, i, SOpe.Quantity)
            If PFType = GData.GDeclaration.EPFType.SALE Then
                DRequest.Description = title
            Else
                DRequest.Description = FindMsg(LabelEnum.Cancelation) + " " + title
            End If

            ' Support entries cover NumOrder to NumOrder+Quantity-1. When the order passes the
            ' current entry, the next entry's support, format and printers are loaded. Example:
            ' entries starting at 1 with quantity 2 and at 3 with quantity 1 switch at order 3.
            If i > DSSaleSupport.NumOrder + DSSaleSupport.Quantity - 1 Then
                SOpe.FindSSaleSupport(i, DSSaleSupport)
                MyGData.TicketToEdit.FindPrintingFormatInPG(gpriceGroup, DSSaleSupport.CompanyCode, DSSaleSupport.SupportCode, DSSaleSupport.PrinterTypeCode, PFType, DPrintingFormat1)
                DRequest.PrintingFormatCode.Value = DPrintingFormat1.Code.Value
                SetRequestSupport(DRequest, DSSaleSupport)
            End If

            SetNumTicketToEdit(MainSOpe, SOpe, i)

            DRequest.Code.Value = MakeRequestCode(SOpe, i)
            InfoToEdit(DRequest, SOpe, i, False, permission)
            DRequest.BatchNumOrder = i
            DRequest.BatchQuantity = SOpe.Quantity

            ' Without a printing format, the request is added as it is.
            If DPrintingFormat1.Code.Value <> "" Then
                DPrintingFormat1.PrepareToEdit(DRequest, False)
            Else
                DRequest.AddNew()
            End If

            ' The duplicate request is prepared once, at the first order whose support asks for
            ' duplicates. If that succeeds, setting the counter to 0 switches duplicates on.
            If DSSaleSupport.Duplicate.Value Then
                If isFirst Then
                    isFirst = False
                    If PrepareDuplicate(login, SOpe, MyGData.TicketToEdit, DDupRequest, DPrintingFormat, False) Then
                        bDuplicator = True
                        SOpe.NumberOfDuplicate = 0
                        SOpe.Update(False)
                    End If
                End If
                ' In interleaved mode, each ticket's duplicate is queued right after the ticket,
                ' reusing the prepared request with a new code.
                If Not IsDuplicateAfterTickets(login) And bDuplicator Then
                    'add request duplicate
                    DDupRequest.Code.Value = MakeDuplicateRequestCode(SOpe, i)
                    DDupRequest.Description = FindMsg(LabelEnum.Duplicate) + " " + title
                    InfoToEdit(DDupRequest, SOpe, i, False)
                    DPrintingFormat.PrepareToEdit(DDupRequest, False)
                End If
            End If

        Next

        ' In after-tickets mode, a second pass queues the duplicates once all tickets are queued,
        ' walking the support entries again from order 1.
        If IsDuplicateAfterTickets(login) And bDuplicator Then
            'creation des duplicatas
            SOpe.FindSSaleSupport(1, DSSaleSupport)
            For i = 1 To SOpe.Quantity
                If i > DSSaleSupport.NumOrder + DSSaleSupport.Quantity - 1 Then
                    SOpe.FindSSaleSupport(i, DSSaleSupport)
                End If
                If DSSaleSupport.Duplicate.Value Then
                    'add request duplicate
                    DDupRequest.Code.Value = MakeDuplicateRequestCode(SOpe, i)
                    Dim title As String = String.Format("{0} ({1}/{2})", SOpe.TicketLabel.Value, i, SOpe.Quantity)
                    DDupRequest.Description = FindMsg(LabelEnum.Duplicate) + " " + title
                    SetNumTicketToEdit(MainSOpe, SOpe, i)
                    InfoToEdit(DDupRequest, SOpe, i, False)
                    DDupRequest.BatchNumOrder = i
                    DDupRequest.BatchQuantity = SOpe.Quantity
                    DPrintingFormat.PrepareToEdit(DDupRequest, False)
                End If
            Next
        End If

        Return True

    End Function

#End Region

#Region "INFO TO EDIT"
    ''' <summary>
    ''' Fills a request with its ticket codes and MoreInfos for one order, and sets the price and
    ''' link ticket globals the printing format uses. The main ticket code comes first, then the
    ''' link tickets printed with the main one, then cautions; each adds its price to the printed
    ''' total.
    ''' </summary>
    Private Sub InfoToEdit(Request As GRequest, SOpe As GSOperation, MainNumOrder As Integer, bDuplicateOnDemand As Boolean, Optional Permission As PermissionView = Nothing)
        'ReInitialisation
        Dim SMoreInfo As New GSSaleMoreInfo
        Dim MainSOpe As New GSOperation
        Dim MoreInfo As New GMoreInfo
        Dim InfoItem As New GInfoListItem
        Dim moreInfos As List(Of GSale.GSSaleMoreInfo) = Nothing

        'rticketcode principal
        Request.DeleteAllRTicketsCodes()
        ' Exchange cancellations get no main ticket code. When a permission is given, it updates
        ' the ticket code with its ids; without one, barcode cancellations load the ids from the
        ' database.
        If Not (MyGSale.IsCancelOperation(SOpe.OperationType) And MyGData.TicketToEdit.CRetrainingType = GData.GDeclaration.ERetrainingType.Exchange) Then
            Dim rticket As New GRTicketCode
            rticket.TicketCode = Request.TicketCode.Value
            rticket.StartValidity = SOpe.StartValidityDate.Value
            rticket.EndValidity = SOpe.EndValidityDate.Value
            rticket.Price = SOpe.TicketPrice.Value
            rticket.NumberOfUnit = SOpe.NumberOfUnit
            If Permission IsNot Nothing Then
                Permission.UpdateRTicket(rticket)
            Else
                'Add upid for cancellation with bc
                AddUpidInRequestForBarcodeCancellation(Request, SOpe, MainNumOrder, rticket)
            End If
            Request.RTicketsCodes.Add(rticket)
        End If


        'CALCUL DU PRIX TOTAL ET DE LA LISTE DES TICKETS
        Dim PriceToEditDm As Double = SOpe.TicketPrice.Value
        'Edit du linkticket
        MyGData.LinkTicketCodesToEdit = New List(Of LinkTicketInfo)
        MyGData.NumLinkTicketCodeToEdit = 1
        MyGData.NumLinkTicketLabelToEdit = 1

        'moreinfos du ticket principal
        moreInfos = New List(Of GSSaleMoreInfo)
        Request.DeleteAllRMoreInfos()
        moreInfos = New List(Of GSSaleMoreInfo)
        SOpe.FindAllSSaleMoreInfos(moreInfos)
        For Each SInfo As GSSaleMoreInfo In moreInfos
            ' A MoreInfo applies to orders NumOrder to NumOrder+|Quantity|-1: NumOrder 2 with
            ' Quantity 3 covers orders 2 to 4.
            If (MainNumOrder >= SInfo.NumOrder) And (MainNumOrder <= SInfo.NumOrder + Math.Abs(SInfo.Quantity) - 1) Then

                'debut fin session
                Dim startDate As Date
                Dim endDate As Date
                ' A period MoreInfo replaces the validity of the first ticket code with the
                ' session found in the calendar.
                If CheckMoreInfoSession(SInfo, Request.StartValidityDate.Value, startDate, endDate) Then
                    With Request.RTicketsCodes(1)
                        .StartValidity = startDate
                        .EndValidity = endDate
                    End With
                End If

                If SInfo.Info.Value <> "" Then
                    Dim Minfo As GMoreInfo = HelperModule.GetGMoreInfo(GGBasic.FormatId((SInfo.CompanyCode), (SInfo.Code)))
                    ' File MoreInfos are copied from the temporary photo folder to the printer's
                    ' PRINT\PHOTO folder under the cash desk prefix, and the value passed to the
                    ' request becomes the new name. Copy errors are ignored.
                    If Minfo IsNot Nothing AndAlso (Minfo.MIType = GData.GDeclaration.EMoreInfoType.File) Then
                        Dim suffix As String = SInfo.Info.Value
                        Dim rPrinter As GPrinter = GPrinter.GetPrinter(Request.LocalPrinterCode)
                        Dim rPath As String
                        If rPrinter IsNot Nothing Then
                            rPath = rPrinter.Connection & "\PRINT\PHOTO"
                        Else
                            rPath = MyGBasic.GLocalPath & "\PRINT\PHOTO"
                        End If

                        Dim newFile As String = MyGSale.SCashState.CashDeskCode.Value + "_" + suffix
                        SInfo.Info.Value = newFile

                        Try
                            IO.File.Copy(GetPathTempPhoto() & "\" + suffix, IO.Path.Combine(rPath, newFile), True)
                        Catch ex As Exception
                        End Try
                    End If
                End If

                ' For duplicates on demand, the stored serial and parent serial numbers are
                ' carried over to the request.
                If bDuplicateOnDemand And SInfo.Code.Value = SNCODE Then
                    Request.SerialNumber.Value = SInfo.Info.Value
                End If

                If bDuplicateOnDemand And SInfo.Code.Value = PSERNUM AndAlso Request.RTicketsCodes IsNot Nothing AndAlso Request.RTicketsCodes.Count > 0 Then
                    Request.RTicketsCodes(1).PermissionSerialNumber = SInfo.Info.Value
                End If

                Request.AddMoreInfo(SInfo.CompanyCode.Value, SInfo.Code.Value, SInfo.Info.Value)

            End If
        Next

        Dim linkSOpes As List(Of GSale.GSOperation) = New List(Of GSale.GSOperation)
        ' Link tickets are added for sales, and for refunded cancellations whose retraining type
        ' is Cancel.
        If (SOpe.OperationType = GSale.GDeclaration.EOperation.SALE) _
            OrElse (SOpe.OperationType = GSale.GDeclaration.EOperation.CANCEL_WITH_REFUND AndAlso MyGData.TicketToEdit.CRetrainingType = GData.GDeclaration.ERetrainingType.Cancel) Then
            'Linkticket
            SOpe.FindAllSOperationsLinkTicket(linkSOpes, False)
            For Each LinkSOpe In linkSOpes
                ' A link operation covers the first Quantity/LinkQuantity main orders: Quantity 6
                ' with LinkQuantity 2 covers main orders 1 to 3.
                If MainNumOrder <= (LinkSOpe.Quantity / LinkSOpe.LinkQuantity) Then
                    Dim MyLinkInfo As New LinkTicketInfo
                    MyLinkInfo.Code = LinkSOpe.TicketCode.Value
                    MyLinkInfo.CompanyCode = LinkSOpe.TicketCompanyCode.Value
                    MyLinkInfo.Label = LinkSOpe.TicketLabel.Value
                    MyLinkInfo.MinUnit = LinkSOpe.TicketMinUnit
                    MyLinkInfo.Usage = LinkSOpe.Usage
                    MyLinkInfo.Quantity = LinkSOpe.LinkQuantity
                    MyLinkInfo.UnitPrice = LinkSOpe.TicketPrice.Value
                    MyLinkInfo.TaxRate = LinkSOpe.TaxRate.Value
                    MyGData.LinkTicketCodesToEdit.Add(MyLinkInfo)
                    PriceToEditDm += LinkSOpe.LinkQuantity * LinkSOpe.TicketPrice.Value
                    ' Link operations printed with the main ticket (-2) get one ticket code per
                    ' linked unit. Main order 2 with LinkQuantity 2 uses link orders 3 and 4 for
                    ' UPIDs and MoreInfos.
                    If LinkSOpe.NumberOfPrinted = -2 Then
                        For i As Short = 1 To LinkSOpe.LinkQuantity
                            Dim linkRticket As New GRTicketCode
                            linkRticket.TicketCode = LinkSOpe.TicketCode.Value & Trim(Str(LinkSOpe.Usage))
                            linkRticket.StartValidity = LinkSOpe.StartValidityDate.Value
                            linkRticket.EndValidity = LinkSOpe.EndValidityDate.Value
                            linkRticket.Price = LinkSOpe.TicketPrice.Value
                            Dim NumOrderLink As Integer = (MainNumOrder - 1) * LinkSOpe.LinkQuantity + i
                            'Add upid for cancellation with bc
                            AddUpidInRequestForBarcodeCancellation(Request, LinkSOpe, NumOrderLink, linkRticket)
                            moreInfos = New List(Of GSale.GSSaleMoreInfo)
                            LinkSOpe.FindAllSSaleMoreInfos(moreInfos)
                            For Each SInfo As GSale.GSSaleMoreInfo In moreInfos
                                If (NumOrderLink >= SInfo.NumOrder) And (NumOrderLink <= SInfo.NumOrder + Math.Abs(SInfo.Quantity) - 1) Then
                                    Request.AddMoreInfo(SInfo.CompanyCode.Value, SInfo.Code.Value, SInfo.Info.Value)

                                    'debut fin session
                                    Dim startDate As Date
                                    Dim endDate As Date
                                    If CheckMoreInfoSession(SInfo, Request.StartValidityDate.Value, startDate, endDate) Then
                                        linkRticket.StartValidity = startDate
                                        linkRticket.EndValidity = endDate
                                    End If
                                End If
                            Next
                            Request.RTicketsCodes.Add(linkRticket)
                        Next
                    End If
                End If
            Next
        End If

        'LinkCaution
        linkSOpes = New List(Of GSale.GSOperation)
        SOpe.FindAllSOperationsLinkCaution(linkSOpes)
        For Each LinkSOpe In linkSOpes
            Dim FirstOrder_ As Integer
            ' The caution's first order, relative to the main operation, comes from the control
            ' numbers or the first ticket numbers depending on configuration, or is 1 when the
            ' caution has no number. Control numbers 102 against 100 give order 3.
            If LinkSOpe.NumFirstTicket = 0 Then
                FirstOrder_ = 1
            ElseIf MyGData.GDConfig.UseControlTicketNumber.Value Then
                FirstOrder_ = LinkSOpe.NumControlTicket - SOpe.NumControlTicket + 1
            Else
                FirstOrder_ = LinkSOpe.NumFirstTicket - SOpe.NumFirstTicket + 1
            End If
            Dim pi As Integer
            Dim ni As Short
            ' The caution is printed on this ticket only when the one-ticket range of this order
            ' overlaps the caution's range.
            CalcIntersection(MainNumOrder, 1, FirstOrder_, Math.Abs(LinkSOpe.Quantity), pi, ni)
            If ni > 0 Then
                PriceToEditDm += LinkSOpe.LinkQuantity * LinkSOpe.TicketPrice.Value
                Dim MyLinkInfo As New LinkTicketInfo
                MyLinkInfo.Code = LinkSOpe.TicketCode.Value
                MyLinkInfo.CompanyCode = LinkSOpe.TicketCompanyCode.Value
                MyLinkInfo.Label = LinkSOpe.TicketLabel.Value
                MyLinkInfo.MinUnit = LinkSOpe.TicketMinUnit
                MyLinkInfo.Usage = LinkSOpe.Usage
                MyLinkInfo.Quantity = LinkSOpe.LinkQuantity
                MyLinkInfo.UnitPrice = LinkSOpe.TicketPrice.Value
                MyLinkInfo.TaxRate = LinkSOpe.TaxRate.Value
                MyGData.LinkTicketCodesToEdit.Add(MyLinkInfo)
                For i As Short = 1 To LinkSOpe.LinkQuantity
                    Dim linkRticket As New GRTicketCode
                    linkRticket.TicketCode = LinkSOpe.TicketCode.Value & Trim(Str(LinkSOpe.Usage))
                    linkRticket.StartValidity = LinkSOpe.StartValidityDate.Value
                    linkRticket.EndValidity = LinkSOpe.EndValidityDate.Value
                    linkRticket.Price = LinkSOpe.TicketPrice.Value
                    Request.RTicketsCodes.Add(linkRticket)
                Next
            End If

        Next

        ' The printed total includes the linked and caution prices, while UnitPrice and TaxRate
        ' stay those of the main ticket.
        MyGData.PriceToEdit = PriceToEditDm
        MyGData.UnitPrice = SOpe.TicketPrice.Value
        MyGData.TaxRate = SOpe.TaxRate.Value

        ' With a second currency, the total is also converted and formatted for printing.
        If MyGData.SecondCurrency IsNot Nothing Then
            Dim PriceToEditEU As Double
            MyGData.MainCurrency.Convert(PriceToEditDm, MyGData.SecondCurrency, PriceToEditEU)
            MyGData.PriceEUROToEdit = MyGData.SecondCurrency.FormatCurr(PriceToEditEU)
        End If

        'customer
        MyGData.ContractCustomerToEdit.Value = SOpe.ContractCustomerCode.Value
        MyGData.PriceGroupToEdit.Value = SOpe.PriceGroupCode.Value

    End Sub


    ''' <summary>
    ''' Copies the printers, paper source and support from a sale support entry to the request.
    ''' </summary>
    Private Sub SetRequestSupport(MyRequest As GRequest, SSaleSupport As GSSaleSupport)
        MyRequest.LocalPrinterCode = SSaleSupport.LocalPrinterCode
        MyRequest.DistantPrinterCode = SSaleSupport.DistantPrinterCode
        MyRequest.PaperSource = SSaleSupport.PaperSource
        MyRequest.Support = New GCodeAndCompany(SSaleSupport.SupportCode.Value, SSaleSupport.CompanyCode.Value)
    End Sub

    ''' <summary>
    ''' Sets the printed ticket numbers for the order; a 0 stays 0, so unnumbered operations print
    ''' no number. For link operations, the main ticket is the one covering the order: LinkQuantity
    ''' 2 and order 3 give main index 2, which is the main control number plus 1. Past the main
    ''' quantity the main number is 0.
    ''' </summary>
    Private Sub SetNumTicketToEdit(MainSOperation As GSOperation, SOperation As GSOperation, ii As Integer)
        If SOperation.NumFirstTicket <> 0 Then
            MyGData.NumTicketToEdit = SOperation.NumFirstTicket + ii - 1
        Else
            MyGData.NumTicketToEdit = 0
        End If
        If SOperation.NumControlTicket <> 0 Then
            MyGData.NumControlTicketToEdit = SOperation.NumControlTicket + ii - 1
        Else
            MyGData.NumControlTicketToEdit = 0
        End If
        If MyGSale.IsLinkOperation(SOperation.OperationType) Then
            Dim idx As Integer = (ii - 1) \ SOperation.LinkQuantity + 1
            If idx <= MainSOperation.Quantity Then
                MyGData.NumMainControlTicketToEdit = MainSOperation.NumControlTicket + idx - 1
            Else
                MyGData.NumMainControlTicketToEdit = 0
            End If
        Else
            MyGData.NumMainControlTicketToEdit = 0
        End If

    End Sub

    ''' <summary>
    ''' Code identifying a ticket request: internal ref, ticket number and control number of the
    ''' order, joined by dashes. Example: ref 42, first ticket 500, control 100 and order 2 give
    ''' 42-501-101. TicketContext rebuilds the same code to find the request, so both must stay
    ''' identical.
    ''' </summary>
    Public Shared Function MakeRequestCode(ByVal SOperation As GSOperation, ByVal NumOrder As Short) As String

        Return Trim$(Str$(SOperation.InternalRef)) + "-" + Trim$(Str$(SOperation.NumFirstTicket + NumOrder - 1)) + "-" + Trim$(Str$(SOperation.NumControlTicket + NumOrder - 1))

    End Function

    ''' <summary>
    ''' The same code with -D appended, which keeps a ticket and its duplicate apart in the device
    ''' queue.
    ''' </summary>
    Public Shared Function MakeDuplicateRequestCode(ByVal SOperation As GSOperation, ByVal NumOrder As Short) As String

        Return Trim$(Str$(SOperation.InternalRef)) + "-" + Trim$(Str$(SOperation.NumFirstTicket + NumOrder - 1)) + "-" + Trim$(Str$(SOperation.NumControlTicket + NumOrder - 1)) + "-D"

    End Function

    ''' <summary>
    ''' Resets and fills the MyGData globals that the printing format reads for an operation: cash
    ''' desk, user, dates, order, voucher, discount rate and client data. Deposits print no validity
    ''' dates. For a discount price group, the discount rate comes from its price for the period of
    ''' the start date.
    ''' </summary>
    Private Sub SetGlobalGDataForPrinting(SOpe As GSOperation)
        MyGData.CompanyToEdit.Value = MyGSale.SCashState.CompanyCode.Value
        MyGData.UserToEdit.Value = MyGSale.SCashState.UserCode.Value
        MyGData.CashDeskToEdit.Value = MyGSale.SCashState.CashDeskCode.Value
        MyGData.CashDeskModelToEdit.Value = MyGSale.SCashState.CashDeskModelCode.Value
        MyGData.UseTicketToEdit = SOpe.Usage
        MyGData.QuantitySaleToEdit = SOpe.Quantity
        MyGData.AccountingDateToEdit.Value = MyGSale.SCashState.AccountingDate.Value
        If SOpe.Deposit.Value Then
            MyGData.StartValidityDateToEdit.SetDateNull()
            MyGData.StopValidityDateToEdit.SetDateNull()
        Else
            MyGData.StartValidityDateToEdit.Value = SOpe.StartValidityDate.Value
            MyGData.StopValidityDateToEdit.Value = SOpe.EndValidityDate.Value
        End If
        MyGData.OperationDateToEdit = SOpe.OperationDate.Value
        MyGData.OrderNumberToEdit = SOpe.OrderCode.Value
        MyGData.DiscountRateToEdit = 0
        Dim priceGroup As GPriceGroup = GData.GDataProxy.GetPriceGroup(SOpe.CompanyCode, SOpe.PriceGroupCode)
        If priceGroup IsNot Nothing AndAlso priceGroup.PGType = GData.GDeclaration.EPriceGroupType.Discount Then
            Dim gptype As New GPeriodType()
            If priceGroup.FindPeriodType(SOpe.StartValidityDate, gptype) Then
                Dim Gprice As New GPrice
                If MyGData.FindPrice(priceGroup.CompanyCode,
                                priceGroup.Code,
                                SOpe.TicketCompanyCode,
                                SOpe.TicketCode,
                                SOpe.TicketMinUnit,
                                gptype.CompanyCode,
                                gptype.Calendar_Code,
                                gptype.Calendar_Type,
                                gptype.Code,
                                MyGData.MainCurrency.CompanyCode,
                                MyGData.MainCurrency.Code,
                                Gprice) AndAlso Not Gprice.DiscountPrice.DoubleIsNull Then
                    MyGData.DiscountRateToEdit = Gprice.DiscountPrice.Value
                End If
            End If
        End If
        MyGData.VoucherToEdit.Value = SOpe.Voucher.Value
        MyGData.CardNumberToEdit.Value = ""
        MyGData.ResetAllClientValues()
        MyGData.LoyaltyCardCreationToEdit.SetDateTimeNull()
        MyGData.LoyaltyCardDeliveryToEdit.SetDateTimeNull()
        MyGData.LoyaltyCardExpirationToEdit.SetDateTimeNull()
        MyGData.LoyaltyContractCodeToEdit.Value = ""
        MyGData.LoyaltyContractLabelToEdit.Value = ""

        'client
        If SOpe.ClientCode IsNot Nothing AndAlso SOpe.ClientCode.Value <> "" Then

            'Est ce que c'est la bonne place pour rappatrier les données du client???
            MyGClient.UpdateClientInfoToEdit(SOpe.CompanyCode, SOpe.ClientCode)

            'Ramener le fichier photo dans le repertoire temporaire d'impression photo
            Dim photo As String = IO.Path.Combine(MyGClient.PathPhoto, SOpe.ClientCode.Value) + ".jpg"
            ' The client photo is copied to the print photo folder under the cash desk prefix only
            ' if no copy is there yet.
            If IO.File.Exists(photo) Then
                Dim photoTarget As String = MyGBasic.GLocalPath + "\PRINT\PHOTO\" + GGCashDeskService.MyInstance.CashDesk.Code.Value + "_" + SOpe.ClientCode.Value + ".jpg"
                If Not IO.File.Exists(photoTarget) Then
                    MyGBasic.CopyFile(photo, photoTarget, True)
                End If
            End If

            Dim sCode As New GBString
            Dim badgeHisto As New GBadgeHisto
            Dim sNum As New GBInteger
            Dim Client_ As New GClient
            Dim SInfo As New GSSaleMoreInfo

            'GClient
            sCode.Value = "LCARD"
            sNum.Value = 1
            If SOpe.FindSSaleMoreInfo(sCode, sNum, SInfo) Then
                MyGData.CardNumberToEdit.Value = SInfo.Info.Value
                If MyGClient.FindBadgeHistoFromClientAndSerialNumber(SOpe.CompanyCode, MyGData.CardNumberToEdit, Client_.Code, True, badgeHisto) Then
                    UpdateBadgeHistoInfoToEdit(badgeHisto)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the badge fields and, when the badge has a contract, the contract label from its card
    ''' management model.
    ''' </summary>
    Private Sub UpdateBadgeHistoInfoToEdit(ByRef BadgeHisto As GBadgeHisto)
        Dim CardModel As GBCard.GCardManagementModel = Nothing

        MyGClient.UpdateBadgeHistoInfoToEdit(BadgeHisto)
        'LoyaltyContract
        If BadgeHisto.ContractCode.Value <> "" AndAlso MyGCard.FindManagementModel(BadgeHisto.CompanyCode.Value, BadgeHisto.CardType, BadgeHisto.ContractCode.Value, CardModel) Then
            MyGData.LoyaltyContractLabelToEdit.Value = CardModel.GetLabel
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Returns the company's duplicate support for sales, or its cancellation duplicate support for
    ''' cancellations. Returns Nothing when there is no login company or no support code.
    ''' </summary>
    Private Function FindDuplicateSupportCode(login As LoginView, SOpe As GSOperation) As GCodeAndCompany
        Dim gcompany As GCompany = Nothing
        If login IsNot Nothing Then gcompany = HelperModule.GetGCompany(login.CompanyId)
        If gcompany Is Nothing Then Return Nothing

        Dim code, companyCode As String
        If MyGSale.IsCancelOperation(SOpe.OperationType) Then
            code = gcompany.CDuplicateSupport_Code.Value
            companyCode = gcompany.CDuplicateSupport_CompanyCode.Value
        Else
            code = gcompany.DuplicateSupport_Code.Value
            companyCode = gcompany.DuplicateSupport_CompanyCode.Value
        End If

        If code = "" Then Return Nothing

        Return New GCodeAndCompany(code, companyCode)
    End Function

    ''' <summary>
    ''' Resolves the duplicate support, its printer and a duplicate printing format, then fills a
    ''' duplicate print request. Sales use the ticket's own duplicate format when it is set, and
    ''' otherwise the company format for the printer type. With bCheckOnly, it returns True as soon
    ''' as the support, printer and format source are found, without loading the format or building
    ''' the request.
    ''' </summary>
    Private Function PrepareDuplicate(login As LoginView _
                                      , SOpe As GSOperation _
                                      , TicketToEdit As GTicket _
                                      , ByRef DRequest As GRequest _
                                      , ByRef DPrintingFormat As GPrintingFormat _
                                      , bCheckOnly As Boolean) As Boolean

        Dim SupportCode As GCodeAndCompany = FindDuplicateSupportCode(login, SOpe)
        If SupportCode Is Nothing Then Return False

        ' The caller's request and format are replaced by new objects, even in check-only mode.
        DRequest = New GRequest()
        DPrintingFormat = New GPrintingFormat()

        'type de formulaire
        Dim PFType As GData.GDeclaration.EPFType
        If Not MyGSale.IsCancelOperation(SOpe.OperationType) Then
            PFType = GData.GDeclaration.EPFType.SALE
        Else
            PFType = GData.GDeclaration.EPFType.CANCEL
        End If

        Dim pps As PrinterAndPaperStruct = FindPrinterAndPaper(SupportCode.CompanyCode, SupportCode.Code, SupportTypeEnum.ISSUING)
        If Not pps.Valid Then Return False

        If PFType = GData.GDeclaration.EPFType.SALE And TicketToEdit.DuplicatePrintingFormat_Code.Value <> "" Then
            If bCheckOnly Then Return True
            If MyGData.FindPrintingFormat(TicketToEdit.DuplicatePrintingFormat_CompanyCode, TicketToEdit.DuplicatePrintingFormat_Code, DPrintingFormat) = False Then Return False
        Else
            Dim company As GCompany = Nothing
            If login IsNot Nothing Then company = HelperModule.GetGCompany(login.CompanyId)
            If company Is Nothing Then Return False
            If bCheckOnly Then Return True
            If company.FindDuplicatePrintingFormat(pps.Printer.PrinterTypeCode, PFType, DPrintingFormat) = False Then Return False
        End If

        'request
        With DRequest
            .RequestType = ERequestType.PRINTING
            .TicketCode.Value = SOpe.TicketCode.Value & Trim$(Str$(SOpe.Usage))
            .CompanyCode.Value = SOpe.CompanyCode.Value
            .CashDeskCode.Value = MyGSale.SCashState.CashDeskCode.Value
            .CashDeskModelCode.Value = MyGSale.SCashState.CashDeskModelCode.Value
            .UserCode.Value = MyGSale.SCashState.UserCode.Value
            .StartValidityDate.Value = SOpe.StartValidityDate.Value
            .Quantity = 1
            .PrintingFormatCode.Value = DPrintingFormat.Code.Value
            .LocalPrinterCode = pps.Printer.LocalPrinterCode
            .DistantPrinterCode = pps.Printer.DistantPrinterCode
            .PaperSource = pps.PaperSource
            .Support = SupportCode
            .ClientCode.Value = SOpe.ClientCode.Value
        End With

        Return True

    End Function

    ''' <summary>
    ''' Result of FindPrinterAndPaper: either valid, with a printer and paper source, or invalid,
    ''' with an error message and Printer left as Nothing.
    ''' </summary>
    Friend Structure PrinterAndPaperStruct

        Private _Valid As Boolean
        Private _ErrorMessage As String
        Private _Printer As GDevice.GPrinter
        Private _PaperSource As GDevice.GDeclaration.EPaperSource

#Region "Property"
        Public ReadOnly Property Valid() As Boolean
            Get
                Return _Valid
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        Public ReadOnly Property Printer() As GPrinter
            Get
                Return _Printer
            End Get
        End Property

        Public ReadOnly Property PaperSource() As GDevice.GDeclaration.EPaperSource
            Get
                Return _PaperSource
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal errorMessage As String)
            _Valid = False
            _ErrorMessage = errorMessage
        End Sub

        Public Sub New(ByVal printer As GPrinter, ByVal paperSource As GDevice.GDeclaration.EPaperSource)
            _Valid = True
            _Printer = printer
            _PaperSource = paperSource
        End Sub
#End Region

    End Structure

    ''' <summary>
    ''' Looks up a valid print support for the support and type. On failure, the message names the
    ''' medium as invalid for cancellation or for issuing, with the support code on the next line.
    ''' </summary>
    Friend Shared Function FindPrinterAndPaper(SupportCompanyCode As String, SupportCode As String, type As GDevice.GDeclaration.SupportTypeEnum) As PrinterAndPaperStruct

        Dim gPrintSupport As GPrintSupport = GData.GPrintSupport.FindValidPrintSupport(SupportCompanyCode, SupportCode, type)
        If gPrintSupport IsNot Nothing Then
            Return New PrinterAndPaperStruct(gPrintSupport.Printer, gPrintSupport.PrinterSource.Value)
        End If

        If type = GDevice.GDeclaration.SupportTypeEnum.CANCELLATION Then
            Return New PrinterAndPaperStruct(FindMsg(LabelEnum.ErrInvalidMediumForCancellation) + Environment.NewLine + SupportCode)
        End If

        Return New PrinterAndPaperStruct(FindMsg(LabelEnum.ErrInvalidMediumForIssuing) + Environment.NewLine + SupportCode)

    End Function

    Friend Enum GetSupportsStatusEnum As Integer
        NotPrintable = 0
        Valid = 1
    End Enum

    ''' <summary>
    ''' The supports offered for a product operation, with a default preselected, or the
    ''' NotPrintable status with no supports.
    ''' </summary>
    Friend Structure GetSupportsView

        Private _status As GetSupportsStatusEnum
        Private _Supports As GSupport()
        Private _defaultSupport As GSupport

        Public Sub New(ByVal status As GetSupportsStatusEnum)
            _status = status
        End Sub

        ''' <summary>
        ''' A default that is not in the list is dropped, so DefaultSupport is either one of
        ''' Supports or Nothing.
        ''' </summary>
        Public Sub New(ByVal supports As List(Of GSupport), ByVal defaultSupport As GSupport)
            If Not supports.Contains(defaultSupport) Then
                defaultSupport = Nothing
            End If
            _status = GetSupportsStatusEnum.Valid
            _Supports = supports.ToArray
            _defaultSupport = defaultSupport
        End Sub

        Public Sub New(ByVal support As GSupport)
            _status = GetSupportsStatusEnum.Valid
            _Supports = {support}
            _defaultSupport = support
        End Sub

        Public ReadOnly Property Status() As GetSupportsStatusEnum
            Get
                Return _status
            End Get
        End Property

        Public ReadOnly Property Supports() As GSupport()
            Get
                Return _Supports
            End Get
        End Property

        Public ReadOnly Property DefaultSupport() As GSupport
            Get
                Return _defaultSupport
            End Get
        End Property

#Region "Shared Values"
        Public Shared ReadOnly Property NonPrintable() As GetSupportsView
            Get
                Return New GetSupportsView(GetSupportsStatusEnum.NotPrintable)
            End Get
        End Property
#End Region

    End Structure

    ''' <summary>
    ''' Lists the supports a product operation can be issued on. NotPrintable is returned for child
    ''' products printed with their parent, unknown tickets, and tickets not printable for the
    ''' operation type. Variable-support tickets offer all supports of the price group, and fixed
    ''' ones offer their single support. Cancellations prefer the sale's support and otherwise
    ''' filter by the sale's media type. Sales keep the supports with a valid printer, but fall back
    ''' to all supports when none has one.
    ''' </summary>
    Friend Shared Function GetSupportsForProductOperation(login As LoginView, productOperation As ProductOperationView) As GetSupportsView

        If GGBasic.IsParentChildId(productOperation.ProductId) AndAlso Not IsLinkTicketPrintApart(productOperation) Then
            Return GetSupportsView.NonPrintable
        End If

        Dim gticket As GTicket = HelperModule.GetTicketFrom(productOperation)
        If gticket Is Nothing Then Return GetSupportsView.NonPrintable

        Dim supportType As GData.GDeclaration.ETicketSupportType
        Dim deviceSupportType As GDevice.GDeclaration.SupportTypeEnum
        Dim variable As Boolean
        Dim code As String
        Dim companyCode As String


        Select Case productOperation.Type
            Case ProductOperationTypeEnum.Sale
                If Not gticket.Printable.Value Then Return GetSupportsView.NonPrintable

                supportType = GData.GDeclaration.ETicketSupportType.SALE
                deviceSupportType = GDevice.GDeclaration.SupportTypeEnum.ISSUING
                variable = gticket.VariableSupport.Value
                code = gticket.Support_Code.Value
                companyCode = gticket.Support_CompanyCode.Value
            Case ProductOperationTypeEnum.Cancellation
                If Not gticket.CRetraining.Value Then Return GetSupportsView.NonPrintable

                supportType = GData.GDeclaration.ETicketSupportType.CANCEL
                deviceSupportType = GDevice.GDeclaration.SupportTypeEnum.CANCELLATION
                variable = gticket.CVariableSupport.Value
                code = gticket.CSupport_Code.Value
                companyCode = gticket.CSupport_CompanyCode.Value
            Case Else
                Return GetSupportsView.NonPrintable
        End Select

        Dim allGsupports As New List(Of GSupport)
        Dim defaultSupport As GSupport = Nothing

        If variable Then
            ' The price category id is split into company and code for the price group lookup. The
            ' ticket's configured support becomes the default when it is in the list.
            gticket.FindAllSupportsInPG(GGBasic.GetCompanyCodeFromId(productOperation.PriceCategoryId), GGBasic.GetCodeFromId(productOperation.PriceCategoryId), supportType, allGsupports)
            For Each gsupport As GData.GSupport In allGsupports
                If gsupport.CompanyCode.Value = companyCode AndAlso gsupport.Code.Value = code Then
                    defaultSupport = gsupport
                End If
            Next
        Else
            If Not String.IsNullOrEmpty(code) Then
                defaultSupport = GData.GDataProxy.GetSupport(New GCodeAndCompany(code, companyCode))
                allGsupports.Add(defaultSupport)
            End If
        End If

        ' For cancellations, the support the sale was issued on is tried first, so the same medium
        ' is taken back.
        If productOperation.Type = ProductOperationTypeEnum.Cancellation Then
            Dim mediatype As GDevice.GDeclaration.MediaTypeEnum = GDevice.GDeclaration.MediaTypeEnum.None

            Dim saleSupport As GPrintSupport = GetSaleSupport(login, productOperation)
            If saleSupport IsNot Nothing Then
                Dim foundElement As GSupport = Nothing
                For Each gsupport As GData.GSupport In allGsupports
                    If gsupport.CompanyCode.Value = saleSupport.Support.CompanyCode.Value AndAlso gsupport.Code.Value = saleSupport.Support.Code.Value Then
                        foundElement = gsupport
                        Exit For
                    End If
                Next
                If foundElement IsNot Nothing Then 'the same support used for sale is available for cancel
                    Return New GetSupportsView(foundElement)
                End If
                ' Otherwise, only supports whose paper source has the sale's media type are kept;
                ' None keeps every support with a valid printer.
                mediatype = saleSupport.PrinterSource.MediaType
            Else
                mediatype = GetCancellationMediaType(login, productOperation)
            End If

            Dim list As New List(Of GSupport)
            For Each gsupport As GData.GSupport In allGsupports
                Dim printSupport As GPrintSupport = GData.GPrintSupport.FindValidPrintSupport(gsupport.CompanyCode.Value, gsupport.Code.Value, deviceSupportType)
                If printSupport IsNot Nothing Then
                    If mediatype = GDevice.GDeclaration.MediaTypeEnum.None OrElse mediatype = printSupport.PrinterSource.MediaType Then
                        list.Add(gsupport)
                    End If
                End If
            Next

            If list.Count = 0 Then
                Return GetSupportsView.NonPrintable
            End If
            Return New GetSupportsView(list, defaultSupport)
        End If


        If allGsupports.Count = 0 Then
            Return GetSupportsView.NonPrintable
        End If

        Dim SupportsValid As New List(Of GSupport)
        For Each gsupport As GData.GSupport In allGsupports
            If GData.GPrintSupport.FindValidPrintSupport(gsupport.CompanyCode.Value, gsupport.Code.Value, deviceSupportType) IsNot Nothing Then
                SupportsValid.Add(gsupport)
            End If
        Next

        ' Sales fall back to every support when none has a valid printer, so the operator still
        ' sees the configured supports.
        If SupportsValid.Count = 0 Then
            Return New GetSupportsView(allGsupports, defaultSupport)
        End If

        Return New GetSupportsView(SupportsValid, defaultSupport)

    End Function

    ''' <summary>
    ''' Finds the print support used for the sale being cancelled. For cancellations by automation
    ''' it comes from the sale operation's first support entry; otherwise from the sale support
    ''' linked to the permission's UPID. Returns Nothing when either lookup fails.
    ''' </summary>
    Private Shared Function GetSaleSupport(login As LoginView, productOperation As ProductOperationView) As GData.GPrintSupport
        Dim supportId As GCodeAndCompany = Nothing
        If productOperation.SourceId = "CancellationByAutomation" Then
            Dim SOpe As New GSOperation
            If MyGSale.FindSOperation(productOperation.Id, SOpe) Then
                Dim SOpeSale As GSOperation = SOpe.FindSaleOperationFromCancel()
                If SOpeSale IsNot Nothing Then
                    Dim SSS As New GSSaleSupport
                    If SOpeSale.FindSSaleSupport(1, SSS) Then
                        supportId = New GCodeAndCompany(SSS.SupportCode.Value, SSS.CompanyCode.Value)
                    End If
                End If
            End If
        Else
            Dim permission As PermissionView = Nothing
            GCashDeskService.AccessControl.GDataCarrierService.MyInstance.GetDataCarrierInformationFromProductOperation(login, productOperation, Nothing, permission)
            If permission IsNot Nothing Then
                Dim saleSupport As New GSSaleSupport
                If MyGSale.FindSSaleSupportFromUPID(permission.Id, saleSupport) Then
                    supportId = New GCodeAndCompany(saleSupport.SupportCode.Value, saleSupport.CompanyCode.Value)
                End If
            End If
        End If
        If supportId Is Nothing Then Return Nothing

        Return GData.GPrintSupport.FindValidPrintSupport(supportId, GDevice.GDeclaration.SupportTypeEnum.ISSUING)

    End Function

    ''' <summary>
    ''' Media type expected for a cancellation when the sale support is unknown: chip card for
    ''' TAM_IB data carriers, magnetic card for other or untyped ids, and None, meaning no filter,
    ''' when there is no permission.
    ''' </summary>
    Private Shared Function GetCancellationMediaType(login As LoginView, productOperation As ProductOperationView) As GDevice.GDeclaration.MediaTypeEnum
        Dim permission As PermissionView = Nothing
        GCashDeskService.AccessControl.GDataCarrierService.MyInstance.GetDataCarrierInformationFromProductOperation(login, productOperation, Nothing, permission)
        If permission IsNot Nothing AndAlso permission.DataCarrierId IsNot Nothing Then
            If TypeOf (permission.DataCarrierId) Is GSDControl.DataCarrierIdView Then
                If CType(permission.DataCarrierId, GSDControl.DataCarrierIdView).ChipType = GDevice.GDeclaration.EChipType.TAM_IB Then
                    Return GDevice.GDeclaration.MediaTypeEnum.ChipCard
                Else
                    Return GDevice.GDeclaration.MediaTypeEnum.MagneticCard
                End If
            Else
                Return GDevice.GDeclaration.MediaTypeEnum.MagneticCard
            End If
        End If
        Return GDevice.GDeclaration.MediaTypeEnum.None
    End Function

    ''' <summary>
    ''' Intersects range a (start pa, length na) with range b (start pb, length nb), returning start
    ''' pi and length ni, with ni clamped at 0. A negative na is treated as open-ended. Example: pa
    ''' 3, na 1, pb 1, nb 4 give pi 3 and ni 1; pa 5 gives ni 0.
    ''' </summary>
    Private Sub CalcIntersection(pa As Integer, na As Short, pb As Integer, nb As Short, ByRef pi As Integer, ByRef ni As Short)
        If pa < pb Then
            pi = pb
            If na >= 0 Then
                ni = Math.Min(nb, na - (pb - pa))
            Else
                ni = nb
            End If
        Else
            pi = pa
            If na >= 0 Then
                ni = Math.Min(na, nb - (pa - pb))
            Else
                ni = nb - (pa - pb)
            End If
        End If
        If ni < 0 Then ni = 0
    End Sub

    ''' <summary>
    ''' For a Period-type MoreInfo, searches its calendar for the period whose type is the MoreInfo
    ''' value and which starts on the validity date, and returns that period's start and end.
    ''' Returns False for other MoreInfo types, a failed query or no match.
    ''' </summary>
    Private Function CheckMoreInfoSession(SInfo As GSSaleMoreInfo, ValidityDate As Date, ByRef StartDate As Date, ByRef EndDate As Date) As Boolean
        Dim SCal As String
        Dim Date1 As New GBDate(ValidityDate)
        Dim Date2 As New GBDate(Date1.EndOfDay)

        Dim MIKind_ As GMoreInfo = HelperModule.GetGMoreInfo(GGBasic.FormatId(SInfo.CompanyCode, (SInfo.Code)))
        If MIKind_ Is Nothing Then Return False
        If MIKind_.MIType <> GData.GDeclaration.EMoreInfoType.Period Then Return False

        'recherche de la presence dans le calendrier
        SCal = " SELECT StartDate, EndDate FROM PeriodType AS PT, Period AS P WHERE PT.CompanyCode" + MIKind_.CompanyCode.VBtoSQLEgal _
                       + " AND PT.Calendar_Type=" + CStr(6) _
                       + " AND PT.Calendar_Code" + MIKind_.InfoListCode.VBtoSQLEgal _
                       + " AND P.CompanyCode = PT.CompanyCode AND P.Calendar_Type = PT.Calendar_Type" _
                       + " AND P.Calendar_Code = PT.Calendar_Code AND P.PeriodType_Code = PT.Code" _
                       + " AND P.StartDate>=" + Date1.DateVBtoSQL(MyGData.BaseType) _
                       + " AND P.StartDate<=" + Date2.DateTimeVBtoSQL(MyGData.BaseType) _
                       + " AND PT.Code" + SInfo.Info.VBtoSQLEgal
        Dim rs As GMDBResultSet = Nothing
        If MyGData.ExecuteQueryWithResultNoNbr(SCal, rs) = False Then
            Return False
        End If
        ' Only the first matching period is used, and the result set is closed on both paths.
        If rs.EOF Then
            rs.Close()
            Return False
        End If

        StartDate = rs.rdoColumns("StartDate").Value
        EndDate = rs.rdoColumns("EndDate").Value
        rs.Close()
        Return True

    End Function

    ''' <summary>
    ''' Preference flag that puts duplicates after all tickets; with no preference, duplicates are
    ''' interleaved.
    ''' </summary>
    Private Function IsDuplicateAfterTickets(login As LoginView) As Boolean
        Dim Preference As PreferenceView = HelperModule.GetCurrentPreference(login)
        If Preference Is Nothing Then Return False
        Return Preference.DuplicateTicket
    End Function

    ''' <summary>
    ''' Link tickets printed with the main ticket take its numbers. Cautions take the numbers of the
    ''' operation named by CautionInternalRef, or of the main operation when that one is not found.
    ''' </summary>
    Private Sub SetPrintedLinkTicketNumber(MainSOperation As GSOperation)

        Dim SOpe As New GSOperation
        Dim LinkSOpe As New GSOperation
        Dim SOperations As New List(Of GSOperation)

        MainSOperation.FindAllSOperationsLinkTicket(SOperations, False)
        For Each SOpe In SOperations
            If SOpe.NumberOfPrinted = -2 Then
                SOpe.NumFirstTicket = MainSOperation.NumFirstTicket
                SOpe.NumControlTicket = MainSOperation.NumControlTicket
                SOpe.Update(False)
            End If
        Next

        SOperations = New List(Of GSOperation)
        MainSOperation.FindAllSOperationsLinkCaution(SOperations)
        For Each SOpe In SOperations
            If SOpe.CautionInternalRef = MainSOperation.InternalRef Then
                LinkSOpe = MainSOperation
            Else
                If MyGSale.FindSOperation(SOpe.CautionInternalRef, LinkSOpe) = False Then
                    LinkSOpe = MainSOperation
                End If
            End If
            SOpe.NumFirstTicket = LinkSOpe.NumFirstTicket
            SOpe.NumControlTicket = LinkSOpe.NumControlTicket
            SOpe.Update(False)
        Next

    End Sub

    ''' <summary>
    ''' Updates the serial number MoreInfo of the order, or adds one that covers only that order.
    ''' </summary>
    Private Sub AddSerialNumber(SOpe As GSOperation, NumOrder As Short, SerialNumber As String)

        Dim SInfo As New GSSaleMoreInfo
        Dim Num As New GBInteger
        Dim code As New GBString

        Num.Value = NumOrder
        code.Value = SNCODE

        If SOpe.FindSSaleMoreInfo(code, Num, SInfo) Then
            SInfo.Info.Value = SerialNumber
            SOpe.UpdateSSaleMoreInfo(SInfo, False)
        Else
            With SInfo
                .CompanyCode.Value = SOpe.TicketCompanyCode.Value
                .Code.Value = SNCODE
                .Info.Value = SerialNumber
                .NumOrder = NumOrder
                .Quantity = 1
                .Store.Value = True
            End With
            SOpe.AddNewSSaleMoreInfo(SInfo, False)
        End If

    End Sub

    ''' <summary>
    ''' Stores the UPID, the serial number and, when present, the access control permission id as
    ''' MoreInfos of order 1 of the operation. Each later entry is added only if the previous add
    ''' succeeded. A serial number that parses as chip type and serial is rewritten in data carrier
    ''' id form.
    ''' </summary>
    Public Sub AddSerialNumberAndUPID(permission As GSDControl.PermissionView, serialNumber As String, productOperation As ProductOperationView)

        'find save numero de serie info
        Dim sope As New GSOperation
        If MyGSale.FindSOperation(productOperation.Id, sope) Then
            ' Generate SSaleMoreInfos for UPID
            Dim sSaleMoreInfo As GSSaleMoreInfo = New GSSaleMoreInfo()
            sSaleMoreInfo.Code.Value = PIDCODE
            sSaleMoreInfo.Info.Value = permission.Id
            sSaleMoreInfo.NumOrder = 1
            sSaleMoreInfo.Quantity = 1
            sSaleMoreInfo.Store.Value = True
            If sope.AddNewSSaleMoreInfo(sSaleMoreInfo, False) Then
                Dim chipType As GDevice.GDeclaration.EChipType
                Dim sn As String = ""
                If GDevice.GGDevice.ExtractChipIdAndSerialNumber(serialNumber, chipType, sn) Then
                    serialNumber = New GSDControl.DataCarrierIdView(chipType, sn).ToString()
                End If
                sSaleMoreInfo = New GSSaleMoreInfo()
                sSaleMoreInfo.Code.Value = SNCODE
                sSaleMoreInfo.Info.Value = serialNumber
                sSaleMoreInfo.NumOrder = 1
                sSaleMoreInfo.Quantity = 1
                sSaleMoreInfo.Store.Value = True
                If sope.AddNewSSaleMoreInfo(sSaleMoreInfo, False) AndAlso Not String.IsNullOrWhiteSpace(permission.AccessControlPermId) Then
                    sSaleMoreInfo = New GSSaleMoreInfo()
                    sSaleMoreInfo.Code.Value = PSERNUM
                    sSaleMoreInfo.Info.Value = permission.AccessControlPermId
                    sSaleMoreInfo.NumOrder = 1
                    sSaleMoreInfo.Quantity = 1
                    sSaleMoreInfo.Store.Value = True
                    sope.AddNewSSaleMoreInfo(sSaleMoreInfo, False)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Records the encoded serial number and UPIDs after a ticket is produced. Magnetic stripe or
    ''' non-barcode encoding only stores the serial number for the order. Barcode encoding walks the
    ''' printing operations of the transaction, matches those printed on this request by control
    ''' number and then by ticket code, usage and price, and writes their values order by order.
    ''' </summary>
    Private Sub AddSerialNumberAndUPID(Request As GDevice.GRequest, SOperation As GSOperation, NumOrder As Short)

        Dim SSaleMoreInfo As New GSSaleMoreInfo
        Dim Num As New GBInteger
        Dim code As New GBString
        Dim Ret As Boolean
        Dim LinkQuantity As Short
        Dim i As Short
        Dim sope As New GSale.GSOperation

        Num.Value = NumOrder

        If GSDControl.GAccessControl.CurrentAccessControlType = GSDControl.GAccessControl.AccessControlTypeEnum.MagneticStripe _
                OrElse GSDControl.GAccessControl.CurrentAccessControl.EncodingMode <> GSDControl.GAccessControl.EncodingModeEnum.BarCode Then
            AddSerialNumber(SOperation, NumOrder, Request.SerialNumber.Value)
        Else
            Dim opList As New List(Of GSale.GSOperation)
            MyGSale.SCashState.FindAllSOperationsFromTransactionEx(SOperation.TransactionCode, FindFirstSOperationFromTransactionModeEnum.ONLY_PRINTING, opList)
            For Each sope In opList
                Dim hasValues As Boolean = False
                Dim oIToIds As New GBasic.GCollectionString
                Dim parentSerialNumbers As New GBasic.GCollectionString
                Dim UPIDs As New GBasic.GCollectionString
                ' An operation belongs to this request when its control number at this order
                ' equals the request's control number.
                If (sope.NumControlTicket + NumOrder - 1) = Request.GetControlNumber Then
                    For Each Rticket As GDevice.GRTicketCode In Request.RTicketsCodes
                        If Rticket.TicketCode = sope.TicketCode.Value & sope.Usage.ToString AndAlso Rticket.Price = sope.TicketPrice.Value Then
                            hasValues = True
                            If Rticket.PermissionUPID <> "" Then
                                UPIDs.Add(Rticket.PermissionUPID)
                                If Rticket.OrderItemId <> "" Then
                                    oIToIds.Add(Rticket.OrderItemId)
                                Else
                                    oIToIds.Add("")
                                End If
                                If Rticket.PermissionSerialNumber <> "" Then
                                    parentSerialNumbers.Add(Rticket.PermissionSerialNumber)
                                Else
                                    ' When no parent serial is set, the UPID is recorded as the
                                    ' parent serial, which keeps both lists the same length.
                                    parentSerialNumbers.Add(Rticket.PermissionUPID)
                                End If
                            End If

                        End If
                    Next
                End If
                If hasValues Then
                    hasValues = False
                    LinkQuantity = 0
                    Num.Value = NumOrder
                    ' With no UPIDs, only the serial number is written, on each order this ticket
                    ' covers.
                    If UPIDs.Count = 0 Then
                        ' Link operations printed with the main ticket start at the first link
                        ' order of this main order, (NumOrder-1)*LinkQuantity+1.
                        If sope.MainInternalRef > 0 Then
                            If NumOrder > 1 And sope.NumberOfPrinted = -2 Then
                                Num.Value = (NumOrder - 1) * sope.LinkQuantity
                                Num.Value += 1
                            Else
                                Num.Value = NumOrder
                            End If
                        Else
                            Num.Value = NumOrder
                        End If

                        code.Value = SNCODE
                        If sope.LinkQuantity > 0 Then
                            LinkQuantity = sope.LinkQuantity
                        Else
                            LinkQuantity = 1
                        End If
                        ' The serial number goes on up to LinkQuantity consecutive orders. The
                        ' loop stops once Num passes the last order this ticket covers.
                        For i = 0 To LinkQuantity - 1
                            If sope.FindSSaleMoreInfo(code, Num, SSaleMoreInfo) Then
                                SSaleMoreInfo.Info.Value = Request.SerialNumber.Value
                                sope.UpdateSSaleMoreInfo(SSaleMoreInfo, False)
                            Else
                                SSaleMoreInfo = New GSSaleMoreInfo
                                SSaleMoreInfo.Code.Value = SNCODE
                                SSaleMoreInfo.Info.Value = Request.SerialNumber.Value
                                SSaleMoreInfo.NumOrder = Num.Value
                                SSaleMoreInfo.Quantity = 1
                                SSaleMoreInfo.Store.Value = True
                                Ret = sope.AddNewSSaleMoreInfo(SSaleMoreInfo, False)
                            End If

                            Num.Value += 1

                            ' Example: LinkQuantity 2 and main order 3 start at order 5 and stop
                            ' after order 6.
                            If Num.Value > sope.LinkQuantity * If(sope.MainInternalRef > 0 AndAlso NumOrder > 1 AndAlso sope.NumberOfPrinted = -2, NumOrder, 1) Then
                                Exit For
                            End If
                        Next
                    Else
                        ' With UPIDs, one order is written per UPID, counting up from the first
                        ' computed order, each with its UPID, order item id, serial and parent
                        ' serial. Example: link quantity 3 and main order 2 write orders 4, 5 and
                        ' 6.
                        Dim offset As Short = -1
                        For i = 1 To UPIDs.Count
                            If sope.MainInternalRef > 0 Then
                                If NumOrder > 1 And sope.NumberOfPrinted = -2 Then
                                    Num.Value = (NumOrder - 1) * sope.LinkQuantity
                                    Num.Value += 1
                                ElseIf sope.NumberOfPrinted > -2 Then
                                    Num.Value = NumOrder
                                End If
                                If offset = -1 Then
                                    offset = Num.Value
                                End If
                                Num.Value = offset + LinkQuantity
                            Else
                                Num.Value = NumOrder + LinkQuantity
                            End If
                            code.Value = PIDCODE
                            If sope.FindSSaleMoreInfo(code, Num, SSaleMoreInfo) Then
                                SSaleMoreInfo.Info.Value = UPIDs(i)
                                Ret = sope.UpdateSSaleMoreInfo(SSaleMoreInfo, False)
                            Else
                                SSaleMoreInfo = New GSSaleMoreInfo
                                SSaleMoreInfo.Code.Value = PIDCODE
                                SSaleMoreInfo.Info.Value = UPIDs(i)
                                SSaleMoreInfo.NumOrder = Num.Value
                                SSaleMoreInfo.Quantity = 1
                                SSaleMoreInfo.Store.Value = True
                                Ret = sope.AddNewSSaleMoreInfo(SSaleMoreInfo, False)
                            End If

                            ' The order item id is stored only when one was given.
                            If Ret AndAlso oIToIds(i) <> "" Then
                                code.Value = "OITID"
                                If sope.FindSSaleMoreInfo(code, Num, SSaleMoreInfo) Then
                                    SSaleMoreInfo.Info.Value = oIToIds(i)
                                    sope.UpdateSSaleMoreInfo(SSaleMoreInfo, False)
                                Else
                                    SSaleMoreInfo.Code.Value = "OITID"
                                    SSaleMoreInfo.Info.Value = oIToIds(i)
                                    Ret = sope.AddNewSSaleMoreInfo(SSaleMoreInfo, False)
                                End If
                            End If

                            If Ret Then
                                code.Value = SNCODE
                                If sope.FindSSaleMoreInfo(code, Num, SSaleMoreInfo) Then
                                    SSaleMoreInfo.Info.Value = Request.SerialNumber.Value
                                    sope.UpdateSSaleMoreInfo(SSaleMoreInfo, False)
                                Else
                                    SSaleMoreInfo.Code.Value = SNCODE
                                    SSaleMoreInfo.Info.Value = Request.SerialNumber.Value
                                    Ret = sope.AddNewSSaleMoreInfo(SSaleMoreInfo, False)
                                End If
                            End If

                            ' Parent serials are written only when there is one for each UPID.
                            If Ret AndAlso UPIDs.Count = parentSerialNumbers.Count Then
                                code.Value = PSERNUM
                                If sope.FindSSaleMoreInfo(code, Num, SSaleMoreInfo) Then
                                    SSaleMoreInfo.Info.Value = parentSerialNumbers(i)
                                    sope.UpdateSSaleMoreInfo(SSaleMoreInfo, False)
                                Else
                                    SSaleMoreInfo.Code.Value = PSERNUM
                                    SSaleMoreInfo.Info.Value = parentSerialNumbers(i)
                                    Ret = sope.AddNewSSaleMoreInfo(SSaleMoreInfo, False)
                                End If
                            End If
                            LinkQuantity += 1
                        Next
                    End If
                End If
            Next
        End If

    End Sub

#End Region

#Region " NESTED CLASSES "
    ''' <summary>
    ''' Issuing view returned to the framework. It carries the request code and printers needed to
    ''' find the request again in the device queues, or the operation ref for tickets.
    ''' </summary>
    Private Class InternalIssuingView
        Inherits IssuingView

        Public IssuingType As IssuingTypeEnum
        Public RequestCode As String
        Public LocalPrinterCode As Short
        Public DistantPrinterCode As Short
        Public SupportId As GCodeAndCompany
        Public InternalRef As Double

        Public Sub New(ByVal IssuingType As IssuingTypeEnum)
            Me.IssuingType = IssuingType
        End Sub

        Public Function GetRequest() As GRequest
            Dim Request As New GRequest
            If MyGDevice.FindRequestInProcess(MyGSale.SCashState.CashDeskCode, New GBString(RequestCode), LocalPrinterCode, DistantPrinterCode, Request) = False Then
                Return Nothing
            End If
            Return Request
        End Function

        Public Function IsRequestInWait() As Boolean
            Dim Request As New GRequest
            Return MyGDevice.FindRequestInWait(MyGSale.SCashState.CashDeskCode, New GBString(RequestCode), LocalPrinterCode, DistantPrinterCode, Request)
        End Function
    End Class

    ''' <summary>
    ''' Snapshot, built by GetTicketContext, of the piece currently due. Its code and printers
    ''' locate the request in the device queues.
    ''' </summary>
    Private Class TicketContext
        Public SOpe As GSOperation
        Public IssuingDone As Boolean
        Public WaitDuplicate As Boolean
        Public NumOrder As Short
        Public LocalPrinterCode As Short
        Public DistantPrinterCode As Short
        Public SupportId As GCodeAndCompany

        Private Function GetRequestCode() As String
            If WaitDuplicate Then
                Return MakeDuplicateRequestCode(SOpe, NumOrder)
            Else
                Return MakeRequestCode(SOpe, NumOrder)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when issuing is done or the request is not in process.
        ''' </summary>
        Public Function GetRequest() As GRequest
            If IssuingDone Then Return Nothing
            Dim Request As New GRequest
            If MyGDevice.FindRequestInProcess(MyGSale.SCashState.CashDeskCode, New GBString(GetRequestCode()), LocalPrinterCode, DistantPrinterCode, Request) = False Then
                Return Nothing
            End If
            Return Request
        End Function

        Public Function GetRequestInWait() As GRequest
            If IssuingDone Then Return Nothing
            Dim Request As New GRequest
            If MyGDevice.FindRequestInWait(MyGSale.SCashState.CashDeskCode, New GBString(GetRequestCode()), LocalPrinterCode, DistantPrinterCode, Request) = False Then
                Return Nothing
            End If
            Return Request
        End Function

        ''' <summary>
        ''' True when the request is in neither queue. The in-process queue is checked 50 ms after
        ''' the wait queue.
        ''' </summary>
        Public Function IsRequestMissing() As Boolean
            If IssuingDone Then Return True
            Dim Request As New GRequest
            If MyGDevice.FindRequestInWait(MyGSale.SCashState.CashDeskCode, New GBString(GetRequestCode()), LocalPrinterCode, DistantPrinterCode, Request) Then
                Return False
            End If
            System.Threading.Thread.Sleep(50)
            Return Not MyGDevice.FindRequestInProcess(MyGSale.SCashState.CashDeskCode, New GBString(GetRequestCode()), LocalPrinterCode, DistantPrinterCode, Request)
        End Function

        ''' <summary>
        ''' Advances the logical counter without touching the real counters or deleting any request.
        ''' ContinueIssuing uses it when a request is lost while the fiscal device is not ready.
        ''' </summary>
        Public Sub TerminateOpe()
            If WaitDuplicate Then
                SOpe.NumberOfDuplicate = SOpe.NumberOfDuplicate + 1
            Else
                SOpe.NumberOfPrinted = SOpe.NumberOfPrinted + 1
            End If
            SOpe.Update(False)
        End Sub
    End Class
#End Region


End Class
