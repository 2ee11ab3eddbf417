' Stand-in for the maker's GBasic library: GMMessage, the message texts of a part. The part names
' its message database (Message\GM<Part>.mdb); the stand-in reads the plain text file beside it
' with the same name and the extension .txt, one message a line: domain|number|text.
Imports System.Collections.Generic
Imports System.IO

Namespace GBasic

    Public Class GMMessage
        Private ReadOnly _messages As New Dictionary(Of String, String)

        Public Function Init(ByVal fileName As String) As Boolean
            Dim textFile = Path.ChangeExtension(fileName.Replace("\"c, Path.DirectorySeparatorChar), ".txt")
            _messages.Clear()
            If Not File.Exists(textFile) Then
                Dim gb = New GBGlobal().GB
                gb.Error.InitWithString("Message file not found", GDeclaration.EErrorLevel.error, "GMMessage", "Init", textFile)
                Return False
            End If
            For Each line In File.ReadAllLines(textFile)
                Dim parts = line.Split(New Char() {"|"c}, 3)
                If parts.Length = 3 Then _messages(parts(0).Trim() & "|" & parts(1).Trim()) = parts(2)
            Next
            Return True
        End Function

        ''' <summary>
        ''' The text of a message, or "" when the part has none with that domain and number.
        ''' </summary>
        Public Function FindMessage(ByVal domain As Integer, ByVal number As Short) As String
            Dim text As String = Nothing
            If _messages.TryGetValue(domain & "|" & number, text) Then Return text
            Return ""
        End Function
    End Class

End Namespace
