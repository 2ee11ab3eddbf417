' Stand-in for the maker's GSale library: GSCashState, a shift of a cash desk (table SCashState of
' the store "GSale") and the searches over its part of the journal. A shift also has a file,
' <GPath>\DB\<company>\<accounting date yyyyMMdd>\<cash desk>_<InternalRef>.mdb, which is its id
' for the cash desk; the file only marks the shift (its journal stays in the store).
Imports System.Collections.Generic
Imports System.Data
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports GBasic
Imports GSale.GDeclaration

Namespace GSale

    Public Class GSCashState
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public InternalRef As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public UserCode As New GBString
        Public PositionNumber As Integer
        Public AccountingDate As New GBDate
        Public CreationDate As New GBDate
        Public Status As ECashStateStatus
        Public NumFirstTicket As Integer
        Public NumLastTicket As Integer
        ''' <summary>
        ''' The code of the first transaction made after the shift was adjusted; while it is not
        ''' adjusted, the code the next transaction would have.
        ''' </summary>
        Public FirstAdjustTransaction As Integer = 1
        ''' <summary>
        ''' "last signed InternalRef:SHA-256 of the signed lines", written by Update(, True).
        ''' </summary>
        Public Signature As String = ""

        Private _cursor As List(Of GSOperation)
        Private _cursorIndex As Integer

#Region "File"

        Public Function GetFileName() As String
            If InternalRef.Value = "" Then Return ""
            Return Path.Combine(Path.Combine(Path.Combine(Path.Combine(New GBGlobal().GB.GPath, "DB"), CompanyCode.Value),
                                AccountingDate.Value.ToString("yyyyMMdd")), GetFileNameWithOutPath())
        End Function

        Public Function GetFileNameWithOutPath() As String
            If InternalRef.Value = "" Then Return ""
            Return CashDeskCode.Value & "_" & InternalRef.Value & ".mdb"
        End Function

        ''' <summary>
        ''' Puts the shift's file where its accounting date says, removing it from another date.
        ''' </summary>
        Private Sub WriteFile()
            Dim fileName = GetFileName()
            If New GBGlobal().GB.GPath = "" OrElse fileName = "" Then Return
            Dim companyFolder = Path.GetDirectoryName(Path.GetDirectoryName(fileName))
            If Directory.Exists(companyFolder) Then
                For Each other In Directory.GetFiles(companyFolder, GetFileNameWithOutPath(), SearchOption.AllDirectories)
                    If Path.GetFullPath(other) <> Path.GetFullPath(fileName) Then File.Delete(other)
                Next
            End If
            If Not File.Exists(fileName) Then
                Directory.CreateDirectory(Path.GetDirectoryName(fileName))
                File.WriteAllText(fileName, "GSale shift " & InternalRef.Value & Environment.NewLine)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Saves the shift (adds it the first time); updateSignature signs its journal as it is.
        ''' </summary>
        Public Function Update(Optional ByVal commit As Boolean = True, Optional ByVal updateSignature As Boolean = False) As Boolean
            If updateSignature Then Signature = Sign(Integer.MaxValue)
            If Not If(IsStored, Save(commit), Add(commit)) Then Return False
            Try
                WriteFile()
            Catch ex As IOException
                Return Fail(ex.Message, "GSCashState", "Update", ex.GetType().Name)
            End Try
            Return True
        End Function

#Region "Signature"

        ''' <summary>
        ''' The signature of the lines up to lastRef (Integer.MaxValue: all), headers left out as
        ''' they change while their transaction is open.
        ''' </summary>
        Private Function Sign(ByVal lastRef As Double) As String
            Dim text As New StringBuilder
            Dim signedRef As Double = 0
            For Each op In Operations()
                If op.InternalRef > lastRef OrElse op.OperationType = EOperation.Transaction Then Continue For
                signedRef = Math.Max(signedRef, op.InternalRef)
                text.Append(String.Join("|", GStore.ToText(op.InternalRef), GStore.ToText(op.TransactionCode), CInt(op.OperationType).ToString(),
                                        op.TicketCompanyCode.Value, op.TicketCode.Value, GStore.ToText(op.Quantity), GStore.ToText(op.Amount),
                                        GStore.ToText(op.Difference), op.PaymentTypeCode.Value, GStore.ToText(op.OperationDate))).Append(vbLf)
            Next
            Using sha As SHA256 = SHA256.Create()
                Return GStore.ToText(signedRef) & ":" & BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text.ToString()))).Replace("-", "")
            End Using
        End Function

        ''' <summary>
        ''' True when the lines signed last are unchanged (or the shift was never signed).
        ''' </summary>
        Public Function VerifySignature() As Boolean
            If String.IsNullOrEmpty(Signature) Then Return True
            Dim lastRef = Double.Parse(Signature.Substring(0, Signature.IndexOf(":"c)), Globalization.CultureInfo.InvariantCulture)
            If Sign(lastRef) = Signature Then Return True
            Return Fail("The journal of the shift does not match its signature", "GSCashState", "VerifySignature", InternalRef.Value)
        End Function

#End Region

#Region "Operations of the shift"

        ''' <summary>
        ''' The operations of this shift in journal order, all or of one transaction.
        ''' </summary>
        Friend Function Operations(Optional ByVal transactionCode As Integer = 0) As List(Of GSOperation)
            If transactionCode = 0 Then Return GSOperation.Journal(CompanyCode.Value, InternalRef.Value)
            Return GSOperation.Journal(CompanyCode.Value, InternalRef.Value, "TransactionCode", transactionCode)
        End Function

        ''' <summary>
        ''' The operations of a transaction that the mode asks for; False when the transaction
        ''' has no operation at all.
        ''' </summary>
        Public Function FindAllSOperationsFromTransactionEx(ByVal transactionCode As Integer, ByVal mode As FindFirstSOperationFromTransactionModeEnum, ByRef operations As List(Of GSOperation)) As Boolean
            Dim all = Me.Operations(transactionCode)
            Dim gsl = GSaleRecord.GSL
            Select Case mode
                Case FindFirstSOperationFromTransactionModeEnum.Descending
                    operations = New List(Of GSOperation)(all)
                    operations.Reverse()
                Case FindFirstSOperationFromTransactionModeEnum.OnlySOperations
                    operations = all.FindAll(Function(o) gsl.IsSaleOperation(o.OperationType))
                Case FindFirstSOperationFromTransactionModeEnum.Other_sales
                    operations = all.FindAll(Function(o) Not gsl.IsCancelOperation(o.OperationType))
                Case FindFirstSOperationFromTransactionModeEnum.Cancelled_sales_including_error_sales
                    operations = all.FindAll(Function(o) gsl.IsCancelOperation(o.OperationType) OrElse o.FindAllSErrors(Nothing))
                Case Else
                    operations = all
            End Select
            If all.Count > 0 Then Return True
            Return Fail("Transaction not found", "GSCashState", "FindAllSOperationsFromTransactionEx", CStr(transactionCode))
        End Function

        Public Function FindAllPaymentOperationsFromTransaction(ByVal transactionCode As Integer, ByRef operations As List(Of GSOperation)) As Boolean
            Dim gsl = GSaleRecord.GSL
            operations = Me.Operations(transactionCode).FindAll(Function(o) gsl.IsPaymentOperation(o.OperationType))
            Return operations.Count > 0
        End Function

        Private Function StartCursor(ByVal operations As List(Of GSOperation), ByRef operation As GSOperation) As Boolean
            _cursor = operations
            _cursorIndex = 0
            Return FindNextSOperationFromTransaction(operation)
        End Function

        Public Function FindFirstSOperationFromTransaction(ByVal transactionCode As Integer, ByVal descending As Boolean, ByRef operation As GSOperation) As Boolean
            Dim all = Operations(transactionCode)
            If descending Then all.Reverse()
            Return StartCursor(all, operation)
        End Function

        ''' <summary>
        ''' The next operation of the search started last (by transaction, payment or shift).
        ''' </summary>
        Public Function FindNextSOperationFromTransaction(ByRef operation As GSOperation) As Boolean
            If _cursor Is Nothing OrElse _cursorIndex >= _cursor.Count Then
                _cursor = Nothing
                Return False
            End If
            operation = _cursor(_cursorIndex)
            _cursorIndex += 1
            Return True
        End Function

        Public Sub EndFindSOperationFromTransaction()
            _cursor = Nothing
        End Sub

        Public Function FindFirstPaymentOperationFromTransaction(ByVal transactionCode As Integer, ByRef operation As GSOperation) As Boolean
            Dim payments As List(Of GSOperation) = Nothing
            FindAllPaymentOperationsFromTransaction(transactionCode, payments)
            Return StartCursor(payments, operation)
        End Function

        Public Sub EndFindPaymentOperationFromTransaction()
            _cursor = Nothing
        End Sub

        ''' <summary>
        ''' The first operation of the shift (the last one when descending), transaction headers
        ''' left out unless asked for.
        ''' </summary>
        Public Function FindFirstSOperation(ByVal descending As Boolean, ByRef operation As GSOperation, Optional ByVal withHeaders As Boolean = False) As Boolean
            Dim all = Operations().FindAll(Function(o) withHeaders OrElse o.OperationType <> EOperation.Transaction)
            If descending Then all.Reverse()
            Return StartCursor(all, operation)
        End Function

        Public Sub EndFindFirstSOperation()
            _cursor = Nothing
        End Sub

        ''' <summary>
        ''' The last operation made before the shift was adjusted.
        ''' </summary>
        Public Function FindLastSOperationBeforeAdjustments(ByRef operation As GSOperation) As Boolean
            Dim before = Operations().FindAll(Function(o) o.TransactionCode < FirstAdjustTransaction)
            If before.Count = 0 Then Return False
            operation = before(before.Count - 1)
            Return True
        End Function

        ''' <summary>
        ''' The number of transactions of the shift, the open one included.
        ''' </summary>
        Public Function FindTransactionsCount(ByRef count As Integer) As Boolean
            count = Operations().FindAll(Function(o) o.OperationType = EOperation.Transaction).Count
            Return True
        End Function

        Public Function FindAllSSaleMoreInfo(ByRef infos As List(Of GSSaleMoreInfo)) As Boolean
            infos = Query(Of GSSaleMoreInfo)("CompanyCode", CompanyCode, "SCashState_InternalRef", InternalRef)
            Return infos.Count > 0
        End Function

        Public Function FindAllSPaymentMoreInfo(ByRef infos As List(Of GSPaymentMoreInfo)) As Boolean
            infos = Query(Of GSPaymentMoreInfo)("CompanyCode", CompanyCode, "SCashState_InternalRef", InternalRef)
            Return infos.Count > 0
        End Function

        ''' <summary>
        ''' The payments of a transaction that hold the values the attributes ask (see Matches), as
        ''' a DAO recordset of their InternalRef.
        ''' </summary>
        Public Function FindPaymentOperationFromTransaction(ByVal transactionCode As Integer, ByVal attributes As Object, ByRef recordset As DAO.Recordset, ByRef count As Integer) As Boolean
            Dim table As New DataTable
            table.Columns.Add("InternalRef", GetType(Double))
            For Each operation In Operations(transactionCode)
                If GSaleRecord.GSL.IsPaymentOperation(operation.OperationType) AndAlso (attributes Is Nothing OrElse Matches(New List(Of GSOperation) From {operation}, attributes)) Then table.Rows.Add(operation.InternalRef)
            Next
            count = table.Rows.Count
            recordset = New DAO.Recordset(table)
            Return True
        End Function

        ''' <summary>
        ''' Adds to the table one row per transaction of the shift: each column named like a
        ''' field of the transaction header takes its value. An attribute whose type id names a
        ''' field keeps only the transactions with a line holding its value.
        ''' </summary>
        Public Function GetShiftHistory(ByVal attributes As Object, ByVal table As DataTable, ByRef count As Integer) As Boolean
            count = 0
            If table Is Nothing Then Return False
            Dim all = Operations()
            For Each header In all.FindAll(Function(o) o.OperationType = EOperation.Transaction)
                Dim lines = all.FindAll(Function(o) o.TransactionCode = header.TransactionCode)
                If attributes IsNot Nothing AndAlso Not Matches(lines, attributes) Then Continue For
                Dim row = table.NewRow()
                For Each column As DataColumn In table.Columns
                    Dim field = GetType(GSOperation).GetField(column.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                    If field Is Nothing Then Continue For
                    Dim value = field.GetValue(header)
                    Dim valueProperty = value?.GetType().GetProperty("Value")
                    If valueProperty IsNot Nothing AndAlso value.GetType().Namespace = "GBasic" Then value = valueProperty.GetValue(value, Nothing)
                    If value IsNot Nothing Then row(column) = Convert.ChangeType(value, column.DataType, Globalization.CultureInfo.InvariantCulture)
                Next
                table.Rows.Add(row)
                count += 1
            Next
            Return True
        End Function

        ''' <summary>
        ''' The journal field a history filter's attribute names, when its id is not a field's name.
        ''' </summary>
        Private Shared ReadOnly _filterFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"TransactionNumber", "TransactionCode"}, {"TransactionAmount", "Amount"}, {"B2BCustomer", "ContractCustomerCode"},
            {"B2CCustomer", "ClientCode"}, {"Order", "OrderCode"}, {"PaymentType", "PaymentTypeCode"}, {"PaymentAmount", "Amount"},
            {"PermissionNumber", "NumFirstTicket"}}

        ''' <summary>
        ''' True when a line of the transaction holds each value asked (a list item by its code,
        ''' numbers as numbers); an attribute whose "Indifferent" flag is set is left out.
        ''' </summary>
        Private Shared Function Matches(ByVal lines As List(Of GSOperation), ByVal attributes As Object) As Boolean
            Dim indifferent As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each attribute As Object In DirectCast(attributes, Collections.IEnumerable)
                If attribute IsNot Nothing AndAlso CStr(attribute.AttributeTypeId).StartsWith("Indifferent") AndAlso TypeOf attribute.Value Is Boolean AndAlso CBool(attribute.Value) Then indifferent.Add(CStr(attribute.AttributeTypeId).Substring(11))
            Next
            For Each attribute As Object In DirectCast(attributes, Collections.IEnumerable)
                If attribute Is Nothing OrElse attribute.Value Is Nothing OrElse TypeOf attribute.Value Is Boolean Then Continue For
                Dim value As Object = attribute.Value
                If TypeOf value Is Skidata.Services.BaseView Then value = GGBasic.GetCodeFromId(DirectCast(value, Skidata.Services.BaseView).Id).Value
                Dim wanted = GStore.ToText(value)
                Dim name As String = GGBasic.GetCodeFromId(CStr(attribute.AttributeTypeId)).Value
                If wanted = "" OrElse indifferent.Contains(name) Then Continue For
                If _filterFields.ContainsKey(name) Then name = _filterFields(name)
                Dim field = GetType(GSOperation).GetField(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If field Is Nothing Then Continue For
                If Not lines.Exists(Function(o) SameValue(GStore.ToText(field.GetValue(o)), wanted)) Then Return False
            Next
            Return True
        End Function

        Private Shared Function SameValue(ByVal stored As String, ByVal wanted As String) As Boolean
            Dim a, b As Decimal
            If Decimal.TryParse(stored, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, a) AndAlso
               Decimal.TryParse(wanted, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, b) Then Return a = b
            Return stored = wanted
        End Function

#End Region

    End Class

End Namespace
