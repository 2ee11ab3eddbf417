' Stand-in for the maker's GSale library: the records of the sale journal. Each is a table of the
' store "GSale" named after the class without its G (SOperation, SSaleMoreInfo, SPaymentMoreInfo,
' SSaleSupport, SError, SRecycledKeycard, SCashState). A journal row is keyed by its company, its
' shift (SCashState_InternalRef) and its InternalRef, numbered from 1 in each shift.
Imports System.Collections.Generic
Imports GBasic
Imports GSale.GDeclaration

Namespace GSale

    ''' <summary>
    ''' A record of the sale journal: its store, its table, and the store helpers for the other
    ''' classes of the library.
    ''' </summary>
    Public MustInherit Class GSaleRecord
        Inherits GRecord

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return "GSale"
            End Get
        End Property

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return Me.GetType().Name.Substring(1)
            End Get
        End Property

        Friend Function Add(ByVal commit As Boolean) As Boolean
            Return StoreAdd(commit)
        End Function

        Friend Function Save(ByVal commit As Boolean) As Boolean
            Return StoreUpdate(commit)
        End Function

        Friend Function Remove(ByVal commit As Boolean) As Boolean
            Return StoreDelete(commit)
        End Function

        Friend Function Load(ByVal ParamArray criteria() As Object) As Boolean
            Return StoreFind(criteria)
        End Function

        Friend Shared Function Query(Of T As {GSaleRecord, New})(ByVal ParamArray criteria() As Object) As List(Of T)
            Return New T().StoreFindAll(Of T)(criteria)
        End Function

        Friend Shared ReadOnly Property GSL As GGSale
            Get
                Return New GSLGlobal().GSL
            End Get
        End Property

        ''' <summary>
        ''' Sets the last error (GB.Error) and answers False.
        ''' </summary>
        Friend Shared Function Fail(ByVal text As String, ByVal className As String, ByVal methodName As String, Optional ByVal info As String = "") As Boolean
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.error, className, methodName, info)
            Return False
        End Function

        ''' <summary>
        ''' The commit a write makes by itself: only outside BeginTransaction/EndTransaction.
        ''' </summary>
        Friend Shared ReadOnly Property AutoCommit As Boolean
            Get
                Return Not GSL.InTransaction
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A row of the sale journal: a transaction header, a product line, a payment or a note.
    ''' </summary>
    Public Class GSOperation
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public InternalRef As Double
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public UserCode As New GBString
        Public TransactionCode As Integer
        Public OperationType As EOperation
        Public MainInternalRef As Double
        Public PaymentInternalRef As Double
        Public OperationDate As New GBDate
        Public PaymentTypeCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketMinUnit As Short
        Public Usage As Short
        Public TicketLabel As New GBString
        Public Quantity As Integer
        Public MainCurrencyCode As New GBString
        Public TicketPrice As New GBDouble
        Public Amount As New GBDouble
        Public Difference As New GBDouble
        Public CurrencyCode As New GBString
        Public CurrencyTicketPrice As New GBDouble
        Public CurrencyAmount As New GBDouble
        Public TaxRate As New GBDouble
        Public DiscountRate As New GBDouble
        Public PriceGroupCode As New GBString
        Public ContractCustomerCode As New GBString
        Public Voucher As New GBString
        Public ClientCompanyCode As New GBString
        Public ClientCode As New GBString
        Public OrderCompanyCode As New GBString
        Public OrderCode As New GBString
        Public StartValidityDate As New GBDate
        Public EndValidityDate As New GBDate
        Public NumFirstTicket As Integer
        Public NumControlTicket As Integer
        Public NumberOfPrinted As Integer
        Public NumberOfDuplicate As Integer
        Public RealNumberOfPrinted As Integer
        Public RealNumberOfDuplicate As Integer
        Public LinkQuantity As Integer
        Public Label As New GBString
        Public AmountLabel As New GBString
        Public ExternalRef As New GBString
        Public NumberOfUnit As Integer
        Public CautionInternalRef As Double
        Public Deposit As New GBBoolean
        Public IsAlreadyStored As New GBBoolean
        Public IssuingErrorsAlreadyCancelled As New GBBoolean
        ''' <summary>
        ''' For a line made by CancelSaleOperation or CancelTransaction: the line it cancels.
        ''' </summary>
        Public CancelledInternalRef As Double

        Private _moreInfos As List(Of GSSaleMoreInfo)
        Private _moreInfoIndex As Integer

#Region "Journal"

        ''' <summary>
        ''' The operations of a shift that meet the criteria, in journal order.
        ''' </summary>
        Friend Shared Function Journal(ByVal company As String, ByVal cashState As String, ByVal ParamArray criteria() As Object) As List(Of GSOperation)
            Dim all As New List(Of Object) From {"CompanyCode", company, "SCashState_InternalRef", cashState}
            all.AddRange(criteria)
            Dim result = Query(Of GSOperation)(all.ToArray())
            result.Sort(Function(a, b) a.InternalRef.CompareTo(b.InternalRef))
            Return result
        End Function

        Friend Function Find(ByVal company As String, ByVal cashState As String, ByVal reference As Double) As Boolean
            Return Load("CompanyCode", company, "SCashState_InternalRef", cashState, "InternalRef", reference)
        End Function

        ''' <summary>
        ''' Loads the given operation again into this record.
        ''' </summary>
        Friend Function Find(ByVal operation As GSOperation) As Boolean
            Return Find(operation.CompanyCode.Value, operation.SCashState_InternalRef.Value, operation.InternalRef)
        End Function

        ''' <summary>
        ''' A new, unstored operation with the same values (in wrappers of its own).
        ''' </summary>
        Friend Function Copy() As GSOperation
            Dim result As New GSOperation
            For Each field In GetType(GSOperation).GetFields()
                Dim value = field.GetValue(Me)
                Dim inner = value?.GetType().GetProperty("Value")
                If inner IsNot Nothing AndAlso value.GetType().Namespace = "GBasic" Then
                    Dim wrapper = Activator.CreateInstance(value.GetType())
                    inner.SetValue(wrapper, inner.GetValue(value, Nothing), Nothing)
                    value = wrapper
                End If
                field.SetValue(result, value)
            Next
            Return result
        End Function

        Private Function Mine(ByVal ParamArray criteria() As Object) As List(Of GSOperation)
            Return Journal(CompanyCode.Value, SCashState_InternalRef.Value, criteria)
        End Function

        Private Function Keys() As Object()
            Return New Object() {"CompanyCode", CompanyCode, "SCashState_InternalRef", SCashState_InternalRef, "SOperation_InternalRef", InternalRef}
        End Function

        Private Function Children(Of T As {GSaleRecord, New})(ByVal ParamArray criteria() As Object) As List(Of T)
            Dim all As New List(Of Object)(Keys())
            all.AddRange(criteria)
            Return Query(Of T)(all.ToArray())
        End Function

        ''' <summary>
        ''' Signed value of the line in the balance of its transaction: sales count, cancellations
        ''' and refunds count against, payments settle; headers and notes count nothing.
        ''' </summary>
        Friend Function BalanceValue() As Decimal
            Dim value As Decimal = Amount.Value + Difference.Value
            Dim gsl = GSaleRecord.GSL
            If gsl.IsPaymentOperation(OperationType) Then Return -value
            If Not gsl.IsSaleOperation(OperationType) Then Return 0D
            If gsl.IsCancelOperation(OperationType) Then Return -Math.Abs(value)
            Return value
        End Function

#End Region

        ''' <summary>
        ''' Adds the operation to the journal. What the caller left blank comes from the current
        ''' shift (company, shift, cash desk, model, cashier, date); a missing or taken InternalRef
        ''' becomes the next one of the shift.
        ''' </summary>
        Public Function AddNew(Optional ByVal commit As Boolean = True) As Boolean
            Dim cashState = GSL.SCashState
            If CompanyCode.Value = "" Then CompanyCode.Value = cashState.CompanyCode.Value
            If SCashState_InternalRef.Value = "" Then SCashState_InternalRef.Value = cashState.InternalRef.Value
            Dim current = SCashState_InternalRef.Value = cashState.InternalRef.Value
            If current Then
                If CashDeskCode.Value = "" Then CashDeskCode.Value = cashState.CashDeskCode.Value
                If CashDeskModelCode.Value = "" Then CashDeskModelCode.Value = cashState.CashDeskModelCode.Value
                If UserCode.Value = "" Then UserCode.Value = cashState.UserCode.Value
            End If
            If OperationDate.DateTimeIsNull() Then OperationDate.Value = Now
            If InternalRef <= 0 OrElse New GSOperation().Find(CompanyCode.Value, SCashState_InternalRef.Value, InternalRef) Then
                Dim last As New GSOperation
                InternalRef = If(GSL.FindLastOperation(CompanyCode.Value, SCashState_InternalRef.Value, last), last.InternalRef, 0) + 1
            End If
            If Not Add(commit) Then Return False
            ' Until the shift is adjusted, the next transaction would be its first adjustment; the
            ' cash desk takes an empty last transaction again, so that one until it holds a line.
            Dim nextTransaction = TransactionCode + If(OperationType = EOperation.Transaction, 0, 1)
            If current AndAlso (cashState.Status And ECashStateStatus.SHIFT_ADJUSTED) = 0 AndAlso cashState.FirstAdjustTransaction < nextTransaction Then
                cashState.FirstAdjustTransaction = nextTransaction
                If cashState.IsStored Then Return cashState.Save(commit)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Writes the operation; one built again from its view is written over the stored one of
        ''' its key.
        ''' </summary>
        Public Function Update(Optional ByVal commit As Boolean = True) As Boolean
            If Not IsStored Then
                Dim values = Copy()
                If Not Find(Me) Then Return False
                For Each field In GetType(GSOperation).GetFields()
                    field.SetValue(Me, field.GetValue(values))
                Next
            End If
            Return Save(commit)
        End Function

        ''' <summary>
        ''' Writes the operation, which holds a new receipt number.
        ''' </summary>
        Public Function UpdateNumControlTicket() As Boolean
            Return Save(AutoCommit)
        End Function

        ''' <summary>
        ''' Deletes the operation with its lines sold with it (MainInternalRef), and what hangs on
        ''' them. lineReference gives the position of the operation in its transaction,
        ''' repeatLineReference the number of lines deleted with it.
        ''' </summary>
        Public Function DeleteWithRepeat(ByRef lineReference As Short, ByRef repeatLineReference As Short, Optional ByVal commit As Boolean = True) As Boolean
            Dim links = Mine("MainInternalRef", InternalRef)
            For Each link In links
                If Not link.DeleteOne(False) Then Return False
            Next
            repeatLineReference = CShort(links.Count)
            Return DeleteLinkTicketWithRepeat(lineReference, 0, commit)
        End Function

        ''' <summary>
        ''' Deletes this operation alone, with what hangs on it.
        ''' </summary>
        Public Function DeleteLinkTicketWithRepeat(ByRef lineReference As Short, ByRef repeatLineReference As Short, Optional ByVal commit As Boolean = True) As Boolean
            lineReference = CShort(Mine("TransactionCode", TransactionCode).FindIndex(Function(o) o.InternalRef = InternalRef) + 1)
            Return DeleteOne(commit)
        End Function

        Friend Function DeleteOne(ByVal commit As Boolean) As Boolean
            For Each record As GSaleRecord In Children(Of GSSaleMoreInfo)()
                record.Remove(False)
            Next
            For Each record As GSaleRecord In Children(Of GSPaymentMoreInfo)()
                record.Remove(False)
            Next
            For Each record As GSaleRecord In Children(Of GSSaleSupport)()
                record.Remove(False)
            Next
            For Each record In Query(Of GSError)("CompanyCode", CompanyCode, "SCashState_InternalRef", SCashState_InternalRef, "InternalRef", InternalRef)
                record.Remove(False)
            Next
            Return Remove(commit)
        End Function

        ''' <summary>
        ''' The lines sold with this one; the deposit lines (CautionInternalRef) only when asked.
        ''' </summary>
        Public Function FindAllSOperationsLinkTicket(ByRef operations As List(Of GSOperation), Optional ByVal withCautions As Boolean = True) As Boolean
            operations = Mine("MainInternalRef", InternalRef).FindAll(Function(o) withCautions OrElse o.CautionInternalRef = 0)
            Return operations.Count > 0
        End Function

        Public Function FindAllSOperationsLinkCaution(ByRef operations As List(Of GSOperation)) As Boolean
            operations = Mine("CautionInternalRef", InternalRef)
            Return operations.Count > 0
        End Function

        ''' <summary>
        ''' The line a cancellation cancels; Nothing for any other line.
        ''' </summary>
        Public Function FindSaleOperationFromCancel() As GSOperation
            Dim sale As New GSOperation
            If CancelledInternalRef > 0 AndAlso sale.Find(CompanyCode.Value, SCashState_InternalRef.Value, CancelledInternalRef) Then Return sale
            Return Nothing
        End Function

        ''' <summary>
        ''' The data carrier (CTNUM), permission (UPID) and order item (OITID) stored for the
        ''' ticket numOrder of the line.
        ''' </summary>
        Public Function FindPermissionIdInDB(ByVal numOrder As Integer, ByRef dataCarrierId As String, ByRef upid As String, ByRef orderItemId As String) As Boolean
            Dim found = False
            For Each info In Children(Of GSSaleMoreInfo)("NumOrder", numOrder)
                Select Case info.Code.Value
                    Case "CTNUM" : dataCarrierId = info.Info.Value
                    Case "UPID" : upid = info.Info.Value : found = True
                    Case "OITID" : orderItemId = info.Info.Value
                End Select
            Next
            Return found
        End Function

#Region "Sale more-infos"

        Public Function AddNewSSaleMoreInfo(ByVal info As GSSaleMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            info.CompanyCode.Value = CompanyCode.Value
            info.SCashState_InternalRef.Value = SCashState_InternalRef.Value
            info.SOperation_InternalRef = InternalRef
            info.InternalRef = New GBGlobal().GB.InternalRef()
            Return info.Add(commit)
        End Function

        Public Function UpdateSSaleMoreInfo(ByVal info As GSSaleMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            Return info.Save(commit)
        End Function

        Public Function DeleteSSaleMoreInfo(ByVal info As GSSaleMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            Return info.Remove(commit)
        End Function

        Public Function FindSSaleMoreInfo(ByVal code As GBString, ByVal numOrder As GBInteger, ByRef info As GSSaleMoreInfo) As Boolean
            If info Is Nothing Then info = New GSSaleMoreInfo
            Dim criteria As New List(Of Object)(Keys())
            criteria.AddRange({"Code", code, "NumOrder", numOrder})
            Return info.Load(criteria.ToArray())
        End Function

        ''' <summary>
        ''' The more-infos of the line, by ticket order; only those to keep (Store) when asked,
        ''' only one code or one ticket order when given.
        ''' </summary>
        Public Function FindAllSSaleMoreInfos(ByRef infos As List(Of GSSaleMoreInfo), Optional ByVal storeOnly As Boolean = False, Optional ByVal code As GBString = Nothing, Optional ByVal numOrder As Short = 0) As Boolean
            infos = Children(Of GSSaleMoreInfo)().FindAll(Function(i) (Not storeOnly OrElse i.Store.Value) AndAlso
                (code Is Nothing OrElse code.Value = "" OrElse i.Code.Value = code.Value) AndAlso (numOrder = 0 OrElse i.NumOrder = numOrder))
            infos.Sort(Function(a, b) If(a.NumOrder = b.NumOrder, a.InternalRef.CompareTo(b.InternalRef), a.NumOrder.CompareTo(b.NumOrder)))
            Return infos.Count > 0
        End Function

        Public Function FindFirstSSaleMoreInfo(ByRef info As GSSaleMoreInfo, Optional ByVal storeOnly As Boolean = False, Optional ByVal code As GBString = Nothing, Optional ByVal numOrder As Short = 0) As Boolean
            FindAllSSaleMoreInfos(_moreInfos, storeOnly, code, numOrder)
            _moreInfoIndex = 0
            Return FindNextSSaleMoreInfo(info, storeOnly)
        End Function

        Public Function FindNextSSaleMoreInfo(ByRef info As GSSaleMoreInfo, Optional ByVal storeOnly As Boolean = False) As Boolean
            If _moreInfos Is Nothing OrElse _moreInfoIndex >= _moreInfos.Count Then
                _moreInfos = Nothing
                Return False
            End If
            info = _moreInfos(_moreInfoIndex)
            _moreInfoIndex += 1
            Return True
        End Function

#End Region

#Region "Payment more-infos, supports, errors"

        Public Function AddNewSPaymentMoreInfo(ByVal info As GSPaymentMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            info.CompanyCode.Value = CompanyCode.Value
            info.SCashState_InternalRef.Value = SCashState_InternalRef.Value
            info.SOperation_InternalRef = InternalRef
            info.InternalRef = New GBGlobal().GB.InternalRef()
            Return info.Add(commit)
        End Function

        Public Function UpdateSPaymentMoreInfo(ByVal info As GSPaymentMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            Return info.Save(commit)
        End Function

        Public Function DeleteSPaymentMoreInfo(ByVal info As GSPaymentMoreInfo, Optional ByVal commit As Boolean = True) As Boolean
            Return info.Remove(commit)
        End Function

        Public Function FindSPaymentMoreInfo(ByVal code As GBString, ByRef info As GSPaymentMoreInfo) As Boolean
            If info Is Nothing Then info = New GSPaymentMoreInfo
            Dim criteria As New List(Of Object)(Keys())
            criteria.AddRange({"Code", code})
            Return info.Load(criteria.ToArray())
        End Function

        Public Function FindAllSPaymentMoreInfos(ByRef infos As List(Of GSPaymentMoreInfo), Optional ByVal code As GBString = Nothing) As Boolean
            infos = Children(Of GSPaymentMoreInfo)().FindAll(Function(i) code Is Nothing OrElse code.Value = "" OrElse i.Code.Value = code.Value)
            Return infos.Count > 0
        End Function

        Public Function AddNewSSaleSupport(ByVal support As GSSaleSupport, Optional ByVal commit As Boolean = True) As Boolean
            support.CompanyCode.Value = If(support.CompanyCode.Value = "", CompanyCode.Value, support.CompanyCode.Value)
            support.SCashState_InternalRef.Value = SCashState_InternalRef.Value
            support.SOperation_InternalRef = InternalRef
            Return support.Add(commit)
        End Function

        Public Function UpdateSSaleSupport(ByVal support As GSSaleSupport, Optional ByVal commit As Boolean = True) As Boolean
            Return support.Save(commit)
        End Function

        ''' <summary>
        ''' The support that issues ticket numOrder of the line: the last one starting at or
        ''' before it (a support covers Quantity tickets from its NumOrder).
        ''' </summary>
        Public Function FindSSaleSupport(ByVal numOrder As Integer, ByRef support As GSSaleSupport) As Boolean
            Dim best As GSSaleSupport = Nothing
            For Each candidate In Children(Of GSSaleSupport)()
                If candidate.NumOrder <= numOrder AndAlso (best Is Nothing OrElse candidate.NumOrder > best.NumOrder) Then best = candidate
            Next
            If best Is Nothing Then
                Return Fail("SSaleSupport not found", "GSOperation", "FindSSaleSupport", CStr(numOrder))
            End If
            support = best
            Return True
        End Function

        ''' <summary>
        ''' Adds an error to the line; ErrorInternalRef, when 0, becomes the next of the line.
        ''' </summary>
        Public Function AddNewSError(ByVal [error] As GSError, Optional ByVal commit As Boolean = True) As Boolean
            [error].CompanyCode.Value = CompanyCode.Value
            [error].SCashState_InternalRef.Value = SCashState_InternalRef.Value
            [error].InternalRef = InternalRef
            [error].TransactionCode = TransactionCode
            If [error].ErrorInternalRef = 0 Then
                Dim errors As List(Of GSError) = Nothing
                FindAllSErrors(errors)
                For Each other In errors
                    [error].ErrorInternalRef = Math.Max([error].ErrorInternalRef, other.ErrorInternalRef)
                Next
                [error].ErrorInternalRef += 1
            End If
            If [error].ErrorDate.DateTimeIsNull() Then [error].ErrorDate.Value = Now
            Return [error].Add(commit)
        End Function

        Public Function FindAllSErrors(ByRef errors As List(Of GSError)) As Boolean
            errors = Query(Of GSError)("CompanyCode", CompanyCode, "SCashState_InternalRef", SCashState_InternalRef, "InternalRef", InternalRef)
            errors.Sort(Function(a, b) a.ErrorInternalRef.CompareTo(b.ErrorInternalRef))
            Return errors.Count > 0
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A more-info of a sale line, for one of its tickets (NumOrder, from 1).
    ''' </summary>
    Public Class GSSaleMoreInfo
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public SOperation_InternalRef As Double
        Public InternalRef As Double
        Public Code As New GBString
        Public Info As New GBString
        Public Store As New GBBoolean
        Public Quantity As Integer
        Public NumOrder As Short
    End Class

    Public Class GSPaymentMoreInfo
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public SOperation_InternalRef As Double
        Public InternalRef As Double
        Public Code As New GBString
        Public Info As New GBString
    End Class

    ''' <summary>
    ''' The support (and printer) that issues Quantity tickets of a sale line from its NumOrder.
    ''' </summary>
    Public Class GSSaleSupport
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public SOperation_InternalRef As Double
        Public NumOrder As Integer
        Public SupportCode As New GBString
        Public Quantity As Integer
        Public RealQuantityUsed As Integer
        Public Duplicate As New GBBoolean
        Public PrinterTypeCode As Short
        Public LocalPrinterCode As Short
        Public DistantPrinterCode As Short
        Public PaperSource As GDevice.GDeclaration.EPaperSource
    End Class

    ''' <summary>
    ''' An error met while issuing or cancelling a line (InternalRef is the line's).
    ''' </summary>
    Public Class GSError
        Inherits GSaleRecord

        Public Enum SErrorSource
            ssrSale = 1
            Sale = 1
            Cancel = 2
            Abort = 3
            FROM_OPERATION = 4
        End Enum

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public InternalRef As Double
        Public TransactionCode As Integer
        Public ErrorInternalRef As Integer
        Public ErrorCode As Integer
        Public ErrorDate As New GBDate
        Public Label As New GBString
        Public Source As SErrorSource
        Public TicketNumber As Integer
        Public PrinterCode As Short
        Public PrinterTypeCode As Short
        Public PrinterLabel As New GBString
    End Class

    ''' <summary>
    ''' A keycard taken back at the cash desk.
    ''' </summary>
    Public Class GSRecycledKeycard
        Inherits GSaleRecord

        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public SerialNumber As New GBString
        Public RecycledDate As New GBDate

        Public Function AddNew() As Boolean
            Return Add(AutoCommit)
        End Function

        ''' <summary>
        ''' Empties the record for the next keycard.
        ''' </summary>
        Public Sub Raz()
            CompanyCode = New GBString
            SCashState_InternalRef = New GBString
            SerialNumber = New GBString
            RecycledDate = New GBDate
        End Sub
    End Class

    ''' <summary>
    ''' A list of operations indexed from 1.
    ''' </summary>
    Public Class GCollectionGSOperation
        Implements IEnumerable(Of GSOperation)

        Private ReadOnly _items As New List(Of GSOperation)

        ''' <summary>
        ''' Adds at the end, or before or after the item at a position (from 1), as a VB collection.
        ''' </summary>
        Public Sub Add(ByVal operation As GSOperation, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
            If before IsNot Nothing Then
                _items.Insert(CInt(before) - 1, operation)
            ElseIf after IsNot Nothing Then
                _items.Insert(CInt(after), operation)
            Else
                _items.Add(operation)
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GSOperation
            Get
                Return _items(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of GSOperation) Implements IEnumerable(Of GSOperation).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
