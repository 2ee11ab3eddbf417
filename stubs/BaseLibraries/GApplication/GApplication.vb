' Stand-in for the maker's GApplication library: the cash drawer. It is used when the settings say
' so ([Devices] CashDrawer=1); opening it writes a line to <GLocalPath>\Devices\CashDrawer.txt.

Namespace GApplication

    Public Class GCashDrawer
        Public Shared ReadOnly CashDrawer As New GCashDrawer

        ''' <summary>
        ''' True when the cash desk has a cash drawer.
        ''' </summary>
        Public ReadOnly Property UseCashDrawer As Boolean
            Get
                Return GDevice.GDeviceFiles.SettingIsOn("CashDrawer")
            End Get
        End Property

        Public Function OpenCashDrawer() As Boolean
            If Not UseCashDrawer Then
                Dim gb = New GBasic.GBGlobal().GB
                gb.Error.InitWithString("No cash drawer configured", GBasic.GDeclaration.EErrorLevel.error, "GCashDrawer", "OpenCashDrawer", "")
                Return False
            End If
            GDevice.GDeviceFiles.AppendLine("CashDrawer", "open")
            Return True
        End Function
    End Class

End Namespace
