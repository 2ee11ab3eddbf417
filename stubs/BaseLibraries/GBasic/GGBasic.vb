' Stand-in for the maker's GBasic library: GGBasic, the process-wide basic services (settings,
' paths, the last error, unique references), and GBGlobal, its holder. The settings come from the
' plain ini file G7.ini beside the program, or the one the environment variable G7INI names;
' relative paths in it are taken from the ini file's folder.
Imports System.Globalization
Imports System.IO

Namespace GBasic

    Public Class GBGlobal
        Private Shared ReadOnly _gb As New GGBasic

        ''' <summary>
        ''' One GGBasic for the whole process: every holder hands out the same one.
        ''' </summary>
        Public ReadOnly Property GB As GGBasic
            Get
                Return _gb
            End Get
        End Property
    End Class

    Partial Public Class GGBasic

        ''' <summary>
        ''' A message domain of the cash-desk service's texts (besides MsgSectionEnum).
        ''' </summary>
        Public Enum EMessageCategory
            Service = 2
        End Enum

        Public Enum EInitMessages
            EMessageInitFailed = 1
            EInitFailed = 2
        End Enum

        Private _settings As New GConfig
        Private _settingsFolder As String = ""
        Private Shared ReadOnly _refLock As New Object
        Private Shared _lastRef As Double

        Public Property [Error] As New GError
        Public Property G7Path As String = ""
        Public Property GPath As String = ""
        Public Property GLocalPath As String = ""
        Public Property GSharedPath As String = ""
        Public Property Language As String = "EN"
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property SystemDB As String = ""
        Public Property ActiveSeasonCode As String = ""
        Public Property ActiveSeasonLabel As String = ""

        ''' <summary>
        ''' Reads the settings file. False, with the error set, when there is none.
        ''' </summary>
        Public Function Init(ByVal withMessages As Boolean) As Boolean
            Dim iniFile As String = Environment.GetEnvironmentVariable("G7INI")
            If String.IsNullOrEmpty(iniFile) Then iniFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "G7.ini")
            If Not File.Exists(iniFile) Then
                [Error].InitWithString("Settings file not found", GDeclaration.EErrorLevel.error, "GGBasic", "Init", iniFile)
                Return False
            End If
            _settingsFolder = Path.GetDirectoryName(Path.GetFullPath(iniFile))
            _settings = New GConfig
            _settings.Init(iniFile)
            G7Path = SettingPath("Paths", "G7Path")
            GPath = SettingPath("Paths", "GPath")
            GLocalPath = SettingPath("Paths", "GLocalPath")
            GSharedPath = SettingPath("Paths", "GSharedPath")
            Language = Setting("Settings", "Language", "EN")
            UserName = Setting("Settings", "UserName", "")
            Password = Setting("Settings", "Password", "")
            SystemDB = Setting("Settings", "SystemDB", "")
            ActiveSeasonCode = Setting("Settings", "ActiveSeasonCode", "")
            ActiveSeasonLabel = Setting("Settings", "ActiveSeasonLabel", "")
            Return True
        End Function

        ''' <summary>
        ''' A value of the settings file, or the default.
        ''' </summary>
        Public Function Setting(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim value As String = Nothing
            _settings.ReadString(section, key, defaultValue, value, False)
            Return value
        End Function

        ''' <summary>
        ''' A path of the settings file, made absolute from the settings file's folder; "" when unset.
        ''' </summary>
        Public Function SettingPath(ByVal section As String, ByVal key As String) As String
            Dim value = Setting(section, key, "")
            If value = "" Then Return ""
            Return Path.GetFullPath(Path.Combine(_settingsFolder, value.Replace("\"c, Path.DirectorySeparatorChar)))
        End Function

        ''' <summary>
        ''' A unique, increasing reference: the time to the second followed by a counter.
        ''' </summary>
        Public Function InternalRef() As Double
            SyncLock _refLock
                Dim stamp As Double = CDbl(Date.Now.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture)) * 1000
                _lastRef = Math.Max(stamp, _lastRef + 1)
                Return _lastRef
            End SyncLock
        End Function

        Public Sub ErrorInitMessage(ByVal text As String, ByVal className As String, ByVal methodName As String)
            [Error].InitWithString(text, GDeclaration.EErrorLevel.error, className, methodName, "")
            Console.Error.WriteLine(text)
        End Sub

        Public Shared Function MessageForInit(ByVal message As EInitMessages) As String
            Select Case message
                Case EInitMessages.EMessageInitFailed
                    Return "Message initialisation failed:"
                Case Else
                    Return "Initialisation failed:"
            End Select
        End Function

    End Class

End Namespace
