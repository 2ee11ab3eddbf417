' Stand-in for the maker's GSale library: GGSale, the sale journal of the cash desk (the current
' shift, its transactions and lines, their cancellation and their totals), and GSLGlobal, its
' holder. The journal is the store "GSale" ([Data] GSale= in the settings), opened by Init and
' written back by EndTransaction(True) or by the writes made outside a transaction.
Imports System.Collections.Generic
Imports System.IO
Imports GBasic
Imports GSale.GDeclaration

Namespace GSale

    Public Class GSLGlobal
        Private Shared ReadOnly _gsl As New GGSale

        ''' <summary>
        ''' One GGSale for the whole process.
        ''' </summary>
        Public ReadOnly Property GSL As GGSale
            Get
                Return _gsl
            End Get
        End Property
    End Class

    Public Class GGSale
        Implements GBasic.IServerManager
        Private _cashState As New GSCashState
        Private _opened As Boolean
        Private _inTransaction As Boolean
        Private _editingMoreInfos As Boolean

        ''' <summary>
        ''' The current shift: the one the cash desk sells in, or the one a cashier opened.
        ''' </summary>
        Public ReadOnly Property SCashState As GSCashState
            Get
                Return _cashState
            End Get
        End Property

        Friend ReadOnly Property InTransaction As Boolean
            Get
                Return _inTransaction
            End Get
        End Property

        ''' <summary>
        ''' The file of the current shift.
        ''' </summary>
        Public ReadOnly Property DBPath As String
            Get
                Return _cashState.GetFileName()
            End Get
        End Property

        Private Shared Function Fail(ByVal text As String, ByVal methodName As String, Optional ByVal info As String = "") As Boolean
            Return GSaleRecord.Fail(text, "GGSale", methodName, info)
        End Function

#Region "Store and transaction"

        Public Function Init() As Boolean
            Try
                GStore.Open("GSale")
            Catch ex As Exception
                Return Fail(ex.Message, "Init", ex.GetType().Name)
            End Try
            _cashState = New GSCashState
            _inTransaction = False
            _opened = True
            Return True
        End Function

        Public ReadOnly Property IsConnected As Boolean Implements GBasic.IServerManager.IsConnected
            Get
                Return _opened
            End Get
        End Property

        Public ReadOnly Property Name As String Implements GBasic.IServerManager.Name
            Get
                Return "GSale"
            End Get
        End Property

        Public Function TestConnection(ByVal updateStatus As Boolean) As Boolean Implements GBasic.IServerManager.TestConnection
            Return _opened
        End Function

        ''' <summary>
        ''' Reads the journal again (outside a transaction) and the current shift from it.
        ''' </summary>
        Public Function Reconnect() As Boolean Implements GBasic.IServerManager.Reconnect
            If _inTransaction Then Return Fail("A transaction is open", "Reconnect")
            Dim current = _cashState
            If Not Init() Then Return False
            _cashState = current
            ReloadCashState()
            Return True
        End Function

        ''' <summary>
        ''' Reserves the current shift for a cashier; there must be one.
        ''' </summary>
        Public Function LockDatabase() As Boolean
            If Not _cashState.IsStored Then Return Fail("No shift is loaded", "LockDatabase")
            Return True
        End Function

        Public Function BeginTransaction() As Boolean
            _inTransaction = True
            Return True
        End Function

        ''' <summary>
        ''' Ends the transaction: commit writes the journal file, otherwise what was written since
        ''' BeginTransaction is dropped and the current shift read again.
        ''' </summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            _inTransaction = False
            Try
                If commit Then
                    GStore.Get("GSale").Commit()
                Else
                    GStore.Get("GSale").Rollback()
                    ReloadCashState()
                End If
            Catch ex As Exception
                Return Fail(ex.Message, "EndTransaction", ex.GetType().Name)
            End Try
            Return True
        End Function

        Private Sub ReloadCashState()
            Dim stored As New GSCashState
            If _cashState.InternalRef.Value <> "" AndAlso stored.Load("CompanyCode", _cashState.CompanyCode.Value, "InternalRef", _cashState.InternalRef.Value) Then _cashState = stored
        End Sub

        ''' <summary>
        ''' Runs SQL on the journal (GSale.Query.vb): its rows and their count.
        ''' </summary>
        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef result As DAO.Recordset, ByRef count As Integer) As Boolean
            count = 0
            Dim rows As System.Data.DataTable
            Try
                rows = Query(sql)
            Catch ex As Exception
                Return Fail(ex.Message, "ExecuteQueryWithResult", sql)
            End Try
            result = New DAO.Recordset(rows)
            count = rows.Rows.Count
            Return True
        End Function

#End Region

#Region "Kinds of operations"

        Public Function IsPaymentOperation(ByVal type As EOperation) As Boolean
            Select Case type
                Case EOperation.Payment, EOperation.Refund, EOperation.eoINVOICE, EOperation.CashMovement
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' A product line: anything but a header, a payment, a note or a permission state.
        ''' </summary>
        Public Function IsSaleOperation(ByVal type As EOperation) As Boolean
            Select Case type
                Case 0, EOperation.Transaction, EOperation.Feedback, EOperation.Info, EOperation.PRICE, EOperation.STOCK_INITIALISATION,
                     EOperation.DEPOSED, EOperation.BOOKED, EOperation.USED, EOperation.MODIFIED
                    Return False
            End Select
            Return Not IsPaymentOperation(type)
        End Function

        Public Function IsLinkOperation(ByVal type As EOperation) As Boolean
            Select Case type
                Case EOperation.LinkSales, EOperation.LinkRefund, EOperation.DepositFridge, EOperation.DepositFridgeClose
                    Return True
            End Select
            Return False
        End Function

        Public Function IsMainOperation(ByVal type As EOperation) As Boolean
            Return IsSaleOperation(type) AndAlso Not IsLinkOperation(type)
        End Function

        ''' <summary>
        ''' A line that takes back what was sold: cancellations, refunds, deposits returned.
        ''' </summary>
        Public Function IsCancelOperation(ByVal type As EOperation) As Boolean
            Select Case type
                Case EOperation.CANCEL_WITH_REFUND, EOperation.CANCEL_WITHOUT_REFUND, EOperation.Basket, EOperation.LinkRefund, EOperation.FridgeClear,
                     EOperation.DepositFridgeClose, EOperation.OP_CAUTIONRETURN, EOperation.cCoDeposit, EOperation.cTKSCancelATicket
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' A line of an order voucher: ordered, not paid at the cash desk.
        ''' </summary>
        Public Function IsVoucherOperation(ByVal type As EOperation) As Boolean
            Select Case type
                Case EOperation.Order, EOperation.DepositFridge, EOperation.FridgeClear, EOperation.DepositFridgeClose
                    Return True
            End Select
            Return False
        End Function

#End Region

#Region "Operations"

        ''' <summary>
        ''' Loads what was found into the caller's record, or hands the record over.
        ''' </summary>
        Private Shared Function Give(ByVal found As GSOperation, ByRef operation As GSOperation) As Boolean
            If operation Is Nothing OrElse operation Is found Then
                operation = found
                Return True
            End If
            Return operation.Find(found)
        End Function

        Public Function FindSOperation(ByVal internalRef As Double, ByRef operation As GSOperation) As Boolean
            Return FindSOperationFromSCashState(_cashState.CompanyCode, _cashState.InternalRef, internalRef, operation)
        End Function

        Public Function FindSOperationFromSCashState(ByVal companyCode As GBString, ByVal cashStateRef As GBString, ByVal internalRef As Double, ByRef operation As GSOperation) As Boolean
            If operation Is Nothing Then operation = New GSOperation
            Return operation.Find(companyCode.Value, cashStateRef.Value, internalRef)
        End Function

        ''' <summary>
        ''' The header of a transaction of the current shift.
        ''' </summary>
        Public Function FindSOperationTransaction(ByVal transactionCode As Integer, ByRef operation As GSOperation) As Boolean
            Return FindSOperationTransaction(_cashState.CompanyCode, _cashState.InternalRef, transactionCode, operation)
        End Function

        Public Function FindSOperationTransaction(ByVal companyCode As GBString, ByVal cashStateRef As GBString, ByVal transactionCode As Integer, ByRef operation As GSOperation) As Boolean
            Dim header = GSOperation.Journal(companyCode.Value, cashStateRef.Value, "TransactionCode", transactionCode).Find(Function(o) o.OperationType = EOperation.Transaction)
            If header Is Nothing Then Return Fail("Transaction not found", "FindSOperationTransaction", CStr(transactionCode))
            Return Give(header, operation)
        End Function

        Friend Function FindLastOperation(ByVal companyCode As String, ByVal cashStateRef As String, ByRef operation As GSOperation) As Boolean
            Dim all = GSOperation.Journal(companyCode, cashStateRef)
            If all.Count = 0 Then Return Fail("The shift has no operation", "FindLastOperation", cashStateRef)
            Return Give(all(all.Count - 1), operation)
        End Function

        ''' <summary>
        ''' The last operation of the current shift.
        ''' </summary>
        Public Function FindLastOperation(ByRef operation As GSOperation) As Boolean
            Return FindLastOperation(_cashState.CompanyCode.Value, _cashState.InternalRef.Value, operation)
        End Function

        ''' <summary>
        ''' The last operation of the current shift, whose InternalRef + 1 is the next one's.
        ''' </summary>
        Public Function FindNextOperation(ByRef operation As GSOperation) As Boolean
            Return FindLastOperation(operation)
        End Function

        ''' <summary>
        ''' The last operation, when it is a line sold with a main line.
        ''' </summary>
        Public Function FindLastOperationWithLinked(ByRef operation As GSOperation) As Boolean
            Dim last As GSOperation = Nothing
            If Not FindLastOperation(last) Then Return False
            If last.MainInternalRef <= 0 Then Return Fail("The last operation is not linked", "FindLastOperationWithLinked")
            Return Give(last, operation)
        End Function

        Public Function FindAllSOperationsFromTransactionEx(ByVal companyCode As GBString, ByVal cashStateRef As GBString, ByVal transactionCode As Integer, ByVal mode As FindFirstSOperationFromTransactionModeEnum, ByRef operations As List(Of GSOperation)) As Boolean
            Dim shift As New GSCashState
            shift.CompanyCode.Value = companyCode.Value
            shift.InternalRef.Value = cashStateRef.Value
            Return shift.FindAllSOperationsFromTransactionEx(transactionCode, mode, operations)
        End Function

        Public Sub EndFindSOperationFromTransaction()
            _cashState.EndFindSOperationFromTransaction()
        End Sub

        ''' <summary>
        ''' Deletes the operations of a transaction of the current shift, but the one kept.
        ''' </summary>
        Public Function DeleteTransaction(ByVal transactionCode As Integer, ByVal kept As GSOperation, Optional ByVal commit As Boolean = True) As Boolean
            For Each operation In _cashState.Operations(transactionCode)
                If kept IsNot Nothing AndAlso kept.InternalRef = operation.InternalRef Then Continue For
                If Not operation.DeleteOne(False) Then Return False
            Next
            If commit Then GStore.Get("GSale").Commit()
            Return True
        End Function

        ''' <summary>
        ''' Gives the line the next ticket numbers of the shift.
        ''' </summary>
        Public Function SetOperationNumFirstTicket(ByVal operation As GSOperation, Optional ByVal commit As Boolean = True) As Boolean
            operation.NumFirstTicket = _cashState.NumLastTicket + 1
            _cashState.NumLastTicket += Math.Max(1, Math.Abs(operation.Quantity))
            If _cashState.NumFirstTicket = 0 Then _cashState.NumFirstTicket = operation.NumFirstTicket
            Return operation.Update(commit)
        End Function

        ''' <summary>
        ''' Fills the print context of the reference data (GData's *ToEdit values) with the
        ''' receipt of a transaction.
        ''' </summary>
        Public Function PreparePrintingReceipt(ByVal transactionCode As Integer) As Boolean
            Dim header As GSOperation = Nothing
            If Not FindSOperationTransaction(transactionCode, header) Then Return False
            Dim amount, secondAmount As Double
            Dim negative As Boolean
            CalculateAmount(transactionCode, Nothing, Nothing, amount, secondAmount, negative, True)
            Try
                Dim gd As Object = CObj(New GData.GDGlobal()).GD
                gd.PriceToEdit = amount
                gd.OperationDateToEdit = header.OperationDate.Value
                gd.AccountingDateToEdit.Value = _cashState.AccountingDate.Value
                gd.CashDeskToEdit.Value = _cashState.CashDeskCode.Value
                gd.UserToEdit.Value = header.UserCode.Value
            Catch ex As Exception
                Return Fail(ex.Message, "PreparePrintingReceipt", ex.GetType().Name)
            End Try
            Return True
        End Function

#End Region

#Region "More-infos"

        Private Shared Function MoreInfoCode(ByVal moreInfo As Object) As String
            Return CStr(moreInfo.Code.Value)
        End Function

        ''' <summary>
        ''' The operations (of any shift) whose more-info of this kind holds the value; counts
        ''' gives, for each, how many of its tickets hold it.
        ''' </summary>
        Public Function FindSOperationsFromMoreInfo(ByVal moreInfo As GData.GMoreInfo, ByVal value As GBString, ByRef operations As GCollectionGSOperation, ByRef counts As Dictionary(Of GSOperation, Integer)) As Boolean
            operations = New GCollectionGSOperation
            counts = New Dictionary(Of GSOperation, Integer)
            Dim found As New Dictionary(Of String, GSOperation)
            For Each info In GSaleRecord.Query(Of GSSaleMoreInfo)("CompanyCode", CObj(moreInfo).CompanyCode.Value, "Code", MoreInfoCode(moreInfo), "Info", value)
                Dim key = info.SCashState_InternalRef.Value & "/" & GStore.ToText(info.SOperation_InternalRef)
                Dim operation As GSOperation = Nothing
                If Not found.TryGetValue(key, operation) Then
                    operation = New GSOperation
                    If Not operation.Find(info.CompanyCode.Value, info.SCashState_InternalRef.Value, info.SOperation_InternalRef) Then Continue For
                    found(key) = operation
                    operations.Add(operation)
                    counts(operation) = 0
                End If
                counts(operation) += 1
            Next
            Return operations.Count > 0
        End Function

        ''' <summary>
        ''' The lines sold with the operations found by FindSOperationsFromMoreInfo.
        ''' </summary>
        Public Function FindSOperationsLinkTicketFromMoreInfo(ByVal moreInfo As GData.GMoreInfo, ByVal value As GBString, ByRef operations As GCollectionGSOperation) As Boolean
            Dim mains As GCollectionGSOperation = Nothing
            FindSOperationsFromMoreInfo(moreInfo, value, mains, Nothing)
            operations = New GCollectionGSOperation
            For Each main In mains
                Dim links As List(Of GSOperation) = Nothing
                main.FindAllSOperationsLinkTicket(links, False)
                For Each link In links
                    operations.Add(link)
                Next
            Next
            Return operations.Count > 0
        End Function

        ''' <summary>
        ''' The operations (of any shift) with a more-info of any kind holding the value.
        ''' </summary>
        Public Function FindSOperationsFromMoreInfoValue(ByVal value As GBString) As GCollectionGSOperation
            Dim result As New GCollectionGSOperation
            Dim seen As New HashSet(Of String)
            For Each info In GSaleRecord.Query(Of GSSaleMoreInfo)("Info", value)
                Dim operation As New GSOperation
                If seen.Add(info.CompanyCode.Value & "/" & info.SCashState_InternalRef.Value & "/" & GStore.ToText(info.SOperation_InternalRef)) AndAlso
                   operation.Find(info.CompanyCode.Value, info.SCashState_InternalRef.Value, info.SOperation_InternalRef) Then result.Add(operation)
            Next
            Return result
        End Function

        ''' <summary>
        ''' For the sale that holds the permission upid: each data carrier (CTNUM) with the
        ''' permissions (UPID) of that sale and of the lines sold with it. Nothing when no sale
        ''' holds it.
        ''' </summary>
        Public Function GetTicketAndLinkTicketPermissionInformationFromUPID(ByVal companyCode As String, ByVal upid As String) As Dictionary(Of String, List(Of String))
            Dim info = GSaleRecord.Query(Of GSSaleMoreInfo)("CompanyCode", companyCode, "Code", "UPID", "Info", upid).Find(Function(i) True)
            Dim main As New GSOperation
            If info Is Nothing OrElse Not main.Find(companyCode, info.SCashState_InternalRef.Value, info.SOperation_InternalRef) Then Return Nothing
            If main.MainInternalRef > 0 AndAlso Not main.Find(companyCode, info.SCashState_InternalRef.Value, main.MainInternalRef) Then Return Nothing
            Dim lines As List(Of GSOperation) = Nothing
            main.FindAllSOperationsLinkTicket(lines, False)
            lines.Insert(0, main)
            Dim result As New Dictionary(Of String, List(Of String))
            For Each line In lines
                Dim infos As List(Of GSSaleMoreInfo) = Nothing
                line.FindAllSSaleMoreInfos(infos)
                For Each permission In infos.FindAll(Function(i) i.Code.Value = "UPID")
                    Dim carrier = infos.Find(Function(i) i.Code.Value = "CTNUM" AndAlso i.NumOrder = permission.NumOrder)
                    Dim carrierId = If(carrier Is Nothing, "", carrier.Info.Value)
                    If Not result.ContainsKey(carrierId) Then result(carrierId) = New List(Of String)
                    result(carrierId).Add(permission.Info.Value)
                Next
            Next
            Return result
        End Function

        ''' <summary>
        ''' The support that issued the ticket holding the permission upid.
        ''' </summary>
        Public Function FindSSaleSupportFromUPID(ByVal upid As String, ByRef support As GSSaleSupport) As Boolean
            For Each info In GSaleRecord.Query(Of GSSaleMoreInfo)("Code", "UPID", "Info", upid)
                Dim operation As New GSOperation
                If operation.Find(info.CompanyCode.Value, info.SCashState_InternalRef.Value, info.SOperation_InternalRef) AndAlso
                   operation.FindSSaleSupport(info.NumOrder, support) Then Return True
            Next
            Return Fail("No support issued this permission", "FindSSaleSupportFromUPID", upid)
        End Function

        Private Function TransactionMoreInfos(ByVal transactionCode As Integer, ByVal code As GBString) As List(Of GSSaleMoreInfo)
            Dim result As New List(Of GSSaleMoreInfo)
            For Each operation In _cashState.Operations(transactionCode)
                Dim infos As List(Of GSSaleMoreInfo) = Nothing
                operation.FindAllSSaleMoreInfos(infos, False, code)
                result.AddRange(infos)
            Next
            Return result
        End Function

        Public Function FindAllSSaleMoreInfoValuesFromTransaction(ByVal transactionCode As Integer, ByVal code As GBString, ByRef values As GCompanyCodeLabelCollection) As Boolean
            values = New GCompanyCodeLabelCollection
            For Each info In TransactionMoreInfos(transactionCode, code)
                values.Add(New GCompanyCodeLabel With {.CompanyCode = info.CompanyCode.Value, .Code = info.Code.Value, .Label = info.Info.Value})
            Next
            Return values.Count > 0
        End Function

        Public Function IsExistingSSaleMoreInfoFromTransaction(ByVal transactionCode As Integer, ByVal code As GBString, ByRef exists As Boolean) As Boolean
            exists = TransactionMoreInfos(transactionCode, code).Count > 0
            Return True
        End Function

        Public Function DeleteSSaleMoreInfo(ByVal info As GSSaleMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            Return info.Remove(commit)
        End Function

        ''' <summary>
        ''' More-infos edited between Start and Stop are written when editing stops (outside a
        ''' transaction).
        ''' </summary>
        Public Function StartEditingSSaleMoreInfos() As Boolean
            _editingMoreInfos = True
            Return True
        End Function

        Public Function StopEditingSSaleMoreInfos() As Boolean
            If Not _editingMoreInfos Then Return Fail("No more-info is being edited", "StopEditingSSaleMoreInfos")
            _editingMoreInfos = False
            If Not _inTransaction Then GStore.Get("GSale").Commit()
            Return True
        End Function

        ''' <summary>
        ''' Searches of more-infos keep nothing open.
        ''' </summary>
        Public Sub EndFindSSaleMoreInfo()
        End Sub

        ''' <summary>
        ''' Whether another line or payment of the company already holds the value under this
        ''' more-info (ticket index of the operation itself left out).
        ''' </summary>
        Public Function DoIsInUseChecking(ByVal operation As GSOperation, ByVal moreInfo As GData.GMoreInfo, ByVal index As Integer, ByVal value As GBString, ByRef inUse As Boolean) As Boolean
            Dim code = MoreInfoCode(moreInfo)
            Dim own = Function(cashState As GBString, reference As Double) cashState.Value = operation.SCashState_InternalRef.Value AndAlso reference = operation.InternalRef
            inUse = GSaleRecord.Query(Of GSSaleMoreInfo)("CompanyCode", operation.CompanyCode, "Code", code, "Info", value).Exists(
                        Function(i) Not (own(i.SCashState_InternalRef, i.SOperation_InternalRef) AndAlso i.NumOrder = index)) OrElse
                    GSaleRecord.Query(Of GSPaymentMoreInfo)("CompanyCode", operation.CompanyCode, "Code", code, "Info", value).Exists(
                        Function(i) Not own(i.SCashState_InternalRef, i.SOperation_InternalRef))
            Return True
        End Function

#End Region

#Region "Totals"

        ''' <summary>
        ''' An amount of the main currency in another currency (0 without one).
        ''' </summary>
        Private Shared Function InCurrency(ByVal amount As Decimal, ByVal fromCurrency As Object, ByVal toCurrency As Object) As Double
            If toCurrency Is Nothing Then Return 0
            Try
                If fromCurrency Is Nothing Then fromCurrency = CObj(New GData.GDGlobal()).GD.MainCurrency
                If fromCurrency Is toCurrency OrElse CStr(fromCurrency.Code.Value) = CStr(toCurrency.Code.Value) Then Return CDbl(amount)
                Dim result As Double
                If fromCurrency.Convert(CDbl(amount), toCurrency, result) Then Return result
            Catch ex As Exception
                Fail(ex.Message, "InCurrency", ex.GetType().Name)
            End Try
            Return 0
        End Function

        Private Function Total(ByVal operations As List(Of GSOperation), ByVal productsOnly As Boolean) As Decimal
            Dim sum As Decimal = 0
            For Each operation In operations
                If IsVoucherOperation(operation.OperationType) OrElse (productsOnly AndAlso IsPaymentOperation(operation.OperationType)) Then Continue For
                sum += operation.BalanceValue()
            Next
            Return sum
        End Function

        ''' <summary>
        ''' What is left to pay on a transaction (its lines less its payments), or only the total
        ''' of its lines; order vouchers are not paid here and count nothing.
        ''' </summary>
        Public Function CalculateAmount(ByVal transactionCode As Integer, ByVal mainCurrency As GData.GCurrency, ByVal secondCurrency As GData.GCurrency, ByRef amount As Double, ByRef secondAmount As Double, ByRef isNegative As Boolean, Optional ByVal productsOnly As Boolean = False) As Boolean
            Dim sum = Total(_cashState.Operations(transactionCode), productsOnly)
            amount = CDbl(sum)
            secondAmount = InCurrency(sum, mainCurrency, secondCurrency)
            isNegative = sum < 0
            Return True
        End Function

        ''' <summary>
        ''' The total of the lines of the current shift.
        ''' </summary>
        Public Function CalculateTurnOver(ByVal mainCurrency As GData.GCurrency, ByVal secondCurrency As GData.GCurrency, ByRef amount As Double, ByRef secondAmount As Double, ByRef isNegative As Boolean) As Boolean
            Dim sum = Total(_cashState.Operations(), True)
            amount = CDbl(sum)
            secondAmount = InCurrency(sum, mainCurrency, secondCurrency)
            isNegative = sum < 0
            Return True
        End Function

        ''' <summary>
        ''' The total of the order-voucher lines of a transaction.
        ''' </summary>
        Public Function CalculateVoucher(ByVal transactionCode As Integer, ByVal mainCurrency As GData.GCurrency, ByVal secondCurrency As GData.GCurrency, ByRef amount As Double, ByRef secondAmount As Double) As Boolean
            Dim sum As Decimal = 0
            For Each operation In _cashState.Operations(transactionCode)
                If IsVoucherOperation(operation.OperationType) Then sum += If(IsCancelOperation(operation.OperationType), -1, 1) * Math.Abs(operation.Amount.Value + operation.Difference.Value)
            Next
            amount = CDbl(sum)
            secondAmount = InCurrency(sum, mainCurrency, secondCurrency)
            Return True
        End Function

        ''' <summary>
        ''' Splits the lines of a transaction between a term payment (the tickets of the payment
        ''' group; all of them when the group is empty) and what is paid at the cash desk.
        ''' </summary>
        Public Function CalculateTermAmount(ByVal tickets As Dictionary(Of GTicketCodeUsage, GData.GTicket), ByVal transactionCode As Integer, ByVal termCurrency As GData.GCurrency, ByVal cashDeskCurrency As GData.GCurrency, ByRef termAmount As Double, ByRef cashDeskAmount As Double) As Boolean
            Return SplitTerm(tickets, transactionCode, False, termCurrency, cashDeskCurrency, termAmount, cashDeskAmount)
        End Function

        ''' <summary>
        ''' As CalculateTermAmount, over the order-voucher lines.
        ''' </summary>
        Public Function CalculateTermVoucher(ByVal tickets As Dictionary(Of GTicketCodeUsage, GData.GTicket), ByVal transactionCode As Integer, ByVal termCurrency As GData.GCurrency, ByVal cashDeskCurrency As GData.GCurrency, ByRef termAmount As Double, ByRef cashDeskAmount As Double) As Boolean
            Return SplitTerm(tickets, transactionCode, True, termCurrency, cashDeskCurrency, termAmount, cashDeskAmount)
        End Function

        Private Function SplitTerm(ByVal tickets As Dictionary(Of GTicketCodeUsage, GData.GTicket), ByVal transactionCode As Integer, ByVal vouchers As Boolean, ByVal termCurrency As Object, ByVal cashDeskCurrency As Object, ByRef termAmount As Double, ByRef cashDeskAmount As Double) As Boolean
            Dim term, desk As Decimal
            For Each operation In _cashState.Operations(transactionCode)
                If Not IsSaleOperation(operation.OperationType) OrElse IsVoucherOperation(operation.OperationType) <> vouchers Then Continue For
                Dim value = If(IsCancelOperation(operation.OperationType), -1, 1) * Math.Abs(operation.Amount.Value + operation.Difference.Value)
                Dim key As New GTicketCodeUsage(operation.Usage.ToString(), operation.TicketCode.Value) With {.CompanyCode = operation.TicketCompanyCode.Value}
                If tickets Is Nothing OrElse tickets.Count = 0 OrElse tickets.ContainsKey(key) Then term += value Else desk += value
            Next
            termAmount = InCurrency(term, Nothing, termCurrency)
            cashDeskAmount = InCurrency(desk, Nothing, If(cashDeskCurrency, termCurrency))
            Return True
        End Function

        ''' <summary>
        ''' The tickets printed in the current shift and the first number among them.
        ''' </summary>
        Public Sub GetPrintedTicketNumber(ByRef firstTicketNumber As Integer, ByRef printedTickets As Integer)
            firstTicketNumber = 0
            printedTickets = 0
            For Each operation In _cashState.Operations()
                If Not IsSaleOperation(operation.OperationType) OrElse operation.NumFirstTicket <= 0 Then Continue For
                If firstTicketNumber = 0 OrElse operation.NumFirstTicket < firstTicketNumber Then firstTicketNumber = operation.NumFirstTicket
                printedTickets += Math.Max(0, operation.RealNumberOfPrinted)
            Next
        End Sub

        ''' <summary>
        ''' The tickets cancelled in the current shift and their (negative) value.
        ''' </summary>
        Public Sub GetCancelledTicket(ByRef cancelledTickets As Integer, ByRef balance As Double)
            cancelledTickets = 0
            balance = 0
            For Each operation In _cashState.Operations()
                If Not IsSaleOperation(operation.OperationType) OrElse Not IsCancelOperation(operation.OperationType) Then Continue For
                cancelledTickets += Math.Abs(operation.Quantity)
                balance += CDbl(operation.BalanceValue())
            Next
        End Sub

        ''' <summary>
        ''' The tickets sold for nothing in the current shift.
        ''' </summary>
        Public Sub GetFreeTicket(ByRef freeTickets As Integer)
            freeTickets = 0
            For Each operation In _cashState.Operations()
                If IsSaleOperation(operation.OperationType) AndAlso Not IsCancelOperation(operation.OperationType) AndAlso operation.Amount.Value = 0 Then freeTickets += operation.Quantity
            Next
        End Sub

        ''' <summary>
        ''' The transactions of the current shift that hold a line or a payment.
        ''' </summary>
        Public Sub GetTransactionQuantity(ByRef transactions As Integer)
            Dim codes As New HashSet(Of Integer)
            For Each operation In _cashState.Operations()
                If IsSaleOperation(operation.OperationType) OrElse IsPaymentOperation(operation.OperationType) Then codes.Add(operation.TransactionCode)
            Next
            transactions = codes.Count
        End Sub

#End Region

#Region "Cancellation and vouchers"

        ''' <summary>
        ''' A new line of the current transaction copying one of the journal.
        ''' </summary>
        Private Function CopyInto(ByVal operation As GSOperation, ByVal type As EOperation, ByVal transactionCode As Integer) As GSOperation
            Dim copy = operation.Copy()
            copy.OperationType = type
            copy.TransactionCode = transactionCode
            copy.SCashState_InternalRef.Value = _cashState.InternalRef.Value
            copy.InternalRef = 0
            copy.OperationDate.SetDateTimeNull()
            copy.NumberOfPrinted = -2
            copy.NumberOfDuplicate = -2
            copy.RealNumberOfPrinted = 0
            copy.RealNumberOfDuplicate = 0
            copy.IsAlreadyStored.Value = False
            copy.IssuingErrorsAlreadyCancelled.Value = False
            Return copy
        End Function

        ''' <summary>
        ''' Cancels a line in the current transaction. ReplaceOnlyCancellation adds a cancellation
        ''' line; ReplaceBothOriginalAndCancellation also marks the tickets of the original
        ''' cancelled; AddOnlyError only marks them, with a note (Feedback) in the journal.
        ''' </summary>
        Public Function CancelSaleOperation(ByVal operation As GSOperation, ByVal currentInternalRef As Double, ByVal currentTransactionCode As Integer, ByVal mode As CancelSOperationModeEnum, ByVal options As CancelSOperationOptionsEnum, ByRef generated() As GSOperation) As Boolean
            Dim commit = Not _inTransaction
            Dim line As GSOperation
            If mode = CancelSOperationModeEnum.AddOnlyError Then
                line = CopyInto(operation, EOperation.Feedback, currentTransactionCode)
                line.Quantity = 0
                line.Amount.Value = 0
                line.Difference.Value = 0
                line.CurrencyAmount.Value = 0
            Else
                Dim unpaid = IsVoucherOperation(operation.OperationType) OrElse operation.Amount.Value + operation.Difference.Value = 0
                line = CopyInto(operation, If(unpaid, EOperation.CANCEL_WITHOUT_REFUND, EOperation.CANCEL_WITH_REFUND), currentTransactionCode)
                line.MainInternalRef = 0
                line.CautionInternalRef = 0
                If (options And CancelSOperationOptionsEnum.CopyNumFirstTicket) = 0 Then line.NumFirstTicket = 0
                If (options And CancelSOperationOptionsEnum.CopyCashDeskValidityDate) = 0 AndAlso Not operation.StartValidityDate.DateIsNull() Then
                    line.StartValidityDate.Value = Date.Today
                    If Not operation.EndValidityDate.DateIsNull() Then line.EndValidityDate.Value = Date.Today + (operation.EndValidityDate.Value - operation.StartValidityDate.Value)
                End If
            End If
            line.CancelledInternalRef = operation.InternalRef
            line.InternalRef = currentInternalRef + 1
            If Not line.AddNew(commit) Then Return False
            If (options And CancelSOperationOptionsEnum.ComputeNewNumFirst) <> 0 AndAlso mode <> CancelSOperationModeEnum.AddOnlyError AndAlso
               Not SetOperationNumFirstTicket(line, commit) Then Return False
            If mode <> CancelSOperationModeEnum.ReplaceOnlyCancellation Then
                operation.IssuingErrorsAlreadyCancelled.Value = True
                If Not operation.Update(commit) Then Return False
            End If
            generated = {line}
            Return True
        End Function

        ''' <summary>
        ''' Cancels the lines of a transaction of the current shift in the current (last)
        ''' transaction: one cancellation per line not cancelled yet; payments are left to the
        ''' refund. The lines made are given back.
        ''' </summary>
        Public Function CancelTransaction(ByVal transactionCode As Integer, ByVal options As CancelTransactionOptionsEnum, ByRef generated() As GSOperation) As Boolean
            Dim last As GSOperation = Nothing
            If Not FindLastOperation(last) Then Return False
            Dim commit = (options And CancelTransactionOptionsEnum.NO_COMMIT_TRANSACTION) = 0 AndAlso Not _inTransaction
            Dim all = _cashState.Operations()
            Dim made As New List(Of GSOperation)
            Dim newRefs As New Dictionary(Of Double, Double)
            For Each operation In all.FindAll(Function(o) o.TransactionCode = transactionCode)
                If Not IsSaleOperation(operation.OperationType) OrElse IsCancelOperation(operation.OperationType) OrElse
                   all.Exists(Function(o) o.CancelledInternalRef = operation.InternalRef) Then Continue For
                Dim line = CopyInto(operation, If(IsVoucherOperation(operation.OperationType), EOperation.CANCEL_WITHOUT_REFUND, EOperation.CANCEL_WITH_REFUND), last.TransactionCode)
                line.CancelledInternalRef = operation.InternalRef
                If Not newRefs.TryGetValue(operation.MainInternalRef, line.MainInternalRef) Then line.MainInternalRef = 0
                If Not newRefs.TryGetValue(operation.CautionInternalRef, line.CautionInternalRef) Then line.CautionInternalRef = 0
                If Not line.AddNew(False) Then Return False
                newRefs(operation.InternalRef) = line.InternalRef
                made.Add(line)
            Next
            If made.Count = 0 Then Return Fail("The transaction has no line to cancel", "CancelTransaction", CStr(transactionCode))
            ' A move to another B2B customer gives the payments back too: the cancellation is settled.
            If (options And CancelTransactionOptionsEnum.B2B_MODIFICATION) <> 0 Then
                For Each payment In all.FindAll(Function(o) o.TransactionCode = transactionCode AndAlso IsPaymentOperation(o.OperationType))
                    Dim line = CopyInto(payment, EOperation.Refund, last.TransactionCode)
                    line.Amount.Value = -payment.Amount.Value
                    line.CurrencyAmount.Value = -payment.CurrencyAmount.Value
                    line.Difference.Value = -payment.Difference.Value
                    If Not line.AddNew(False) Then Return False
                Next
            End If
            If commit Then GStore.Get("GSale").Commit()
            generated = made.ToArray()
            Return True
        End Function

        ''' <summary>
        ''' Turns the order-voucher lines of the last transaction into the lines they stand for
        ''' (refunds only when allowed); operation is then the last line made.
        ''' </summary>
        Public Function CopyAllVoucherIntoSOperation(ByRef operation As GSOperation, ByVal withRefunds As Boolean) As Boolean
            Dim commit = Not _inTransaction
            Dim newRefs As New Dictionary(Of Double, Double)
            For Each voucher In _cashState.Operations(operation.TransactionCode)
                Dim type As EOperation
                Select Case voucher.OperationType
                    Case EOperation.Order : type = EOperation.TicketSales
                    Case EOperation.DepositFridge : type = EOperation.LinkSales
                    Case EOperation.FridgeClear : type = EOperation.Basket
                    Case EOperation.DepositFridgeClose : type = EOperation.LinkRefund
                    Case Else : Continue For
                End Select
                If IsCancelOperation(type) AndAlso Not withRefunds Then Continue For
                Dim line = CopyInto(voucher, type, voucher.TransactionCode)
                ' The line stands for the voucher: what the voucher took out of stock is not taken again.
                line.IsAlreadyStored.Value = voucher.IsAlreadyStored.Value
                If Not newRefs.TryGetValue(voucher.MainInternalRef, line.MainInternalRef) Then line.MainInternalRef = 0
                If Not line.AddNew(commit) Then Return False
                newRefs(voucher.InternalRef) = line.InternalRef
                operation = line
            Next
            Return True
        End Function

#End Region

#Region "Shifts"

        Private Shared Function IsOpen(ByVal shift As GSCashState) As Boolean
            Return (shift.Status And ECashStateStatus.CLOSED_COMPLETE) = 0
        End Function

        ''' <summary>
        ''' The shifts that meet the criteria, oldest first.
        ''' </summary>
        Private Shared Function Shifts(ByVal ParamArray criteria() As Object) As List(Of GSCashState)
            Dim result = GSaleRecord.Query(Of GSCashState)(criteria)
            result.Sort(Function(a, b) a.CreationDate.Value.CompareTo(b.CreationDate.Value))
            Return result
        End Function

        Private Shared Function ShiftAt(ByVal companyCode As GBString, ByVal accountingDate As GBDate, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByVal positionNumber As Integer) As GSCashState
            Return Shifts("CompanyCode", companyCode, "UserCode", userCode, "CashDeskModelCode", cashDeskModelCode, "CashDeskCode", cashDeskCode, "PositionNumber", positionNumber).
                Find(Function(s) s.AccountingDate.Value.Date = accountingDate.Value.Date)
        End Function

        Private Shared Function CurrentShift(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As GSCashState
            Return Shifts("CompanyCode", companyCode, "UserCode", userCode, "CashDeskModelCode", cashDeskModelCode, "CashDeskCode", cashDeskCode).FindLast(AddressOf IsOpen)
        End Function

        ''' <summary>
        ''' Makes the current shift the one whose file (full path or name) is given.
        ''' </summary>
        Public Function GetSCashStateFromFile(ByVal fileName As String) As Boolean
            Dim name = Path.GetFileName(If(fileName, "").Replace("\"c, "/"c))
            Dim shift = Shifts().Find(Function(s) String.Equals(s.GetFileNameWithOutPath(), name, StringComparison.OrdinalIgnoreCase))
            If shift Is Nothing Then Return Fail("No shift has this file", "GetSCashStateFromFile", fileName)
            _cashState = shift
            Return True
        End Function

        Public Function FindSCashState(ByVal companyCode As GBString, ByVal internalRef As GBString, ByRef cashState As GSCashState) As Boolean
            If cashState Is Nothing Then cashState = New GSCashState
            Return cashState.Load("CompanyCode", companyCode, "InternalRef", internalRef)
        End Function

        ''' <summary>
        ''' The open shift of a cashier at a cash desk with a sale profile.
        ''' </summary>
        Public Function FindSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskCode As GBString, ByVal cashDeskModelCode As GBString, ByRef cashState As GSCashState) As Boolean
            Dim shift = CurrentShift(companyCode, userCode, cashDeskModelCode, cashDeskCode)
            If shift Is Nothing Then Return Fail("No open shift", "FindSCashState", cashDeskCode.Value)
            cashState = shift
            Return True
        End Function

        ''' <summary>
        ''' The closed shifts of an accounting date, by position.
        ''' </summary>
        Public Function FindAllSCashStateWithDate(ByVal companyCode As GBString, ByVal accountingDate As GBDate, ByRef cashStates As List(Of GSCashState)) As Boolean
            cashStates = Shifts("CompanyCode", companyCode).FindAll(Function(s) Not IsOpen(s) AndAlso s.AccountingDate.Value.Date = accountingDate.Value.Date)
            cashStates.Sort(Function(a, b) a.PositionNumber.CompareTo(b.PositionNumber))
            Return cashStates.Count > 0
        End Function

        Public Function IsExistCurrentSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            Return CurrentShift(companyCode, userCode, cashDeskModelCode, cashDeskCode) IsNot Nothing
        End Function

        Public Function GetCurrentSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            Dim shift = CurrentShift(companyCode, userCode, cashDeskModelCode, cashDeskCode)
            If shift Is Nothing Then Return Fail("No open shift", "GetCurrentSCashState", cashDeskCode.Value)
            _cashState = shift
            Return True
        End Function

        ''' <summary>
        ''' Starts a new shift, today, numbered after the shifts of the cash desk on that date,
        ''' and makes it the current one.
        ''' </summary>
        Private Function StartShift(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByVal accountingDate As Date, ByVal status As ECashStateStatus) As Boolean
            Dim shift As New GSCashState
            shift.CompanyCode.Value = companyCode.Value
            shift.UserCode.Value = userCode.Value
            shift.CashDeskModelCode.Value = cashDeskModelCode.Value
            shift.CashDeskCode.Value = cashDeskCode.Value
            shift.InternalRef.Value = GStore.ToText(New GBGlobal().GB.InternalRef())
            shift.CreationDate.Value = Now
            shift.AccountingDate.Value = accountingDate.Date
            shift.PositionNumber = Shifts("CompanyCode", companyCode, "CashDeskCode", cashDeskCode).FindAll(Function(s) s.AccountingDate.Value.Date = accountingDate.Date).Count + 1
            shift.Status = status
            If Not shift.Update(Not _inTransaction) Then Return False
            _cashState = shift
            Return True
        End Function

        Public Function CreateCurrentSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString) As Boolean
            Return StartShift(companyCode, userCode, cashDeskModelCode, cashDeskCode, Date.Today, ECashStateStatus.NEW)
        End Function

        ''' <summary>
        ''' A new shift already closed, for adjustments on an accounting date.
        ''' </summary>
        Public Function CreateStoppedSCashState(ByVal companyCode As GBString, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByVal accountingDate As GBDate) As Boolean
            Return StartShift(companyCode, userCode, cashDeskModelCode, cashDeskCode, accountingDate.Value, ECashStateStatus.CLOSED_COMPLETE)
        End Function

        ''' <summary>
        ''' Closes the current shift on an accounting date.
        ''' </summary>
        Public Function StopCashDesk(ByVal accountingDate As GBDate, Optional ByVal updateSignature As Boolean = True) As Boolean
            _cashState.Status = _cashState.Status Or ECashStateStatus.CLOSED_COMPLETE
            If Not accountingDate.DateIsNull() Then _cashState.AccountingDate.Value = accountingDate.Value.Date
            Return _cashState.Update(Not _inTransaction, updateSignature)
        End Function

        Public Sub DisconnectSCashState()
            _cashState = New GSCashState
        End Sub

        ''' <summary>
        ''' Takes a shift back to its state before it was adjusted: the adjustment transactions
        ''' are deleted. The shift becomes the current one.
        ''' </summary>
        Public Function GetInitSCashState(ByVal companyCode As GBString, ByVal accountingDate As GBDate, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByVal positionNumber As Integer) As Boolean
            Dim shift = ShiftAt(companyCode, accountingDate, userCode, cashDeskModelCode, cashDeskCode, positionNumber)
            If shift Is Nothing Then Return Fail("Shift not found", "GetInitSCashState", cashDeskCode.Value)
            For Each operation In shift.Operations().FindAll(Function(o) o.TransactionCode >= shift.FirstAdjustTransaction)
                If Not operation.DeleteOne(False) Then Return False
            Next
            shift.Status = shift.Status And Not ECashStateStatus.SHIFT_ADJUSTED
            If Not shift.Update(Not _inTransaction) Then Return False
            _cashState = shift
            Return True
        End Function

        Public Function ChangeAccountingDate(ByVal companyCode As GBString, ByVal accountingDate As GBDate, ByVal userCode As GBString, ByVal cashDeskModelCode As GBString, ByVal cashDeskCode As GBString, ByVal positionNumber As Integer, ByVal newAccountingDate As GBDate) As Boolean
            Dim shift = ShiftAt(companyCode, accountingDate, userCode, cashDeskModelCode, cashDeskCode, positionNumber)
            If shift Is Nothing Then Return Fail("Shift not found", "ChangeAccountingDate", cashDeskCode.Value)
            shift.AccountingDate.Value = newAccountingDate.Value.Date
            If Not shift.Update(Not _inTransaction) Then Return False
            If shift.InternalRef.Value = _cashState.InternalRef.Value Then _cashState = shift
            Return True
        End Function

#End Region

    End Class

End Namespace
