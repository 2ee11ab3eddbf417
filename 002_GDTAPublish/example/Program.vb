Imports System.IO
Imports GDTAPublish

''' <summary>
''' Plays the caller of GGDTAPublish: starts it, then prints the detailed catalogue and the
''' catalogue's names in every language, each time showing the report the library wrote.
''' </summary>
Module Program

    Function Main() As Integer
        If Not GGDTAPublish.Init() Then
            Console.WriteLine("Init failed: " & New GBasic.GBGlobal().GB.Error.ToString())
            Return 1
        End If

        Dim catalogue As New GDta.GTicketCatalogue
        catalogue.Partner_Code.Value = "TRAVEL1"
        catalogue.Contract_CompanyCode.Value = "1"
        catalogue.Contract_Code.Value = "WINTER"
        catalogue.Catalogue.Value = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue.xml"))
        Dim contractor As New GDta.GContractor
        contractor.Contractor.Value = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "contractor.xml"))

        Show("PrintDetailledCatalogue", GGDTAPublish.PrintDetailledCatalogue(catalogue, contractor))
        Show("PrintObjectInLanguage", GGDTAPublish.PrintObjectInLanguage(catalogue, contractor))
        Return 0
    End Function

    Private Sub Show(ByVal job As String, ByVal result As Boolean)
        Dim gb = New GBasic.GBGlobal().GB
        Console.WriteLine(job & ": " & result)
        If result Then
            Console.WriteLine(File.ReadAllText(Path.Combine(gb.GLocalPath, "Log", "DTA", "catalogue.txt")))
        Else
            Console.WriteLine(gb.Error.ToString())
        End If
    End Sub

End Module
