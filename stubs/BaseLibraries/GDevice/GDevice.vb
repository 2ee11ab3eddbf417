' Stand-in for the maker's GDevice library: the printers with their request queue and encoder, the
' customer display, the fiscal device and the settings of the cash desk's devices. The devices
' are plain stand-ins: a request added to the queue is taken into process and completed as the
' callers poll for it (the status moves Waiting/INITIALIZED -> START_PRINTING -> SUPPORT_ADDED, or
' Done for a recycling), and what a device was sent is appended to its text file under
' <GLocalPath>\Devices (Printer<local code>.txt, Display.txt, FiscalDevice.txt ...). A ticket whose
' support holds cards is encoded: its card and permissions go to the access control (GSDControl).
' A test makes the next treated request fail by setting GGDevice.NextFailureStatus (and
' NextFailureText).
' Settings: [Devices] TouchScreen, Display, DisplayMessage, InvoicePrinter, CashDrawer,
' FiscalDevice, FiscalDeviceId, FiscalChannel; [Printers] <local code>=Name;TypeCode;Type;
' DistantCode;Connection; [Feeders] <local code>=the cards in the encoder's feeder, which a bulk
' recycling erases.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports GBasic

Namespace GDevice.GDeclaration

    Public Enum ERequestStatus
        Waiting = 0
        INITIALIZED = 1
        InProcess = 2
        START_PRINTING = 3
        Printing = 4
        Encoding = 5
        WAITING_FOR_DEVICE_FEEDBACK = 6
        SUPPORT_ADDED = 7
        Done = 8
        MEDIA_RETRY = 9
        CANCELING = 10
        CANCELED = 11
        StoppedByUser = 12
        UNPROCESSABLE_SUPPORT = 20
        TEMPORARY_UNPROCESSABLE_SUPPORT = 21
        INVALID_NUMBERING = 22
        PRINTER_ERROR = 23
        WRITE_ERROR = 24
        SUPPORT_ACTION_REFUSED = 25
        SUPPORT_ACTION_TIMEOUT = 26
        SUPPORT_DISABLED = 27
        TRASHCAN_FULL = 28
        UNKNOWN_CARDS = 29
        FeederEmpty = 30
        HopperEmpty = 31
        STValCancel = 40
        rqAcc = 41
        rqSsusp = 42
    End Enum

    Public Enum ERequestType
        PRINTING = 0
        POSSESOR_CANCELING = 1
        Recycle = 2
    End Enum

    Public Enum EChipType
        Unknown = 0
        Rfid = 1
        ctRFID = 1
        TAM_IB = 2
        VirtualCard = 3
    End Enum

    ''' <summary>
    ''' What a support is printed for: a sale is issued on paper, a cancellation on a ticket.
    ''' </summary>
    Public Enum SupportTypeEnum
        ISSUING = 0
        Paper = 0
        CANCELLATION = 1
        Ticket = 1
        Card = 2
    End Enum

    Public Enum MediaTypeEnum
        None = 0
        MagneticCard = 1
        ChipCard = 2
    End Enum

    Public Enum NotifyNotSecureEnum
        None = 0
        NotifyInformation = 1
        NotifyWarning = 2
    End Enum

    Public Enum EPaperSource
        None = 0
    End Enum

    Public Enum EPrinterType
        STANDARD = 0
        DUPLICATE = 1
    End Enum

    Public Enum EReaderType
        None = 0
        ReaderWriter = 1
    End Enum

End Namespace

Namespace GDevice

    ''' <summary>
    ''' The devices folder and the [Devices] settings every device stand-in uses.
    ''' </summary>
    Friend Module GDeviceFiles
        ''' <summary>
        ''' GLocalPath, or the program's folder when no local path is set.
        ''' </summary>
        Public Function LocalPath() As String
            Dim result = New GBGlobal().GB.GLocalPath
            Return If(String.IsNullOrEmpty(result), AppDomain.CurrentDomain.BaseDirectory, result)
        End Function

        Public Function DeviceFile(ByVal device As String) As String
            Return Path.Combine(Path.Combine(LocalPath(), "Devices"), device & ".txt")
        End Function

        ''' <summary>
        ''' Appends a dated line to the device's file.
        ''' </summary>
        Public Sub AppendLine(ByVal device As String, ByVal line As String)
            Dim target = DeviceFile(device)
            SyncLock GetType(GDeviceFiles)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.AppendAllText(target, Date.Now.ToString("yyyy-MM-dd HH:mm:ss ", CultureInfo.InvariantCulture) & line & Environment.NewLine)
            End SyncLock
        End Sub

        Public Function Setting(ByVal key As String) As String
            Return New GBGlobal().GB.Setting("Devices", key, "")
        End Function

        Public Function SettingIsOn(ByVal key As String) As Boolean
            Select Case Setting(key).Trim().ToUpperInvariant()
                Case "1", "TRUE", "YES", "ON" : Return True
                Case Else : Return False
            End Select
        End Function

        Public Function Fail(ByVal text As String, ByVal className As String, ByVal method As String, ByVal info As String) As Boolean
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.error, className, method, info)
            Return False
        End Function
    End Module

    Public Class GDevGlobal
        Private Shared ReadOnly _gDev As New GGDevice

        Public ReadOnly Property GDev As GGDevice
            Get
                Return _gDev
            End Get
        End Property
    End Class

    Public Class GGDevice
        ''' <summary>
        ''' When set, the next request the printers treat ends with this status (and the text
        ''' NextFailureText) instead of succeeding; it is cleared once used.
        ''' </summary>
        Public Shared NextFailureStatus As GDeclaration.ERequestStatus?
        Public Shared NextFailureText As String = ""

        Private Shared ReadOnly _waiting As New List(Of GRequest)
        Private Shared ReadOnly _inProcess As New List(Of GRequest)
        Private Shared ReadOnly _paused As New HashSet(Of Short)
        Private Shared ReadOnly _printers As New Dictionary(Of Short, GPrinter)
        Private Shared ReadOnly _feeders As New Dictionary(Of Short, Queue(Of String))

        Public ReadOnly Property FiscalDevice As New GFiscalDevice

        Public Function Init() As Boolean
            Directory.CreateDirectory(Path.GetDirectoryName(DeviceFile("Printer")))
            ' The Windows printers of the reports write beside the other devices.
            CrystalDecisions.CrystalReports.Engine.ReportDocument.PrinterFolder = Path.GetDirectoryName(DeviceFile("Printer"))
            Return True
        End Function

        Public ReadOnly Property TouchScreenIsUsed As Boolean
            Get
                Return SettingIsOn("TouchScreen")
            End Get
        End Property

        ''' <summary>
        ''' The customer display of the cash desk, when the settings name one.
        ''' </summary>
        Public Function FindDisplay(ByRef display As GDisplay) As Boolean
            Dim name = Setting("Display")
            If name = "" Then Return False
            If display Is Nothing Then display = New GDisplay
            display.Name = name
            display.Message = Setting("DisplayMessage")
            Return True
        End Function

        ''' <summary>
        ''' The Windows printer invoices go to; "" for the default printer.
        ''' </summary>
        Public Function FindIWinPrinter() As String
            Return Setting("InvoicePrinter")
        End Function

        ''' <summary>
        ''' The text of a request status: its name in words ("PRINTER_ERROR" gives "Printer error").
        ''' </summary>
        Public Function GetStatus(ByVal status As GDeclaration.ERequestStatus) As String
            Dim words = Regex.Replace(status.ToString(), "([a-z])([A-Z])", "$1 $2").Replace("_", " ").ToLowerInvariant()
            Return Char.ToUpperInvariant(words(0)) & words.Substring(1)
        End Function

        Public Sub StartPausePrint(ByVal localPrinterCode As Short)
            SyncLock _inProcess
                _paused.Add(localPrinterCode)
            End SyncLock
        End Sub

        Public Sub StopPausePrint(ByVal localPrinterCode As Short)
            SyncLock _inProcess
                _paused.Remove(localPrinterCode)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes the requests whose "cash desk code_request code" fits the pattern
        ''' ("D1_*.*" removes every request of cash desk D1), waiting or in process.
        ''' </summary>
        Public Sub CancelRequest(ByVal pattern As String)
            Dim wildcard = pattern.Replace("*.*", "*")
            SyncLock _inProcess
                For Each queue In {_waiting, _inProcess}
                    For Each request In queue.FindAll(Function(r) (r.CashDeskCode.Value & "_" & r.Code.Value) Like wildcard)
                        queue.Remove(request)
                        Write(request, "cancelled")
                    Next
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Deletes the photos that fit the pattern from the photo folders of the cash desk and of
        ''' the printers met so far.
        ''' </summary>
        Public Sub DeletePhoto(ByVal pattern As String)
            Dim folders As New List(Of String) From {Path.Combine(LocalPath(), "PRINT\PHOTO")}
            SyncLock _printers
                For Each printer In _printers.Values
                    folders.Add(printer.Connection & "\PRINT\PHOTO")
                Next
            End SyncLock
            For Each folder In folders
                If Not Directory.Exists(folder) Then Continue For
                For Each photo In Directory.GetFiles(folder, pattern)
                    File.Delete(photo)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Splits a data carrier id "chip type-serial number" (e.g. "1-04A2B3"): the chip type is
        ''' its number or its name.
        ''' </summary>
        Public Shared Function ExtractChipIdAndSerialNumber(ByVal dataCarrierId As String, ByRef chipType As GDeclaration.EChipType, ByRef serialNumber As String) As Boolean
            If String.IsNullOrEmpty(dataCarrierId) Then Return False
            Dim cut = dataCarrierId.IndexOf("-"c)
            If cut <= 0 OrElse cut = dataCarrierId.Length - 1 Then Return False
            Dim typeText = dataCarrierId.Substring(0, cut)
            If Not [Enum].IsDefined(GetType(GDeclaration.EChipType), typeText) AndAlso Not Integer.TryParse(typeText, Nothing) Then Return False
            chipType = DirectCast([Enum].Parse(GetType(GDeclaration.EChipType), typeText, True), GDeclaration.EChipType)
            serialNumber = dataCarrierId.Substring(cut + 1)
            Return True
        End Function

        Public Function FindRequestInProcess(ByVal cashDeskCode As GBString, ByVal code As GBString, ByVal localPrinterCode As Short, ByVal distantPrinterCode As Short, ByRef request As GRequest) As Boolean
            Pump()
            Return Find(_inProcess, cashDeskCode.Value, code.Value, localPrinterCode, distantPrinterCode, request)
        End Function

        Public Function FindRequestInWait(ByVal cashDeskCode As GBString, ByVal code As GBString, ByVal localPrinterCode As Short, ByVal distantPrinterCode As Short, ByRef request As GRequest) As Boolean
            Return Find(_waiting, cashDeskCode.Value, code.Value, localPrinterCode, distantPrinterCode, request)
        End Function

        Private Shared Function Find(ByVal queue As List(Of GRequest), ByVal cashDeskCode As String, ByVal code As String, ByVal localPrinterCode As Short, ByVal distantPrinterCode As Short, ByRef request As GRequest) As Boolean
            SyncLock _inProcess
                Dim found = queue.Find(Function(r) r.IsRequest(cashDeskCode, code, localPrinterCode, distantPrinterCode))
                If found Is Nothing Then Return Fail("Request not found", "GGDevice", "FindRequest", cashDeskCode & "_" & code)
                request = found.Copy()
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' Puts a copy of the request in the queue or, when it is already there, in its place.
        ''' </summary>
        Friend Shared Sub Store(ByVal request As GRequest, ByVal inProcess As Boolean, ByVal remove As Boolean)
            SyncLock _inProcess
                Dim queue = If(inProcess, _inProcess, _waiting)
                Dim index = queue.FindIndex(Function(r) r.IsRequest(request))
                If remove Then
                    If index >= 0 Then queue.RemoveAt(index)
                ElseIf index >= 0 Then
                    queue(index) = request.Copy()
                Else
                    queue.Add(request.Copy())
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' The cards in the feeder of an encoder, from [Feeders] &lt;local code&gt;=card ids
        ''' ("chip type-serial") separated by ",".
        ''' </summary>
        Private Shared Function Feeder(ByVal localPrinterCode As Short) As Queue(Of String)
            If Not _feeders.ContainsKey(localPrinterCode) Then
                Dim cards = New GBGlobal().GB.Setting("Feeders", localPrinterCode.ToString(CultureInfo.InvariantCulture), "")
                _feeders(localPrinterCode) = New Queue(Of String)(cards.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
            End If
            Return _feeders(localPrinterCode)
        End Function

        Friend Shared Function IsInProcess(ByVal request As GRequest) As Boolean
            SyncLock _inProcess
                Return _inProcess.Exists(Function(r) r.IsRequest(request))
            End SyncLock
        End Function

        ''' <summary>
        ''' One step of the printers: a request of a printer not paused is taken into process, a
        ''' request started is treated, a retry starts again and a cancelling ends cancelled; a
        ''' cancelled one is let go.
        ''' </summary>
        Friend Shared Sub Pump()
            SyncLock _inProcess
                For Each request In _inProcess.ToArray()
                    Select Case request.Status
                        Case GDeclaration.ERequestStatus.START_PRINTING : Treat(request)
                        Case GDeclaration.ERequestStatus.MEDIA_RETRY : request.Status = GDeclaration.ERequestStatus.START_PRINTING
                        Case GDeclaration.ERequestStatus.CANCELING : request.Status = GDeclaration.ERequestStatus.CANCELED
                        Case GDeclaration.ERequestStatus.CANCELED : _inProcess.Remove(request)
                    End Select
                Next
                For Each request In _waiting.FindAll(Function(r) Not _paused.Contains(r.LocalPrinterCode))
                    _waiting.Remove(request)
                    request.Status = GDeclaration.ERequestStatus.START_PRINTING
                    _inProcess.Add(request)
                Next
            End SyncLock
        End Sub

        Private Shared Sub Treat(ByVal request As GRequest)
            If NextFailureStatus.HasValue Then
                request.Status = NextFailureStatus.Value
                request.StatusText = NextFailureText
                NextFailureStatus = Nothing
                NextFailureText = ""
                Write(request, request.Status.ToString() & " (" & request.StatusText & ")")
                Return
            End If
            request.StatusText = ""
            If request.RequestType = GDeclaration.ERequestType.Recycle Then
                If request.SerialNumber.Value <> "" Then
                    request.RRecycledKeycards.Add(request.SerialNumber.Value)
                    Recycled(request)
                    request.NumberOfPrinted = 1
                    request.Status = GDeclaration.ERequestStatus.Done
                Else
                    ' Bulk recycling: every card of the encoder's feeder, until it is empty.
                    Dim feeder = GGDevice.Feeder(request.LocalPrinterCode)
                    While feeder.Count > 0
                        request.SerialNumber.Value = feeder.Dequeue()
                        request.RRecycledKeycards.Add(request.SerialNumber.Value)
                        Recycled(request)
                        request.NumberOfPrinted += 1
                    End While
                    request.Status = GDeclaration.ERequestStatus.FeederEmpty
                End If
            Else
                If request.RequestType = GDeclaration.ERequestType.PRINTING Then Encode(request)
                request.NumberOfPrinted += 1
                request.Status = GDeclaration.ERequestStatus.SUPPORT_ADDED
            End If
            Write(request, request.Status.ToString())
        End Sub

        ''' <summary>
        ''' The encoder: a ticket whose support is a card gets the card (the one to check, else a
        ''' new one) and its permissions, handed to the access control with their new ids (UPID).
        ''' </summary>
        Private Shared Sub Encode(ByVal request As GRequest)
            If request.Support Is Nothing Then Return
            Dim printSupport = GData.GPrintSupport.FindValidPrintSupport(request.Support.CompanyCode, request.Support.Code, GDeclaration.SupportTypeEnum.ISSUING)
            If printSupport Is Nothing OrElse printSupport.MediaType = GDeclaration.MediaTypeEnum.None Then Return
            Dim chipType = If(printSupport.MediaType = GDeclaration.MediaTypeEnum.ChipCard, GDeclaration.EChipType.Rfid, GDeclaration.EChipType.Unknown)
            Dim serial = request.SerialNumberToCheck.Value
            If serial = "" OrElse Not GGDevice.ExtractChipIdAndSerialNumber(serial, chipType, serial) Then
                serial = If(serial = "", New GBGlobal().GB.InternalRef().ToString("0", CultureInfo.InvariantCulture), serial)
            End If
            ' The sale keeps the card's id ("chip type-serial"), as the access control names it.
            request.SerialNumber.Value = New GSDControl.DataCarrierIdView(chipType, serial).ToString()
            If chipType = GDeclaration.EChipType.Rfid Then request.RFDataCarrier = New GRFDataCarrier With {.Descriptor = New GRFDataCarrierDescriptor With {.SerialNumber = serial}}
            For Each rticket As GRTicketCode In request.RTicketsCodes
                If rticket.PermissionUPID <> "" Then Continue For
                Dim permission As New GSDControl.PermissionView(New GSDControl.DataCarrierIdView(chipType, serial)) With {
                    .CompanyCode = request.CompanyCode.Value, .Label = request.Description, .PriceGroupCompanyCode = request.CompanyCode.Value,
                    .PriceGroupCode = request.PriceGroupCode.Value, .StartValididityDate = rticket.StartValidity, .EndValidityDate = rticket.EndValidity,
                    .TicketPrice = rticket.Price, .TicketNumber = request.GetControlNumber(), .CashDeskCode = request.CashDeskCode.Value,
                    .IsDeposit = request.IsDeposit, .B2CCustomerCode = request.ClientCode.Value, .B2BCustomerCode = request.ContractCustomerCode.Value}
                SetTicket(permission, rticket.TicketCode)
                If New GSDControl.GSDGlobal().GGSDC.AddPermission(permission) Then rticket.PermissionUPID = permission.Id
            Next
        End Sub

        ''' <summary>
        ''' The ticket of a request's ticket code "code usage" (DAY1 is ticket DAY for 1 unit), whose
        ''' label the permission takes.
        ''' </summary>
        Private Shared Sub SetTicket(ByVal permission As GSDControl.PermissionView, ByVal ticketCode As String)
            For cut = ticketCode.Length - 1 To 1 Step -1
                Dim usage As Short
                If Not Short.TryParse(ticketCode.Substring(cut), NumberStyles.None, CultureInfo.InvariantCulture, usage) Then Exit For
                Dim ticket As New GData.GTicket
                If ticket.Find(permission.CompanyCode, ticketCode.Substring(0, cut), usage) Then
                    permission.Label = ticket.Label.Value
                    permission.TicketCompanyCode = permission.CompanyCode
                    permission.TicketCode = ticketCode.Substring(0, cut)
                    permission.TicketUsage = usage
                    Return
                End If
            Next
            permission.TicketCode = ticketCode
        End Sub

        ''' <summary>
        ''' The card erased: the access control drops its permissions, or those the request names
        ''' (one permission id a line of PermissionsRawData).
        ''' </summary>
        Private Shared Sub Recycled(ByVal request As GRequest)
            Dim carrier As New GSDControl.DataCarrierIdView(request.SerialNumber.Value)
            Dim gsdc = New GSDControl.GSDGlobal().GGSDC
            If request.PermissionsRawData Is Nothing Then
                gsdc.RecycleDataCarrier(carrier)
                Return
            End If
            For Each permissionId In CStr(request.PermissionsRawData).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                gsdc.RecycleDataCarrier(carrier, permissionId)
            Next
        End Sub

        ''' <summary>
        ''' Appends what the printer was sent to its file: the request, its tickets and its infos.
        ''' </summary>
        Private Shared Sub Write(ByVal request As GRequest, ByVal result As String)
            Dim lines As New List(Of String)
            lines.Add(String.Format("{0} {1} '{2}' company={3} desk={4} ticket={5} pricegroup={6} quantity={7} format={8} support={9} serial={10} -> {11}",
                                    request.RequestType, request.Code.Value, request.Description, request.CompanyCode.Value, request.CashDeskCode.Value,
                                    request.TicketCode.Value, request.PriceGroupCode.Value, request.Quantity, request.PrintingFormatCode.Value,
                                    If(request.Support Is Nothing, "", request.Support.CompanyCode & ";" & request.Support.Code), request.SerialNumber.Value, result))
            Dim tickets = TryCast(request.RTicketsCodes, Collections.IEnumerable)
            If tickets IsNot Nothing Then
                For Each rticket As GRTicketCode In tickets
                    lines.Add(String.Format(CultureInfo.InvariantCulture, "  ticket {0} {1:yyyy-MM-dd}..{2:yyyy-MM-dd} price={3} units={4} upid={5}",
                                            rticket.TicketCode, rticket.StartValidity, rticket.EndValidity, rticket.Price, rticket.NumberOfUnit, rticket.PermissionUPID))
                Next
            End If
            For Each info In request.MoreInfos
                lines.Add("  info " & info)
            Next
            If request.EditedText <> "" Then lines.Add("  text " & request.EditedText)
            AppendLine("Printer" & request.LocalPrinterCode, String.Join(Environment.NewLine, lines.ToArray()))
        End Sub

        Friend Shared Sub Remember(ByVal printer As GPrinter)
            SyncLock _printers
                _printers(printer.LocalPrinterCode) = printer
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' A printing, cancelling or recycling request of the printer queue. The queue keeps copies:
    ''' a request is written back with UpdateInProcess.
    ''' </summary>
    Public Class GRequest
        Public Status As GDeclaration.ERequestStatus
        Public StatusText As String = ""
        Public RequestType As GDeclaration.ERequestType
        Public Description As String = ""
        ''' <summary>
        ''' The text the printing format made for the ticket or receipt.
        ''' </summary>
        Public EditedText As String = ""
        Public LogMessage As String = ""
        Public Code As New GBString
        Public CompanyCode As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public UserCode As New GBString
        Public ClientCode As New GBString
        Public ContractCustomerCode As New GBString
        Public TicketCode As New GBString
        Public MainTicketCode As New GBString
        Public PriceGroupCode As New GBString
        Public PrintingFormatCode As New GBString
        Public SerialNumber As New GBString
        Public SerialNumberToCheck As New GBString
        Public StartValidityDate As New GBDate
        Public StopValidityDate As New GBDate
        Public LocalPrinterCode As Short
        Public DistantPrinterCode As Short
        Public PaperSource As GDeclaration.EPaperSource
        Public Support As GCodeAndCompany
        Public Quantity As Integer
        Public BatchNumOrder As Integer
        Public BatchQuantity As Integer
        Public NumberOfPrinted As Integer
        Public IsDeposit As Boolean
        Public IsSpecimen As Boolean
        Public NotifyNotSecure As GDeclaration.NotifyNotSecureEnum
        Public PermissionsRawData As Object
        Public RFDataCarrier As GRFDataCarrier
        Public RTicketsCodes As New GData.GCollectionGRTicketCode
        Public RRecycledKeycards As New GCollectionString
        ''' <summary>
        ''' The more infos printed with the request, "company;code=info".
        ''' </summary>
        Public MoreInfos As New List(Of String)

        Friend Function Copy() As GRequest
            Dim result = DirectCast(MemberwiseClone(), GRequest)
            For Each field In GetType(GRequest).GetFields()
                If field.FieldType Is GetType(GBString) Then field.SetValue(result, New GBString(DirectCast(field.GetValue(Me), GBString).Value))
                If field.FieldType Is GetType(GBDate) Then field.SetValue(result, New GBDate(DirectCast(field.GetValue(Me), GBDate).Value))
            Next
            result.MoreInfos = New List(Of String)(MoreInfos)
            Return result
        End Function

        Friend Function IsRequest(ByVal cashDeskCode As String, ByVal code As String, ByVal localPrinterCode As Short, ByVal distantPrinterCode As Short) As Boolean
            Return Me.CashDeskCode.Value = cashDeskCode AndAlso Me.Code.Value = code AndAlso Me.LocalPrinterCode = localPrinterCode AndAlso Me.DistantPrinterCode = distantPrinterCode
        End Function

        Friend Function IsRequest(ByVal other As GRequest) As Boolean
            Return IsRequest(other.CashDeskCode.Value, other.Code.Value, other.LocalPrinterCode, other.DistantPrinterCode)
        End Function

        ''' <summary>
        ''' Queues the request for its printer.
        ''' </summary>
        Public Function AddNew() As Boolean
            GGDevice.Store(Me, False, False)
            Return True
        End Function

        Public Sub UpdateInProcess()
            GGDevice.Store(Me, True, False)
        End Sub

        Public Sub DeleteInProcess(ByVal commit As Boolean)
            GGDevice.Store(Me, True, True)
        End Sub

        Public Sub DeleteWait()
            GGDevice.Store(Me, False, True)
        End Sub

        ''' <summary>
        ''' Waits until the printer takes the request into process: False after the given seconds.
        ''' </summary>
        Public Function WaitUntilBeginningTreatingRequest(ByVal seconds As Integer) As Boolean
            Dim limit = Date.Now.AddSeconds(seconds)
            Do
                GGDevice.Pump()
                If GGDevice.IsInProcess(Me) Then Return True
                If Date.Now > limit Then Return Fail("The printer did not take the request", "GRequest", "WaitUntilBeginningTreatingRequest", Code.Value)
                Threading.Thread.Sleep(100)
            Loop
        End Function

        Public Function GetStatus() As String
            Return New GDevGlobal().GDev.GetStatus(Status)
        End Function

        ''' <summary>
        ''' The control number of the ticket printed: the last part of the request code
        ''' "InternalRef-ticket number-control number"; 0 when there is none.
        ''' </summary>
        Public Function GetControlNumber() As Integer
            Dim parts = Code.Value.Split("-"c)
            Dim number As Integer
            If parts.Length < 3 OrElse Not Integer.TryParse(parts(parts.Length - 1).Trim(), number) Then Return 0
            Return number
        End Function

        Public Sub AddMoreInfo(ByVal companyCode As String, ByVal code As String, ByVal info As String)
            MoreInfos.Add(companyCode & ";" & code & "=" & info)
        End Sub

        Public Sub DeleteAllRMoreInfos()
            MoreInfos = New List(Of String)
        End Sub

        Public Sub DeleteAllRTicketsCodes()
            RTicketsCodes = New GData.GCollectionGRTicketCode
        End Sub
    End Class

    ''' <summary>
    ''' A ticket code a request encodes or prints.
    ''' </summary>
    Public Class GRTicketCode
        Public Property TicketCode As String = ""
        Public Property StartValidity As Date
        Public Property EndValidity As Date
        Public Property Price As Double
        Public Property NumberOfUnit As Integer
        Public Property PermissionUPID As String = ""
        Public Property PermissionSerialNumber As String = ""
        Public Property OrderItemId As String = ""
    End Class

    ''' <summary>
    ''' The RF data carrier a request wrote, with its descriptor.
    ''' </summary>
    Public Class GRFDataCarrier
        Public Property Descriptor As New GRFDataCarrierDescriptor
    End Class

    Public Class GRFDataCarrierDescriptor
        Public Property SerialNumber As String = ""

        ''' <summary>
        ''' The serial number's digits followed by their Luhn check digit.
        ''' </summary>
        Public Function ToStringWithLuhnNumber() As String
            Dim digits = Regex.Replace(SerialNumber, "[^0-9]", "")
            Dim sum = 0
            For i = 0 To digits.Length - 1
                Dim digit = AscW(digits(digits.Length - 1 - i)) - AscW("0"c)
                If i Mod 2 = 0 Then digit *= 2
                sum += If(digit > 9, digit - 9, digit)
            Next
            Return digits & ((10 - sum Mod 10) Mod 10).ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class GPrinterType
        Public Code As GDeclaration.EPrinterType
    End Class

    ''' <summary>
    ''' A printer of the cash desk, as the settings describe it.
    ''' </summary>
    Public Class GPrinter
        Public LocalPrinterCode As Short
        Public DistantPrinterCode As Short
        Public PrinterName As String = ""
        Public PrinterTypeCode As String = ""
        Public PrinterType As New GPrinterType
        ''' <summary>
        ''' The printer's folder (photos go to its PRINT\PHOTO).
        ''' </summary>
        Public Connection As String = ""

        Public ReadOnly Property IsLocal As Boolean
            Get
                Return DistantPrinterCode = 0
            End Get
        End Property

        ''' <summary>
        ''' The printer of that local code, from [Printers] &lt;code&gt;=Name;TypeCode;Type;
        ''' DistantCode;Connection; Nothing when the settings have none.
        ''' </summary>
        Public Shared Function GetPrinter(ByVal localPrinterCode As Short) As GPrinter
            Dim line = New GBGlobal().GB.Setting("Printers", localPrinterCode.ToString(CultureInfo.InvariantCulture), "")
            If line = "" Then
                Fail("Printer not found", "GPrinter", "GetPrinter", localPrinterCode.ToString(CultureInfo.InvariantCulture))
                Return Nothing
            End If
            Dim parts = (line & ";;;;").Split(";"c)
            Dim printer As New GPrinter With {.LocalPrinterCode = localPrinterCode, .PrinterName = parts(0).Trim(), .PrinterTypeCode = parts(1).Trim()}
            If parts(2).Trim() <> "" Then printer.PrinterType.Code = DirectCast([Enum].Parse(GetType(GDeclaration.EPrinterType), parts(2).Trim(), True), GDeclaration.EPrinterType)
            Short.TryParse(parts(3).Trim(), printer.DistantPrinterCode)
            printer.Connection = If(parts(4).Trim() = "", LocalPath(), parts(4).Trim())
            GGDevice.Remember(printer)
            Return printer
        End Function
    End Class

    ''' <summary>
    ''' The printing task: it is started and stopped with the cash desk.
    ''' </summary>
    Public Class GTskPrinting
        Public Enum StartModeEnum
            AutoPrint
        End Enum

        Public Shared ReadOnly Property IsStarted As Boolean

        Public Shared Function StartTskPrinting(ByVal mode As StartModeEnum) As Boolean
            _IsStarted = True
            Return True
        End Function

        Public Shared Sub StopTskPrinting(ByVal waitForEnd As Boolean)
            _IsStarted = False
        End Sub
    End Class

    Public Class GDisplay
        Public Name As String = ""
        ''' <summary>
        ''' The message shown when the display is released.
        ''' </summary>
        Public Message As String = ""
    End Class

    ''' <summary>
    ''' The customer display: what it shows goes to &lt;GLocalPath&gt;\Devices\Display.txt.
    ''' </summary>
    Public Class GDisplayDriver
        Implements IDisposable

        Public ReadOnly Property Device As GDisplay
        Public ReadOnly Property Lines As String() = {"", ""}

        Public Sub New()
            Me.New(New GDisplay)
        End Sub

        Public Sub New(ByVal display As GDisplay)
            Device = display
        End Sub

        Public Function Init() As Boolean
            AppendLine("Display", "open " & Device.Name)
            Return True
        End Function

        Public Sub Display(ByVal line1 As String, ByVal line2 As String)
            _Lines = {If(line1, ""), If(line2, "")}
            AppendLine("Display", _Lines(0) & " | " & _Lines(1))
        End Sub

        Public Sub Clear()
            Display("", "")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            AppendLine("Display", "close")
        End Sub
    End Class

    Public Class GFiscalDevice
        Public ReadOnly Property IsEnabled As Boolean
            Get
                Return SettingIsOn("FiscalDevice")
            End Get
        End Property

        ''' <summary>
        ''' The fiscal device's driver, when the device is enabled.
        ''' </summary>
        Public ReadOnly Property Adapter As Skidata.FiscalDevices.IFiscalDevice
            Get
                Return If(IsEnabled, GFiscalAdapter.Device, Nothing)
            End Get
        End Property

        Public ReadOnly Property Params As GFiscalDeviceParams
            Get
                Return New GFiscalDeviceParams With {.DeviceId = Setting("FiscalDeviceId"), .CommunicationChannel = Setting("FiscalChannel")}
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The fiscal device: it records the shift, the transactions with their items and payments,
    ''' and the end of day in &lt;GLocalPath&gt;\Devices\FiscalDevice.txt. A test sets State to
    ''' make it not ready.
    ''' </summary>
    Public Class GFiscalAdapter
        Implements Skidata.FiscalDevices.IFiscalDevice, Skidata.FiscalDevices.IShift

        Public Shared ReadOnly Device As New GFiscalAdapter
        Public Shared State As New Skidata.FiscalDevices.StateInfo With {.FiscalDeviceReady = True, .Description = ""}
        Private _total As Decimal

        Public ReadOnly Property Capabilities As New Skidata.FiscalDevices.DeviceCapabilities Implements Skidata.FiscalDevices.IFiscalDevice.Capabilities

        Public ReadOnly Property DeviceState As Skidata.FiscalDevices.StateInfo Implements Skidata.FiscalDevices.IFiscalDevice.DeviceState
            Get
                Return State
            End Get
        End Property

        Private Shared Sub Write(ByVal line As String)
            AppendLine("FiscalDevice", line)
        End Sub

        Public Function Install(ByVal configuration As Skidata.FiscalDevices.FiscalDeviceConfiguration) As Skidata.FiscalDevices.MethodResult Implements Skidata.FiscalDevices.IFiscalDevice.Install
            Write(String.Format("install {0} {1} desk={2} currency={3} owner={4}", configuration.DeviceId, configuration.CommunicationChannel, configuration.CashDeskId, configuration.CurrencyIsoCode, configuration.Owner.Name))
            Return New Skidata.FiscalDevices.MethodResult(True, "")
        End Function

        Public Sub SetDisplayLanguage(ByVal culture As CultureInfo) Implements Skidata.FiscalDevices.IFiscalDevice.SetDisplayLanguage
            Write("language " & culture.Name)
        End Sub

        Public Sub OpenShift(ByVal cashier As Skidata.FiscalDevices.Cashier) Implements Skidata.FiscalDevices.IShift.OpenShift
            Write(String.Format("open shift {0} {1} {2}", cashier.ShiftId, cashier.Code, cashier.Name))
        End Sub

        Public Sub CloseShift() Implements Skidata.FiscalDevices.IShift.CloseShift
            Write("close shift")
        End Sub

        Public Sub OpenTransaction(ByVal transaction As Skidata.FiscalDevices.TransactionData) Implements Skidata.FiscalDevices.IFiscalDevice.OpenTransaction
            _total = 0
            Write(String.Format(CultureInfo.InvariantCulture, "open transaction {0} {1:yyyy-MM-dd HH:mm} voucher={2} customer={3}", transaction.TransactionId, transaction.TransactionDate, transaction.Voucher, If(transaction.Customer Is Nothing, "", transaction.Customer.Name)))
        End Sub

        Public Sub AddItem(ByVal item As Skidata.FiscalDevices.Item) Implements Skidata.FiscalDevices.IFiscalDevice.AddItem
            _total += item.Amount
            Write(String.Format(CultureInfo.InvariantCulture, "item {0} '{1}' {2} x {3:0.00} = {4:0.00} tax={5}", item.Code, item.Text, item.Quantity, item.UnitPrice, item.Amount, item.TaxId))
        End Sub

        Public Sub AddPayment(ByVal payment As Skidata.FiscalDevices.Payment) Implements Skidata.FiscalDevices.IFiscalDevice.AddPayment
            Write(String.Format(CultureInfo.InvariantCulture, "payment {0} {1} '{2}' {3:0.00}{4}", payment.Type, payment.Code, payment.Text, payment.Amount,
                                If(payment.ForeignCurrency Is Nothing, "", String.Format(CultureInfo.InvariantCulture, " ({0:0.00} {1})", payment.ForeignCurrency.Amount, payment.ForeignCurrency.CurrencyIsoCode))))
        End Sub

        Public Sub CloseTransaction() Implements Skidata.FiscalDevices.IFiscalDevice.CloseTransaction
            Write(String.Format(CultureInfo.InvariantCulture, "close transaction total={0:0.00}", _total))
        End Sub

        Public Sub EndOfDay() Implements Skidata.FiscalDevices.IFiscalDevice.EndOfDay
            Write("end of day")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Write("close")
        End Sub
    End Class

    Public Class GFiscalDeviceParams
        Public DeviceId As String = ""
        Public CommunicationChannel As String = ""
    End Class

    ''' <summary>
    ''' The link of a payment type to the payment terminal: its mode's short name.
    ''' </summary>
    Public Class GPTLink
        Public PTMode As String = ""
    End Class

End Namespace
