' Gives the service one place to reach its subsystem objects and to write trace output. Each
' subsystem is held in a private field that its property fills on first read and reuses afterward.
' Most properties return a member of that holder rather than the holder itself. SavePhotoShared
' copies a photo into the shared data folder and, once that fails, switches for the rest of the
' process to the local folder under the basic path. All trace helpers end in one TraceMsg
' overload, which writes through a trace source created on its first call.
Imports GBasicCS
Imports System.IO
Imports System
Imports GBasic

Module GGlobal

    Private _myGCashDeskService As GCashDeskService.GGCashDeskService
    Private _myGMessage As GBasic.GMMessage
    Private _myGBasic As GBasic.GBGlobal
    Private _myGData As GData.GDGlobal
    Private _myGSafe As GSafe.GSGlobal
    Private _myGSale As GSale.GSLGlobal
    Private _myGTransmission As GTransmission.GTGlobal
    Private _myGClient As GGCLient.GGCGlobal
    Private _myGDevice As GDevice.GDevGlobal
    Private _myGSDControl As GSDControl.GSDGlobal
    Private _myGSD370 As GSDControl.GGSD370
    Private _myGGUISale As GGGUISale.GUISaleGlobal
    Private _myGReport As GReport.GRGlobal
    Private _myGCard As GCard.GCGlobal
    Private _myGCardSystem As GGCardSystem.GCSGlobal
    Private _myGPLApplication As GPLApplication.GGPLApplication
    Private _myGCRMService As GCRMService.GGCRMService

    Private _myGInventoryService As GInventoryService.GGInventoryService

    ''' <summary>
    ''' Unlike most properties below, this one hands back the created object itself, not a member of
    ''' it.
    ''' </summary>
    Public ReadOnly Property MyGMessage() As GBasic.GMMessage
        Get
            If _myGMessage Is Nothing Then
                _myGMessage = New GBasic.GMMessage
            End If
            Return (_myGMessage)
        End Get
    End Property

    ''' <summary>
    ''' The cached holder is a GBGlobal, but the caller receives its GB member, so every read
    ''' returns that same member.
    ''' </summary>
    Public ReadOnly Property MyGBasic() As GBasic.GGBasic
        Get
            If _myGBasic Is Nothing Then
                _myGBasic = New GBasic.GBGlobal
            End If
            Return _myGBasic.GB
        End Get
    End Property

    Public ReadOnly Property MyGData() As GData.GGData
        Get
            If _myGData Is Nothing Then
                _myGData = New GData.GDGlobal
            End If
            Return _myGData.GD
        End Get
    End Property

    Public ReadOnly Property MyGSafe() As GSafe.GGSafe
        Get
            If _myGSafe Is Nothing Then
                _myGSafe = New GSafe.GSGlobal
            End If
            Return _myGSafe.GSA
        End Get
    End Property

    Public ReadOnly Property MyGSale() As GSale.GGSale
        Get
            If _myGSale Is Nothing Then
                _myGSale = New GSale.GSLGlobal
            End If
            Return _myGSale.GSL
        End Get
    End Property

    Public ReadOnly Property MyGTransmission() As GTransmission.GGTransmission
        Get
            If _myGTransmission Is Nothing Then
                _myGTransmission = New GTransmission.GTGlobal
            End If
            Return _myGTransmission.GT
        End Get
    End Property

    Public ReadOnly Property MyGClient() As GGCLient.GGGCLient
        Get
            If _myGClient Is Nothing Then
                _myGClient = New GGCLient.GGCGlobal
            End If
            Return _myGClient.GGC
        End Get
    End Property

    Public ReadOnly Property MyGDevice() As GDevice.GGDevice
        Get
            If _myGDevice Is Nothing Then
                _myGDevice = New GDevice.GDevGlobal
            End If
            Return _myGDevice.GDev
        End Get
    End Property

    Public ReadOnly Property MyGSDControl() As GSDControl.GGSDControl
        Get
            If _myGSDControl Is Nothing Then
                _myGSDControl = New GSDControl.GSDGlobal
            End If
            Return _myGSDControl.GGSDC
        End Get
    End Property
    ''' <summary>
    ''' Shares _myGSDControl with MyGSDControl, so both properties read from one GSDGlobal,
    ''' whichever of them is read first.
    ''' </summary>
    Public ReadOnly Property MyGSD370() As GSDControl.GGSD370
        Get
            If _myGSDControl Is Nothing Then
                _myGSDControl = New GSDControl.GSDGlobal
            End If
            Return _myGSDControl.GGSD370
        End Get
    End Property

    Public ReadOnly Property MyGGUISale() As GGGUISale.GGGGUISale
        Get
            If _myGGUISale Is Nothing Then
                _myGGUISale = New GGGUISale.GUISaleGlobal
            End If
            Return _myGGUISale.GGUISale
        End Get
    End Property

    Public ReadOnly Property MyGReport() As GReport.GGReport
        Get
            If _myGReport Is Nothing Then
                _myGReport = New GReport.GRGlobal
            End If
            Return _myGReport.GR
        End Get
    End Property

    Public ReadOnly Property MyGCardSystem() As GGCardSystem.GGGCardSystem
        Get
            If _myGCardSystem Is Nothing Then
                _myGCardSystem = New GGCardSystem.GCSGlobal
            End If
            Return _myGCardSystem.GGCS
        End Get
    End Property

    Public ReadOnly Property MyGCard() As GCard.GGCard
        Get
            If _myGCard Is Nothing Then
                _myGCard = New GCard.GCGlobal
            End If
            Return _myGCard.GC
        End Get
    End Property

    Public ReadOnly Property MyGPLApplication() As GPLApplication.GGPLApplication
        Get
            If _myGPLApplication Is Nothing Then
                _myGPLApplication = New GPLApplication.GGPLApplication
            End If
            Return (_myGPLApplication)
        End Get
    End Property

    Public ReadOnly Property MyGCRMService() As GCRMService.GGCRMService
        Get
            If _myGCRMService Is Nothing Then
                _myGCRMService = New GCRMService.GGCRMService
            End If
            Return (_myGCRMService)
        End Get
    End Property

    ''' <summary>
    ''' Takes the type's MyInstance instead of constructing. If that returns Nothing, the field
    ''' stays empty and MyInstance is read again on the next call.
    ''' </summary>
    Public ReadOnly Property MyGInventoryService() As GInventoryService.GGInventoryService
        Get
            If _myGInventoryService Is Nothing Then
                _myGInventoryService = GInventoryService.GGInventoryService.MyInstance
            End If
            Return (_myGInventoryService)
        End Get
    End Property

    REM /// <summary>
    REM /// Get path/folder name Temp Photo
    REM /// </summary>
    Public ReadOnly Property GetPathTempPhoto() As String
        Get
            ' Only builds the path, e.g. GLocalPath plus "\TempPhoto"; nothing here checks or
            ' creates the folder.
            Return (Path.Combine(MyGBasic.GLocalPath, "TempPhoto"))
        End Get
    End Property

    REM /// <summary>
    REM /// Function save photo file to Shared dir 
    REM /// </summary>
    Public Sub SavePhotoShared(ByVal tempPhoto As String, ByVal photoName As String)
        ' Static keeps this flag for the life of the process. After one failed shared copy, every
        ' later call skips the shared folder and goes straight to the local one.
        Static useLocal As Boolean = False

        Dim photoFolder As String
        Dim fullPathtemp As String
        Dim fullPath As String

        ' A missing source file ends the call silently, with no trace and no fallback.
        If Not File.Exists(tempPhoto) Then Exit Sub

        photoFolder = "Photo\MoreInfo"

        If useLocal = False Then
            ' The relative folder is appended, e.g. photo "a.jpg" ends at
            ' GSharedPath\Photo\MoreInfo\a.jpg.
            fullPathtemp = Path.Combine(MyGData.GSharedPath, photoFolder)
            fullPath = Path.Combine(fullPathtemp, photoName)
            Try
                Directory.CreateDirectory(fullPathtemp)
                ' A photo already in the shared folder is kept, and the call returns without
                ' copying.
                If File.Exists(fullPath) Then Exit Sub
                File.Copy(tempPhoto, fullPath, True)
            Catch
                ' Any error here, including from CreateDirectory, flips the flag. Because the next
                ' check follows, this same call then retries in the local folder.
                useLocal = True
            End Try
        End If

        If useLocal = True Then
            ' The fallback uses GPath from the basic object, not the shared path from the data
            ' object.
            fullPathtemp = Path.Combine(MyGBasic.GPath, photoFolder)
            fullPath = Path.Combine(fullPathtemp, photoName)
            Try
                Directory.CreateDirectory(fullPathtemp)
                ' With no overwrite, an existing local file makes the copy throw. The Catch
                ' traces that and any other error, but the caller is never told whether the photo
                ' was saved.
                File.Copy(tempPhoto, fullPath, False)
            Catch ex As Exception
                TraceException(ex, "SavePhotoShared: " + fullPath)
            End Try

        End If
    End Sub

    Public Sub TraceMsg(ByVal level As TraceLevel, ByVal msg As String)
        ' The trace source is fetched once, on the first call of this overload, and reused
        ' afterward.
        Static trc As GTrace = GTrace.GetTrace(TraceSourceEnum.GCashDeskService, True)

        trc.Print(level, msg)
    End Sub

    ''' <summary>
    ''' The formatted overload never throws on a bad pattern. For example, fmt "{1}" with one
    ''' argument raises FormatException, and "Format Error in &lt;{1}&gt; " plus the error text is
    ''' traced instead.
    ''' </summary>
    Public Sub TraceMsg(ByVal level As TraceLevel, ByVal fmt As String, ParamArray args() As Object)
        Dim msg As String
        Try
            msg = String.Format(fmt, args)
        Catch ex As Exception
            msg = "Format Error in <" + fmt + "> " + ex.Message
        End Try
        TraceMsg(level, msg)
    End Sub

    Public Sub TraceException(ByVal ex As Exception)
        ' ToString includes the exception type, message and stack trace, all traced at error
        ' level.
        TraceMsg(TraceLevel.TL_Error, ex.ToString())
    End Sub

    Public Sub TraceException(ByVal ex As Exception, ByVal info As String)
        TraceMsg(TraceLevel.TL_Error, ex.ToString() + " - " + info)
    End Sub

    Public Sub TraceGBasicError(ByVal level As TraceLevel, ByVal info As String)
        ' Adds the text from HelperModule.GetExceptionString(True) after the caller's info and
        ' traces it at the level the caller chooses.
        TraceMsg(level, info + " - " + HelperModule.GetExceptionString(True))
    End Sub

End Module
