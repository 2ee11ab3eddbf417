' Stand-in for the maker's GBasic library: GConfig, the reader and writer of ini files
' ([Section] lines, then Key=Value lines). The settings file G7.ini is read with it.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO

Namespace GBasic

    Public Class GConfig
        Public bUseOpenFile As Boolean
        Private _fileName As String = ""

        Public Sub Init(ByVal fileName As String)
            _fileName = fileName
        End Sub

        Public Function ReadSection(ByVal fileName As String, ByVal section As String) As Dictionary(Of String, String)
            Dim sections = Load(fileName)
            Dim values As Dictionary(Of String, String) = Nothing
            If sections.TryGetValue(section, values) Then Return values
            Return Nothing
        End Function

        Public Function ReadString(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByRef value As String, ByVal mandatory As Boolean) As Boolean
            Dim text As String = Nothing
            If Find(section, key, text) Then
                value = text
                Return True
            End If
            value = defaultValue
            Return False
        End Function

        Public Function ReadExtendedString(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByRef value As String, ByVal mandatory As Boolean) As Boolean
            Return ReadString(section, key, defaultValue, value, mandatory)
        End Function

        Public Function ReadBoolean(ByVal section As String, ByVal key As String, ByVal defaultValue As Boolean, ByRef value As Boolean) As Boolean
            Dim text As String = Nothing
            value = defaultValue
            If Not Find(section, key, text) Then Return False
            Select Case text.Trim().ToUpperInvariant()
                Case "1", "TRUE", "YES", "Y", "O", "OUI" : value = True
                Case "0", "FALSE", "NO", "N", "NON" : value = False
                Case Else : Return False
            End Select
            Return True
        End Function

        Public Function ReadDouble(ByVal section As String, ByVal key As String, ByVal defaultValue As Double, ByRef value As Double) As Boolean
            Dim text As String = Nothing
            value = defaultValue
            Return Find(section, key, text) AndAlso Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value)
        End Function

        Public Sub WriteString(ByVal section As String, ByVal key As String, ByVal value As String)
            Dim sections = Load(_fileName)
            If Not sections.ContainsKey(section) Then sections(section) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            sections(section)(key) = value
            Using writer As New StreamWriter(_fileName, False)
                For Each pair In sections
                    writer.WriteLine("[" & pair.Key & "]")
                    For Each entry In pair.Value
                        writer.WriteLine(entry.Key & "=" & entry.Value)
                    Next
                Next
            End Using
        End Sub

        Private Function Find(ByVal section As String, ByVal key As String, ByRef value As String) As Boolean
            Dim values As Dictionary(Of String, String) = Nothing
            Return Load(_fileName).TryGetValue(section, values) AndAlso values.TryGetValue(key, value)
        End Function

        Private Shared Function Load(ByVal fileName As String) As Dictionary(Of String, Dictionary(Of String, String))
            Dim sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Return sections
            Dim current As Dictionary(Of String, String) = Nothing
            For Each rawLine In File.ReadAllLines(fileName)
                Dim line = rawLine.Trim()
                If line.Length = 0 OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim name = line.Substring(1, line.Length - 2).Trim()
                    If Not sections.TryGetValue(name, current) Then
                        current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        sections(name) = current
                    End If
                ElseIf current IsNot Nothing AndAlso line.Contains("=") Then
                    Dim cut = line.IndexOf("="c)
                    current(line.Substring(0, cut).Trim()) = line.Substring(cut + 1).Trim()
                End If
            Next
            Return sections
        End Function
    End Class

End Namespace
