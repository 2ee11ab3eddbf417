' Stand-in for the maker's GTransmission library: the cash desk receives the master cash desk's
' data over the network. Here the master drops its files in a folder ([Transmission] ReceiveFolder,
' one subfolder a model, e.g. GD for model #GD). CheckReceive fetches them into the local pending
' folder <GLocalPath>\Transmission\<model>, ReceiveLocal takes them into the store of the data
' library each file is for (its root element, e.g. GData), which the library reads; each step is
' written to <GLocalPath>\Devices\Transmission.txt.
Imports System.Data
Imports System.IO

Namespace GTransmission.GDeclaration
    Public Enum ECurrentTransmission
        cnNone = 0
        cnNetwork = 1
    End Enum
End Namespace

Namespace GTransmission

    Public Class GTGlobal
        Private Shared ReadOnly _gt As New GGTransmission

        Public ReadOnly Property GT As GGTransmission
            Get
                Return _gt
            End Get
        End Property
    End Class

    Public Class GGTransmission
        Public ReadOnly Property TransNet As New GTransNet

        Public Function Init() As Boolean
            Return True
        End Function

        Friend Shared Function Setting(ByVal key As String) As String
            Return New GBasic.GBGlobal().GB.SettingPath("Transmission", key)
        End Function

        Friend Shared Function Fail(ByVal text As String, ByVal method As String, ByVal info As String) As Boolean
            Dim gb = New GBasic.GBGlobal().GB
            gb.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.error, "GTransmission", method, info)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The network session with the master cash desk: the master's folder once selected.
    ''' </summary>
    Public Class GTransNet
        Public ReadOnly Property SessionFolder As String

        Public Function SelectDestination(ByVal config As GTransmissionConfig, ByVal cashDesk As Object) As Boolean
            If Not Directory.Exists(config.Folder) Then Return GGTransmission.Fail("Destination not available", "SelectDestination", config.Folder)
            _SessionFolder = config.Folder
            GDevice.GDeviceFiles.AppendLine("Transmission", "session " & config.Folder)
            Return True
        End Function

        Public Sub CloseSession()
            _SessionFolder = Nothing
        End Sub
    End Class

    Public Class GTransmissionConfig
        Public Current As GDeclaration.ECurrentTransmission
        Public Folder As String = ""

        ''' <summary>
        ''' The transmission to the master: over the network when the settings name the master's
        ''' folder.
        ''' </summary>
        Public Shared Function FindForDestination(ByVal cashDesk As Object, ByVal master As Object, ByRef config As GTransmissionConfig) As Boolean
            Dim folder = GGTransmission.Setting("ReceiveFolder")
            If folder = "" Then Return GGTransmission.Fail("No transmission configured", "FindForDestination", "[Transmission] ReceiveFolder")
            config = New GTransmissionConfig With {.Current = GDeclaration.ECurrentTransmission.cnNetwork, .Folder = folder}
            Return True
        End Function
    End Class

    Public Class GTransmissionModel
        Public Enum CheckReceiveStatus
            [Error]
            NoData
            HasData
        End Enum

        Public ReadOnly Property Code As String
        Public ReadOnly Property CompanyId As String

        Private Sub New(ByVal code As String, ByVal companyId As String)
            Me.Code = code
            Me.CompanyId = companyId
        End Sub

        Public Shared Function GetTransmissionModelByCode(ByVal code As String, ByVal companyId As String) As GTransmissionModel
            If String.IsNullOrEmpty(code) Then
                GGTransmission.Fail("Transmission model not found", "GetTransmissionModelByCode", code)
                Return Nothing
            End If
            Return New GTransmissionModel(code, companyId)
        End Function

        Private ReadOnly Property FolderName As String
            Get
                Return Code.TrimStart("#"c)
            End Get
        End Property

        ''' <summary>
        ''' The folder of the files received and not yet taken into the local data.
        ''' </summary>
        Public ReadOnly Property PendingFolder As String
            Get
                Return Path.Combine(Path.Combine(GDevice.GDeviceFiles.LocalPath(), "Transmission"), FolderName)
            End Get
        End Property

        ''' <summary>
        ''' Fetches the master's files of this model into the pending folder.
        ''' </summary>
        Public Function CheckReceive() As CheckReceiveStatus
            Dim session = New GTGlobal().GT.TransNet.SessionFolder
            If session Is Nothing Then
                GGTransmission.Fail("No session open", "CheckReceive", Code)
                Return CheckReceiveStatus.Error
            End If
            Dim source = Path.Combine(session, FolderName)
            If Not Directory.Exists(source) OrElse Directory.GetFiles(source).Length = 0 Then Return CheckReceiveStatus.NoData
            Try
                Directory.CreateDirectory(PendingFolder)
                For Each file In Directory.GetFiles(source)
                    IO.File.Copy(file, Path.Combine(PendingFolder, Path.GetFileName(file)), True)
                    GDevice.GDeviceFiles.AppendLine("Transmission", "received " & Code & " " & Path.GetFileName(file))
                Next
            Catch ex As IOException
                GGTransmission.Fail(ex.Message, "CheckReceive", Code)
                Return CheckReceiveStatus.Error
            End Try
            Return CheckReceiveStatus.HasData
        End Function

        Public Function IsLocalDataAvailable() As Boolean
            Return Directory.Exists(PendingFolder) AndAlso Directory.GetFiles(PendingFolder).Length > 0
        End Function

        ''' <summary>
        ''' Takes the pending files into the stores of their data libraries and empties the pending
        ''' folder.
        ''' </summary>
        Public Function ReceiveLocal(ByVal progress As Object, ByVal silent As Boolean) As Boolean
            If Not IsLocalDataAvailable() Then Return GGTransmission.Fail("No data received", "ReceiveLocal", Code)
            Try
                For Each file In Directory.GetFiles(PendingFolder)
                    Dim received As New DataSet
                    received.ReadXml(file, XmlReadMode.ReadSchema)
                    GBasic.GStore.Get(received.DataSetName).Receive(received)
                    IO.File.Delete(file)
                    GDevice.GDeviceFiles.AppendLine("Transmission", "taken " & Code & " " & Path.GetFileName(file) & " into " & received.DataSetName)
                Next
            Catch ex As IOException
                Return GGTransmission.Fail(ex.Message, "ReceiveLocal", Code)
            End Try
            Return True
        End Function
    End Class

End Namespace
