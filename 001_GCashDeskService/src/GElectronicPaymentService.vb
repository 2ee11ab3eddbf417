' Connects the cash desk's electronic payment requests to a payment terminal driver, running each
' debit on a background thread so the desk can poll for the outcome. InitPaymentTerminal has to
' run first: it loads the terminal configuration, installs the driver and routes its trace events.
' While no driver is installed, StartPayment answers NotRequired. StartPayment launches DoPayment,
' which stores the driver's result in a field that CheckPayment reads once the thread has ended.
' CancelPayment and Terminate stop a pending debit through repeated Cancel calls, and Terminate
' then disposes of the driver.
Imports GCashDeskService.GGCashDeskService
Imports GSale.GPaymentDeclaration

Imports GData.GPaymentType
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.ApplicationServices
Imports GDevice
Imports GBData

Imports SkiData.ElectronicPayment
Imports System.Threading
Imports GBasicCS

Public Class GElectronicPaymentService
    Inherits ElectronicPaymentService

    ''' <summary>
    ''' Created lazily on first use. The constructor is Private, so MyInstance is the way to obtain
    ''' the object.
    ''' </summary>
    Private Shared _myInstance As GElectronicPaymentService
    ''' <summary>
    ''' Filled by InitPaymentTerminal. StartPayment reads it again for the payment type link and the
    ''' wait flag, and CheckPayment reads it for the Question flag.
    ''' </summary>
    Private Shared _paymentTerminalConfig As GPT
    ''' <summary>
    ''' Set only when InitPaymentTerminal installs a terminal successfully, and cleared by a failed
    ''' install or by Terminate. StartPayment treats Nothing as no terminal payment needed.
    ''' </summary>
    Private Shared _paymentTerminalDriver As ITerminal

    Private Enum LabelEnum
        InitFailed
    End Enum
    ''' <summary>
    ''' Looks up the label text in the Service message category, passing the enum value as the
    ''' message number; InitFailed, as the first member, is 0.
    ''' </summary>
    Private Shared Function FindMsg(num As LabelEnum) As String
        Return GGlobal.MyGMessage.FindMessage(EMessageCategory.Service, num)
    End Function

    ' current transaction properties
    Private _paymentData As TransactionData
    ''' <summary>
    ''' Written by the debit thread. CheckPayment reads it only after IsAlive has turned False.
    ''' </summary>
    Private _paymentResult As TransactionResult


    Private Sub New()
    End Sub

    ' useful in case of error, otherwise the DLL should manage the delay
    Private threadDoPayment As Thread
    Private Sub DoPayment()
        _paymentResult = _paymentTerminalDriver.Debit(_paymentData)
    End Sub

    Public Shared ReadOnly Property MyInstance() As GElectronicPaymentService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GElectronicPaymentService()
            End If
            Return _myInstance
        End Get
    End Property

    Public Overrides Function InitPaymentTerminal(login As LoginView) As ValidationView
        ' Reloads the configuration on each call, replacing the Shared settings that the other
        ' methods read.
        _paymentTerminalConfig = GPT.FindPT
        ' A missing or non-automatic terminal configuration is not an error. Initialization
        ' reports success without installing a driver.
        If _paymentTerminalConfig Is Nothing OrElse Not _paymentTerminalConfig.Automatic Then
            Return New ValidationView(True)
        End If
        ' A configuration marked automatic that carries no terminal object is reported with the
        ' InitFailed message.
        If _paymentTerminalConfig.PaymentTerminal Is Nothing Then
            Return New ValidationView(False, FindMsg(LabelEnum.InitFailed))
        End If

        _paymentTerminalDriver = _paymentTerminalConfig.PaymentTerminal.Terminal
        ' Driver trace events go to DoTrace, which forwards them to the FP trace source.
        AddHandler _paymentTerminalDriver.Trace, AddressOf DoTrace

        Dim tc = New TerminalConfiguration With {
            .CommunicationChannel = _paymentTerminalConfig.Param,
            .DeviceId = GGCashDeskService.MyInstance.CashDesk.Code.Value
        }

        ' Installation takes two steps. If BeginInstall returns False, the driver reference is
        ' dropped so that StartPayment later answers NotRequired. EndInstall runs only after
        ' BeginInstall has succeeded.
        If Not _paymentTerminalDriver.BeginInstall(tc) Then
            _paymentTerminalDriver = Nothing
            Return New ValidationView(False, FindMsg(LabelEnum.InitFailed))
        End If

        _paymentTerminalDriver.EndInstall()
        Return New ValidationView(True)

    End Function

    Private _trace As GTrace
    Private Sub OnTrace(level As GBasicCS.TraceLevel, message As String)
        ' The trace object is fetched on the first message and reused for later ones.
        If _trace Is Nothing Then
            _trace = GTrace.GetTrace(TraceSourceEnum.FP, True)
        End If
        _trace.Print(level, message)
    End Sub

    Private Sub DoTrace(sender As Object, e As TraceEventArgs)
        ' Missing or empty messages are dropped before any level mapping.
        If e Is Nothing OrElse String.IsNullOrEmpty(e.Message) Then
            Exit Sub
        End If

        Dim level As GBasicCS.TraceLevel
        ' Maps the framework's diagnostic levels onto the project's own levels. Verbose, Off and
        ' any other value become Debug.
        Select Case e.Level
            Case System.Diagnostics.TraceLevel.Error
                level = GBasicCS.TraceLevel.Error
            Case System.Diagnostics.TraceLevel.Warning
                level = GBasicCS.TraceLevel.Warning
            Case System.Diagnostics.TraceLevel.Info
                level = GBasicCS.TraceLevel.Info
            Case Else
                level = GBasicCS.TraceLevel.Debug
        End Select

        OnTrace(level, e.Message)

    End Sub

    Public Overrides Function StartPayment(
        login As Skidata.CashDeskServices.LoginView,
        shift As Skidata.CashDeskServices.ShiftView,
        transaction As Skidata.CashDeskServices.TransactionView,
        paymentOperation As Skidata.CashDeskServices.PaymentOperationView
        ) As Skidata.CashDeskServices.ElectronicPaymentView

        ' No PT driver
        If _paymentTerminalDriver Is Nothing OrElse login.LoginMode = LoginModeEnum.Reporting OrElse paymentOperation.Amount <= 0 Then
            ' Reporting logins and amounts of zero or below, such as 0 or -20, bypass the terminal
            ' entirely.
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.NotRequired)
        End If

        ' The payment type id is reduced to its parent code, which selects the terminal link
        ' configured for that payment type.
        Dim parentCode As String = GBasic.GGBasic.GetParentCodeFromId(paymentOperation.PaymentTypeId).Value
        Dim link As GDevice.GPTLink = _paymentTerminalConfig.FindG7PaymentType(parentCode)

        ' No PT driver for thius paymentype
        If link Is Nothing Then
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.NotRequired)
        End If

        ' already one payment operation
        If Not threadDoPayment Is Nothing Then
            ' A debit still in progress blocks a second one: the caller gets Required and no new
            ' thread starts. A finished thread that CheckPayment has not yet cleared is simply
            ' replaced below.
            If threadDoPayment.IsAlive Then
                Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Required)
            End If
        End If

        ' Select payment method:
        ' needed for Elos, not for Ingenico
        Dim ps As IPaymentSelector = TryCast(_paymentTerminalDriver, IPaymentSelector)
        If ps IsNot Nothing Then
            ' Picks the first selector whose ShortName equals the link's PTMode. If none matches,
            ' no Select call is made.
            For Each sel As PaymentSelector In ps.GetPaymentSelectors()
                If sel.ShortName = link.PTMode Then
                    ps.Select(sel)
                    Exit For
                End If
            Next
        End If

        ' create the transaction object
        _paymentData = New TransactionData(paymentOperation.Amount)
        ' execute the transaction (thread)
        threadDoPayment = New Thread(AddressOf DoPayment)
        ' StartPayment returns at once and the debit blocks only the new thread. The desk learns
        ' the outcome through CheckPayment.
        threadDoPayment.Start()

        ' With wait set, the desk is told Busy and polls CheckPayment. Otherwise Ready comes back
        ' immediately even though the debit thread is still running.
        If _paymentTerminalConfig.wait Then
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Busy)
        End If

        Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Ready)
    End Function

    Public Overrides Function CheckPayment(
        login As Skidata.CashDeskServices.LoginView,
        shift As Skidata.CashDeskServices.ShiftView,
        transaction As Skidata.CashDeskServices.TransactionView,
        paymentOperation As Skidata.CashDeskServices.PaymentOperationView,
        electronicPayment As Skidata.CashDeskServices.ElectronicPaymentView
        ) As Skidata.CashDeskServices.ElectronicPaymentView

        ' The PT driver has not been requested by CashDesk
        If threadDoPayment Is Nothing Then
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.NotRequired)
        End If

        ' Still waiting for result
        If threadDoPayment.IsAlive Then
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Busy)
        End If

        ' now we have a result (done or Failed)
        threadDoPayment = Nothing

        ' Payment done
        If TypeOf _paymentResult Is TransactionDoneResult Then
            ' The thread reference was cleared just above, so a second CheckPayment for the same
            ' payment answers NotRequired rather than repeating this result.
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Ready)
        ElseIf TypeOf _paymentResult Is TransactionFailedResult Then
            Dim result As TransactionFailedResult = CType(_paymentResult, TransactionFailedResult)
            Dim status As ElectronicPaymentStatusEnum = ElectronicPaymentStatusEnum.Error
            ' The Question flag decides whether a failure can be recovered: False gives
            ' ErrorWithRecovery and True gives a plain Error. Both carry the driver's operator
            ' text.
            If Not _paymentTerminalConfig.Question Then
                status = ElectronicPaymentStatusEnum.ErrorWithRecovery
            End If
            Return New ElectronicPaymentView(status, result.OperatorDisplayText)
        Else
            ' We did not manage that case (this is unknown)
            Return New ElectronicPaymentView(ElectronicPaymentStatusEnum.Error, "Unknown result type: " & _paymentResult.GetType.ToString)
        End If

    End Function

    Public Overrides Function CancelPayment(
        login As Skidata.CashDeskServices.LoginView,
        shift As Skidata.CashDeskServices.ShiftView,
        transaction As Skidata.CashDeskServices.TransactionView,
        electronicPayment As Skidata.CashDeskServices.ElectronicPaymentView
        ) As Skidata.Services.ValidationView

        ' True when nothing was pending or the debit thread ended within the retry window.
        ' Otherwise the message asks the cashier to wait and try again.
        Dim cancelled = CancelPendingPayment()

        Dim errorMessage = String.Empty
        If Not cancelled Then
            errorMessage = "Annulation impossible (la fonction ne répond pas). Veuillez patienter et réessayer"
        End If
        Return New ValidationView(cancelled, errorMessage)
    End Function

    Private Function CancelPendingPayment() As Boolean

        ' The PT driver has not been requested by CashDesk or not available anymore (alredy done payment)
        If threadDoPayment Is Nothing OrElse Not threadDoPayment.IsAlive Then
            ' No thread, or a thread that has finished, counts as cancelled, so a repeated cancel
            ' also returns True.
            Return True
        End If

        OnTrace(GBasicCS.TraceLevel.Error, "CancelPendingPayment")

        ' Up to five rounds, each a Cancel followed by a one-second Join, give a stuck terminal
        ' about five seconds before False is returned. Exceptions from Cancel are swallowed, so
        ' every round still waits on the thread.
        For i = 1 To 5
            Try
                _paymentTerminalDriver.Cancel()
            Catch
            End Try

            If threadDoPayment.Join(1000) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub KillPendingPayment()
        ' The thread is aborted only after all the cancel rounds have failed.
        If CancelPendingPayment() Then
            Return
        End If
        OnTrace(GBasicCS.TraceLevel.Error, "KillPendingPayment: Payment thread was killed because it does not respond to Cancel")
        Try
            threadDoPayment.Abort()
        Catch
        End Try
    End Sub




    Public Sub Terminate()

        ' abort pending payment
        KillPendingPayment()

        ' KillPendingPayment runs before Dispose, so the driver is disposed only after the debit
        ' thread has ended or been aborted. Clearing the reference makes later StartPayment calls
        ' answer NotRequired.
        If _paymentTerminalDriver Is Nothing Then
            Return
        End If
        Try
            _paymentTerminalDriver.Dispose()
        Catch
        End Try
        _paymentTerminalDriver = Nothing

    End Sub

End Class
