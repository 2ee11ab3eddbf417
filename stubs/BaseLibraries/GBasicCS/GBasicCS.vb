' Stand-in for the maker's GBasicCS library: the trace (GTrace writes one trace file a source under
' <GLocalPath>\Trace), its levels, the installed version (GG7) and Tool.ShowInBrowser, which has no
' browser here and records the address in <GLocalPath>\Devices\Browser.txt.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection

Namespace GBasicCS

    Public Enum TraceLevel
        TL_Error = 1
        ERR = 2
        [Error] = 3
        WARN = 4
        Warning = 5
        tlOne = 6
        tlInformation = 7
        Info = 8
        DEBUG = 9
    End Enum

    Public Enum TraceSourceEnum
        FP
        GCashDeskService
    End Enum

    Public Class GTrace
        Private Shared ReadOnly _traces As New Dictionary(Of TraceSourceEnum, GTrace)
        Private ReadOnly _source As TraceSourceEnum

        Private Sub New(ByVal source As TraceSourceEnum)
            _source = source
        End Sub

        ''' <summary>
        ''' The one trace of a source; Nothing when there is none yet and create is False.
        ''' </summary>
        Public Shared Function GetTrace(ByVal source As TraceSourceEnum, ByVal create As Boolean) As GTrace
            SyncLock _traces
                Dim trace As GTrace = Nothing
                If Not _traces.TryGetValue(source, trace) AndAlso create Then
                    trace = New GTrace(source)
                    _traces(source) = trace
                End If
                Return trace
            End SyncLock
        End Function

        ''' <summary>
        ''' The file the trace writes to: &lt;GLocalPath&gt;\Trace\&lt;source&gt;.txt.
        ''' </summary>
        Public ReadOnly Property FileName As String
            Get
                Return Path.Combine(Path.Combine(GDevice.GDeviceFiles.LocalPath(), "Trace"), _source.ToString() & ".txt")
            End Get
        End Property

        Public Sub Print(ByVal level As TraceLevel, ByVal message As String)
            SyncLock Me
                Directory.CreateDirectory(Path.GetDirectoryName(FileName))
                File.AppendAllText(FileName, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}{3}", Date.Now, level, message, Environment.NewLine))
            End SyncLock
        End Sub
    End Class

    Public Class GG7
        ''' <summary>
        ''' The version of the program that runs (the entry assembly, else the caller's).
        ''' </summary>
        Public Shared Function GetAppInstallVersion() As String
            Dim program = If(Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly())
            Return program.GetName().Version.ToString()
        End Function
    End Class

    Public Class Tool
        Public Shared Sub ShowInBrowser(ByVal address As String)
            GDevice.GDeviceFiles.AppendLine("Browser", address)
        End Sub
    End Class

End Namespace

Namespace GBasicCS.CommonTools
End Namespace
