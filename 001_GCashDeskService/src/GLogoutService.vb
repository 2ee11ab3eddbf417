' Decides whether a cash desk user may log out, and for login/logout sessions also unlocks the
' database and keeps the shift-movement flag in the cash state in step with the operations made
' since login. The last sale operation decides validity: an order without payment and with no
' order code passes, and so does a closing payment whose transaction totals zero. Anything else
' keeps the "transaction must be finished" refusal. Only a passing result reaches the database
' unlock and the cash-state update, and either can still turn it into a failure.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports GData.GDeclaration
Imports GSale.GDeclaration

''' <summary>
''' Reached through the lazily created shared instance, since the constructor is private.
''' </summary>
Public Class GLogoutService
    Inherits LogoutService

    Private Const _cLocalizationDomain As Integer = 5

    Private Const _cArgumentNull As Integer = 0

    Private Const _cLastOperationNotFound As Integer = 1

    Private Const _cTransactionMustBeFinished As Integer = 2

    Private Sub New()
    End Sub

    Private Shared _myInstance As GLogoutService

    ''' <summary>
    ''' Creates the instance on first access with no locking, so two threads racing on the first
    ''' call could each build one.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GLogoutService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GLogoutService()
            End If

            Return _myInstance
        End Get
    End Property

    Public Overrides Function ValidateLogout(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As ValidationView
        ' Starts as a refusal so that any operation type not matched below is rejected with the
        ' "transaction must be finished" message.
        Dim result As ValidationView = New ValidationView(False, GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, _cTransactionMustBeFinished))

        If transaction Is Nothing Then
            result = New ValidationView(False, GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, _cArgumentNull))
            Return result
        End If


        'Check that the last operation is finished
        Dim MySOperation As GSale.GSOperation = New GSale.GSOperation()
        ' A failed lookup only replaces the message, so the checks below still run on the empty
        ' operation object.
        If Not (GGlobal.MyGSale.FindLastOperation(MySOperation)) Then
            result = New ValidationView(False, GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, _cLastOperationNotFound))
        End If

        Dim Total As Double
        Dim SecondTotal As Double
        Dim OK As Boolean
        'Check that last transaction was closed, and SPayment was for open order and amount = 0
        If (MySOperation.OperationType = EOperation.ShOrderWithoutPayment AndAlso _
            MySOperation.OrderCode.Value.Length = 0) Then
            result = New ValidationView(True)
        ElseIf (MySOperation.OperationType = EOperation.ShClosePayment OrElse _
                MySOperation.OperationType = EOperation.ShClosePaymentAY) Then
            ' Totals the transaction in the main and second currencies, and only the main-currency
            ' total decides the outcome, compared through IsDoubleEQ rather than with an exact
            ' equality test.
            GGlobal.MyGSale.CalculateAmount(Int32.Parse(transaction.Id), GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, Total, SecondTotal, OK, False)
            If (GGlobal.MyGBasic.IsDoubleEQ(Total, 0.0)) Then
                result = New ValidationView(True)
            End If
        End If

        ' The unlock happens only for login/logout sessions and only after validation passed, so a
        ' refused logout leaves the database locked.
        If result.Value AndAlso login.LoginMode = LoginModeEnum.LoginLogout Then
            If Not GSDControl.GSDControl.MyInstance.UnLockDatabase() Then
                result = New ValidationView(False, HelperModule.GetExceptionString())
            End If
        End If

        If result.Value AndAlso login.LoginMode = LoginModeEnum.LoginLogout Then
            ' A different last operation than the one recorded at login means the shift had
            ' movements, so the ShiftMovAY bit is set and saved. If none happened but the bit was
            ' set during this session, it is cleared again and saved.
            If (GGCashDeskService.MyInstance.LastOperationCodeOnLogin <> MySOperation.InternalRef) Then
                GGlobal.MyGSale.SCashState.Status = GGlobal.MyGSale.SCashState.Status Or (ECashStateStatus.ShiftMovAY)
                If (Not GShiftService.MyInstance.UpdateSCashState(login, False, False)) Then
                    result = New ValidationView(False, HelperModule.GetExceptionString())
                End If
            ElseIf ((GGCashDeskService.MyInstance.LastShiftStatusOnLogin And ECashStateStatus.ShiftMovAY) <> ECashStateStatus.ShiftMovAY AndAlso
                   (GGlobal.MyGSale.SCashState.Status And ECashStateStatus.ShiftMovAY) = ECashStateStatus.ShiftMovAY) Then
                GGlobal.MyGSale.SCashState.Status = GGlobal.MyGSale.SCashState.Status And Not (ECashStateStatus.ShiftMovAY)
                If (Not GShiftService.MyInstance.UpdateSCashState(login, False, False)) Then
                    result = New ValidationView(False, HelperModule.GetExceptionString())
                End If
            End If
        End If


        Return result
    End Function
End Class
