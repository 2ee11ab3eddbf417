' Stand-in for the maker's GGGUISale library: the cash desk's own records of its shifts, kept apart
' from the sale journal in the store "GGGUISale" ([Data] GGGUISale= in the settings): a control
' record per shift (table SCashStateControl), which tells the current shift and lets its journal
' be checked, and the counters of each cash desk (table SCashdesk: receipts and tickets).
Imports System.Collections.Generic
Imports GBasic
Imports GSale.GDeclaration

Namespace GGGUISale

    Public Class GUISaleGlobal
        Private Shared ReadOnly _gguisale As New GGGGUISale

        ''' <summary>
        ''' One GGGGUISale for the whole process.
        ''' </summary>
        Public ReadOnly Property GGUISale As GGGGUISale
            Get
                Return _gguisale
            End Get
        End Property
    End Class

    Public Class GGGGUISale
        Private _inTransaction As Boolean

        Friend ReadOnly Property InTransaction As Boolean
            Get
                Return _inTransaction
            End Get
        End Property

        Public Function Init() As Boolean
            Try
                GStore.Open("GGGUISale")
            Catch ex As Exception
                Dim gb = New GBGlobal().GB
                gb.Error.InitWithException(ex, "GGGGUISale", "Init")
                Return False
            End Try
            _inTransaction = False
            Return True
        End Function

        Public Function BeginTransaction() As Boolean
            _inTransaction = True
            Return True
        End Function

        ''' <summary>
        ''' Writes the records (commit) or drops what was written since BeginTransaction.
        ''' </summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            _inTransaction = False
            Try
                If commit Then GStore.Get("GGGUISale").Commit() Else GStore.Get("GGGUISale").Rollback()
            Catch ex As Exception
                Dim gb = New GBGlobal().GB
                gb.Error.InitWithException(ex, "GGGGUISale", "EndTransaction")
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' The cash desk's counters, made at their first use.
        ''' </summary>
        Public Function FindSCashDesk(ByVal companyCode As GBString, ByVal cashDeskCode As GBString, ByRef cashDesk As GSCashdesk) As Boolean
            If cashDesk Is Nothing Then cashDesk = New GSCashdesk
            If cashDesk.Find(companyCode, cashDeskCode) Then Return True
            cashDesk.CompanyCode.Value = companyCode.Value
            cashDesk.CashDeskCode.Value = cashDeskCode.Value
            Return cashDesk.Save(True)
        End Function

        ''' <summary>
        ''' Takes quantity ticket numbers from the cash desk's counter (made at its first use);
        ''' numTicket is the first of them.
        ''' </summary>
        Public Function GetNextNumTicketAndUpdate(ByVal companyCode As GBString, ByVal cashDeskCode As GBString, ByVal quantity As Integer, ByRef numTicket As Integer) As Boolean
            Dim cashDesk As New GSCashdesk
            Dim exists = cashDesk.Find(companyCode, cashDeskCode)
            If Not exists Then
                cashDesk.CompanyCode.Value = companyCode.Value
                cashDesk.CashDeskCode.Value = cashDeskCode.Value
            End If
            numTicket = cashDesk.NumTicket + 1
            cashDesk.NumTicket += Math.Max(1, Math.Abs(quantity))
            Return cashDesk.Save(Not exists)
        End Function
    End Class

    ''' <summary>
    ''' The counters of a cash desk: the last receipt and the last ticket numbers it gave.
    ''' </summary>
    Public Class GSCashdesk
        Inherits GRecord

        Public CompanyCode As New GBString
        Public CashDeskCode As New GBString
        Public InvoiceNumber As Integer
        Public NumTicket As Integer

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return "GGGUISale"
            End Get
        End Property

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "SCashdesk"
            End Get
        End Property

        Friend Function Find(ByVal companyCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            Return StoreFind("CompanyCode", companyCode, "CashDeskCode", cashDeskCode)
        End Function

        Friend Function Save(ByVal add As Boolean) As Boolean
            Dim commit = Not New GUISaleGlobal().GGUISale.InTransaction
            Return If(add, StoreAdd(commit), StoreUpdate(commit))
        End Function

        Public Function Update() As Boolean
            Return Save(False)
        End Function
    End Class

    ''' <summary>
    ''' The control record of a shift of the sale journal: its keys, ticket numbers, status and
    ''' turnover as the cash desk last saved them.
    ''' </summary>
    Public Class GSCashStateControl
        Inherits GRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public UserCode As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public AccountingDate As New GBDate
        Public Status As ECashStateStatus
        Public NumFirstTicket As Integer
        Public NumLastTicket As Integer
        Public TurnOver As New GBDouble

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return "GGGUISale"
            End Get
        End Property

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "SCashStateControl"
            End Get
        End Property

        Private Shared ReadOnly Property CashState As GSale.GSCashState
            Get
                Return New GSale.GSLGlobal().GSL.SCashState
            End Get
        End Property

        Private Shared Function Controls(ByVal ParamArray criteria() As Object) As List(Of GSCashStateControl)
            Return New GSCashStateControl().StoreFindAll(Of GSCashStateControl)(criteria)
        End Function

        ''' <summary>
        ''' Takes the values of the current shift of the sale journal.
        ''' </summary>
        Private Sub CopyCashState()
            Dim shift = CashState
            CompanyCode.Value = shift.CompanyCode.Value
            SCashState_InternalRef.Value = shift.InternalRef.Value
            UserCode.Value = shift.UserCode.Value
            CashDeskCode.Value = shift.CashDeskCode.Value
            CashDeskModelCode.Value = shift.CashDeskModelCode.Value
            AccountingDate.Value = shift.AccountingDate.Value
            Status = shift.Status
            NumFirstTicket = shift.NumFirstTicket
            NumLastTicket = shift.NumLastTicket
            Dim amount, secondAmount As Double
            Dim negative As Boolean
            Dim gsl = New GSale.GSLGlobal().GSL
            gsl.CalculateTurnOver(Nothing, Nothing, amount, secondAmount, negative)
            TurnOver.Value = CDec(amount)
        End Sub

        Public Function AddNew(Optional ByVal commit As Boolean = True) As Boolean
            CopyCashState()
            Return StoreAdd(commit)
        End Function

        ''' <summary>
        ''' Saves the control of the current shift with its values of now.
        ''' </summary>
        Public Function Update(Optional ByVal commit As Boolean = True) As Boolean
            CopyCashState()
            Return StoreUpdate(commit)
        End Function

        ''' <summary>
        ''' Whether the current shift of the journal is the one controlled, with the ticket
        ''' numbers the control saved.
        ''' </summary>
        Public Function VerifySCashStateFromSCashStateControl() As Boolean
            Dim shift = CashState
            If shift.CompanyCode.Value = CompanyCode.Value AndAlso shift.InternalRef.Value = SCashState_InternalRef.Value AndAlso
               shift.NumFirstTicket = NumFirstTicket AndAlso shift.NumLastTicket = NumLastTicket Then Return True
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString("The shift does not match its control record", GBasic.GDeclaration.EErrorLevel.error, "GSCashStateControl", "VerifySCashStateFromSCashStateControl", SCashState_InternalRef.Value)
            Return False
        End Function

        Public Shared Function FindSCashStateControlFromInternalRef(ByVal companyCode As GBString, ByVal internalRef As GBString, ByRef control As GSCashStateControl) As Boolean
            If control Is Nothing Then control = New GSCashStateControl
            Return control.StoreFind("CompanyCode", companyCode, "SCashState_InternalRef", internalRef)
        End Function

        ''' <summary>
        ''' The control of the open shift of a cashier at a cash desk with a sale profile; True
        ''' with Nothing when there is none.
        ''' </summary>
        Public Shared Function FindCurrentSCashStateControl(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskCode As GBString, ByVal cashDeskModelCode As GBString, ByRef control As GSCashStateControl) As Boolean
            control = Controls("CompanyCode", companyCode, "UserCode", userCode, "CashDeskCode", cashDeskCode, "CashDeskModelCode", cashDeskModelCode).
                FindLast(Function(c) (c.Status And ECashStateStatus.CLOSED_COMPLETE) = 0)
            Return True
        End Function

        ''' <summary>
        ''' The ticket number a new shift of the cash desk starts at: after the last one its
        ''' shifts gave (1 for its first shift).
        ''' </summary>
        Public Shared Function FindNumFirstTicket(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByRef numFirstTicket As Integer) As Boolean
            Dim last = 0
            For Each control In Controls("CompanyCode", companyCode, "CashDeskCode", cashDeskCode)
                last = Math.Max(last, control.NumLastTicket)
            Next
            numFirstTicket = last + 1
            Return True
        End Function
    End Class

End Namespace
