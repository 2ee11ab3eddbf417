' Stand-in for the maker's GDriverFactory library: the drivers of the cash desk's card reader and
' customer display. The reader is a plain stand-in: it reads the id it is given (no hardware) and
' notes each read in <GLocalPath>\Devices\Reader.txt.
Imports System.IO
Imports GDevice.GDeclaration

Namespace GDriverFactory

    Public Class GReaderFactory
        Private Shared ReadOnly _reader As New GCardReader

        ''' <summary>
        ''' The reader of the cash desk.
        ''' </summary>
        Public Shared ReadOnly Property Reader As GCardReader
            Get
                Return _reader
            End Get
        End Property

        ''' <summary>
        ''' Makes the reader ready; the card on it at start is [Devices] ReaderId of the settings.
        ''' </summary>
        Public Shared Function InitReaders() As Boolean
            Dim gb = New GBasic.GBGlobal().GB
            Try
                _reader.PresentedId = gb.Setting("Devices", "ReaderId", "")
                Return True
            Catch ex As Exception
                gb.Error.InitWithException(ex, "GReaderFactory", "InitReaders")
                Return False
            End Try
        End Function
    End Class

    ''' <summary>
    ''' A card reader: it reads the id held to it (a data carrier id "chip type-serial number" or a
    ''' barcode), which a test or the cashier's input sets.
    ''' </summary>
    Public Class GCardReader
        Inherits GSDControl.IReaderPermission

        Public Property PresentedId As String = ""

        Public Overrides Function ReadDataCarrierId(ByVal source As EPaperSource) As String
            Dim gb = New GBasic.GBGlobal().GB
            If gb.GLocalPath <> "" Then
                Dim fileName = Path.Combine(Path.Combine(gb.GLocalPath, "Devices"), "Reader.txt")
                Directory.CreateDirectory(Path.GetDirectoryName(fileName))
                File.AppendAllText(fileName, String.Format("{0:yyyy-MM-dd HH:mm:ss} read {1}{2}", Now, PresentedId, Environment.NewLine))
            End If
            Return PresentedId
        End Function

        Public Overrides Sub EndReadPermission(ByVal source As EPaperSource)
        End Sub
    End Class

    Public Class GDisplayFactory
        ''' <summary>
        ''' The driver of the customer display the devices found.
        ''' </summary>
        Public Shared Function CreateDisplayDriver(ByVal display As GDevice.GDisplay) As GDevice.GDisplayDriver
            Return New GDevice.GDisplayDriver(display)
        End Function
    End Class

End Namespace
