' Stand-in for the maker's GBasic library: GLogFile, a plain text log a part writes line by line.
Imports System.IO

Namespace GBasic

    Public Class GLogFile
        Private _fileName As String = ""

        Public Sub Init(ByVal fileName As String)
            _fileName = fileName.Replace("\"c, Path.DirectorySeparatorChar)
            Directory.CreateDirectory(Path.GetDirectoryName(_fileName))
        End Sub

        ''' <summary>
        ''' Empties the file.
        ''' </summary>
        Public Sub Reset()
            File.WriteAllText(_fileName, "")
        End Sub

        Public Sub Log(ByVal line As String)
            File.AppendAllText(_fileName, line & Environment.NewLine)
        End Sub
    End Class

End Namespace
