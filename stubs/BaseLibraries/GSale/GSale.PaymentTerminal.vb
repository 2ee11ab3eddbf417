' Stand-in for the maker's GSale library: GPT, the payment terminal of the cash desk as the
' settings describe it. [PaymentTerminal] Automatic, Wait, Question (1/true/yes), Param (the
' communication channel), Driver (the full name of the class that drives the terminal);
' [PaymentTerminalModes] <payment type code>=<terminal mode> for the payment types it takes.
Imports GBasic

Namespace GSale.GPaymentDeclaration

    Public Class GPaymentTerminal
        ''' <summary>
        ''' The terminal's driver, made from the class the settings name.
        ''' </summary>
        Public Terminal As Object
    End Class

    Public Class GPT
        Public Automatic As Boolean
        Public wait As Boolean
        Public Question As Boolean
        Public Param As String = ""
        Public PaymentTerminal As GPaymentTerminal

        Private Shared Function IsOn(ByVal key As String) As Boolean
            Select Case New GBGlobal().GB.Setting("PaymentTerminal", key, "").Trim().ToUpperInvariant()
                Case "1", "TRUE", "YES" : Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' The terminal of the settings; Nothing when they describe none.
        ''' </summary>
        Public Shared Function FindPT() As GPT
            Dim gb = New GBGlobal().GB
            If gb.Setting("PaymentTerminal", "Automatic", "") = "" Then Return Nothing
            Dim result As New GPT With {.Automatic = IsOn("Automatic"), .wait = IsOn("Wait"), .Question = IsOn("Question"),
                                        .Param = gb.Setting("PaymentTerminal", "Param", "")}
            Dim driver = gb.Setting("PaymentTerminal", "Driver", "")
            For Each assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim type = If(driver = "", Nothing, assembly.GetType(driver, False))
                If type IsNot Nothing Then
                    result.PaymentTerminal = New GPaymentTerminal With {.Terminal = Activator.CreateInstance(type)}
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' The terminal mode that takes a payment type; Nothing when the terminal takes none.
        ''' </summary>
        Public Function FindG7PaymentType(ByVal paymentTypeCode As String) As GDevice.GPTLink
            Dim mode = New GBGlobal().GB.Setting("PaymentTerminalModes", paymentTypeCode, "")
            If mode = "" Then Return Nothing
            Dim link As New GDevice.GPTLink
            CallByName(link, "PTMode", CallType.Let, mode)
            Return link
        End Function
    End Class

End Namespace
