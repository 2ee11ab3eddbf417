' Stand-in for the maker's GPLApplication library: the application's name, title and protection
' text, read from the settings ([Application] Name, Title, ProtectionLaw) with plain defaults, and
' its icon and logos, blank images made here.
Imports System.Drawing
Imports System.IO

Namespace GPLApplication

    Public Enum ApplicationEnum
        CSharpLibraryTest
    End Enum

    Public Class GGPLApplication
        Public ReadOnly Property IsInitOk As Boolean

        Public Function Init() As Boolean
            _IsInitOk = True
            Return True
        End Function

        Private Shared Function Setting(ByVal key As String, ByVal defaultValue As String) As String
            Return New GBasic.GBGlobal().GB.Setting("Application", key, defaultValue)
        End Function

        Public Function GetApplicationName(ByVal application As ApplicationEnum) As String
            Return Setting("Name", "Cash desk service")
        End Function

        Public Function GetApplicationTitle(ByVal application As ApplicationEnum) As String
            Return Setting("Title", GetApplicationName(application))
        End Function

        Public Function GetProtectionLaw() As String
            Return Setting("ProtectionLaw", "This program is protected by copyright law.")
        End Function

        ''' <summary>
        ''' A blank 16x16 icon: an icon file of one 32-bit image, all pixels transparent.
        ''' </summary>
        Public Function GetApplicationIcon(ByVal application As ApplicationEnum) As Icon
            Const size As Integer = 16
            Dim imageBytes = 40 + size * size * 4 + size * 4
            Using stream As New MemoryStream, writer As New BinaryWriter(stream)
                writer.Write(CShort(0)) : writer.Write(CShort(1)) : writer.Write(CShort(1))
                writer.Write(New Byte() {size, size, 0, 0})
                writer.Write(CShort(1)) : writer.Write(CShort(32))
                writer.Write(imageBytes) : writer.Write(22)
                writer.Write(40) : writer.Write(size) : writer.Write(size * 2)
                writer.Write(CShort(1)) : writer.Write(CShort(32))
                writer.Write(New Byte(imageBytes - 40 + 4 * 6 - 1) {})
                writer.Flush()
                stream.Position = 0
                Return New Icon(stream)
            End Using
        End Function

        Public Function GetApplicationLogoSmall(ByVal application As ApplicationEnum) As Image
            Return BlankImage(64, 32)
        End Function

        Public Function GetApplicationLogoBig(ByVal application As ApplicationEnum) As Image
            Return BlankImage(256, 128)
        End Function

        Private Shared Function BlankImage(ByVal width As Integer, ByVal height As Integer) As Image
            Dim image As New Bitmap(width, height)
            Using g = Graphics.FromImage(image)
                g.Clear(Color.White)
            End Using
            Return image
        End Function
    End Class

End Namespace
