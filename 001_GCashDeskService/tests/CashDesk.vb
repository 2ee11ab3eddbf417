Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The example cash desk, as its host starts it: the settings and data are copied to a folder of
''' the run's own, which the G7INI variable points the libraries at.
''' </summary>
Public Module CashDesk

    Private _folder As String

    Public Sub UseFreshData()
        _folder = Path.Combine(Path.GetTempPath(), "cashdesk-" & Guid.NewGuid().ToString("N"))
        CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "example"), _folder)
        Environment.SetEnvironmentVariable("G7INI", Path.Combine(_folder, "G7.ini"))
    End Sub

    Private Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file In Directory.GetFiles(source)
            System.IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder In Directory.GetDirectories(source)
            CopyFolder(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

End Module
