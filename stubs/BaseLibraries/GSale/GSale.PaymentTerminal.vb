' Stand-in for the maker's GSale library: GPT, the payment terminal of the cash desk as the
' settings describe it. [PaymentTerminal] Automatic, Wait, Question (1/true/yes), Param (the
' communication channel), Driver (the full name of the class that drives the terminal);
' [PaymentTerminalModes] <payment type code>=<terminal mode> for the payment types it takes.
' GTerminal is the terminal: what it is sent goes to <GLocalPath>\Devices\PaymentTerminal.txt.
Imports System.Globalization
Imports System.Threading
Imports GBasic
Imports Skidata.ElectronicPayment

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

    ''' <summary>
    ''' The payment terminal. A debit is paid once the customer has presented the card: while a
    ''' test holds the card back (Hold) the debit runs on, until it is let go or cancelled; a test
    ''' sets NextFailureText to have the next debit refused with that text.
    ''' </summary>
    Public Class GTerminal
        Implements ITerminal, IPaymentSelector

        Public Shared Hold As Boolean
        Public Shared NextFailureText As String = ""
        Private Shared ReadOnly _selectors As PaymentSelector() = {New PaymentSelector("DEBIT", "Debit card"), New PaymentSelector("CREDIT", "Credit card")}
        Private _selector As PaymentSelector = _selectors(0)
        Private _cancelled As Boolean

        Public Event Trace As EventHandler(Of TraceEventArgs) Implements ITerminal.Trace

        Private Sub Write(ByVal line As String)
            GDevice.GDeviceFiles.AppendLine("PaymentTerminal", line)
            RaiseEvent Trace(Me, New TraceEventArgs(System.Diagnostics.TraceLevel.Info, line))
        End Sub

        Public Function BeginInstall(ByVal configuration As TerminalConfiguration) As Boolean Implements ITerminal.BeginInstall
            Write("install " & configuration.CommunicationChannel & " desk=" & configuration.DeviceId)
            Return True
        End Function

        Public Sub EndInstall() Implements ITerminal.EndInstall
            Write("ready")
        End Sub

        Public Function GetPaymentSelectors() As PaymentSelector() Implements IPaymentSelector.GetPaymentSelectors
            Return _selectors
        End Function

        Public Sub [Select](ByVal selector As PaymentSelector) Implements IPaymentSelector.Select
            _selector = selector
        End Sub

        Public Function Debit(ByVal transaction As TransactionData) As TransactionResult Implements ITerminal.Debit
            _cancelled = False
            Write(String.Format(CultureInfo.InvariantCulture, "debit {0:0.00} {1}", transaction.Amount, _selector.ShortName))
            Do While Hold AndAlso Not _cancelled
                Thread.Sleep(20)
            Loop
            Dim refusal = If(_cancelled, "Cancelled", NextFailureText)
            NextFailureText = ""
            If refusal <> "" Then
                Write("refused: " & refusal)
                Return New TransactionFailedResult(refusal)
            End If
            Write("paid")
            Return New TransactionDoneResult
        End Function

        Public Sub Cancel() Implements ITerminal.Cancel
            _cancelled = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Write("close")
        End Sub
    End Class

End Namespace
