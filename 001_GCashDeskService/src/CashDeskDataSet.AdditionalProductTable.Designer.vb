Option Strict Off
Option Explicit On

Partial Public Class CashDeskDataSet
    Inherits Global.System.Data.DataSet
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class AdditionalProductDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Private columnCompanyCode As Global.System.Data.DataColumn
        
        Private columnSCashState_InternalRef As Global.System.Data.DataColumn
        
        Private columnInternalRef As Global.System.Data.DataColumn
        
        Private columnCashDeskCode As Global.System.Data.DataColumn
        
        Private columnCashDeskModelCode As Global.System.Data.DataColumn
        
        Private columnUserCode As Global.System.Data.DataColumn
        
        Private columnTransactionCode As Global.System.Data.DataColumn
        
        Private columnOperationType As Global.System.Data.DataColumn
        
        Private columnMainInternalRef As Global.System.Data.DataColumn
        
        Private columnPaymentInternalRef As Global.System.Data.DataColumn
        
        Private columnOperationDate As Global.System.Data.DataColumn
        
        Private columnPaymentTypeCode As Global.System.Data.DataColumn
        
        Private columnTicketCompanyCode As Global.System.Data.DataColumn
        
        Private columnTicketCode As Global.System.Data.DataColumn
        
        Private columnTicketMinUnit As Global.System.Data.DataColumn
        
        Private columnUsage As Global.System.Data.DataColumn
        
        Private columnTicketLabel As Global.System.Data.DataColumn
        
        Private columnQuantity As Global.System.Data.DataColumn
        
        Private columnMainCurrencyCode As Global.System.Data.DataColumn
        
        Private columnTicketPrice As Global.System.Data.DataColumn
        
        Private columnAmount As Global.System.Data.DataColumn
        
        Private columnDifference As Global.System.Data.DataColumn
        
        Private columnCurrencyCode As Global.System.Data.DataColumn
        
        Private columnCurrencyTicketPrice As Global.System.Data.DataColumn
        
        Private columnCurrencyAmount As Global.System.Data.DataColumn
        
        Private columnTaxRate As Global.System.Data.DataColumn
        
        Private columnDiscountRate As Global.System.Data.DataColumn
        
        Private columnPriceGroupCode As Global.System.Data.DataColumn
        
        Private columnContractCustomerCode As Global.System.Data.DataColumn
        
        Private columnVoucher As Global.System.Data.DataColumn
        
        Private columnClientCompanyCode As Global.System.Data.DataColumn
        
        Private columnClientCode As Global.System.Data.DataColumn
        
        Private columnOrderCompanyCode As Global.System.Data.DataColumn
        
        Private columnOrderCode As Global.System.Data.DataColumn
        
        Private columnStartValidityDate As Global.System.Data.DataColumn
        
        Private columnEndValidityDate As Global.System.Data.DataColumn
        
        Private columnNumFirstTicket As Global.System.Data.DataColumn
        
        Private columnNumControlTicket As Global.System.Data.DataColumn
        
        Private columnNumberOfPrinted As Global.System.Data.DataColumn
        
        Private columnNumberOfDuplicate As Global.System.Data.DataColumn
        
        Private columnRealNumberOfPrinted As Global.System.Data.DataColumn
        
        Private columnRealNumberOfDuplicate As Global.System.Data.DataColumn
        
        Private columnLinkQuantity As Global.System.Data.DataColumn
        
        Private columnLabel As Global.System.Data.DataColumn
        
        Private columnAmountLabel As Global.System.Data.DataColumn
        
        Private columnExternalRef As Global.System.Data.DataColumn
        
        Private columnNumberOfUnit As Global.System.Data.DataColumn
        
        Private columnCautionInternalRef As Global.System.Data.DataColumn
        
        Private columnDeposit As Global.System.Data.DataColumn
        
        Private columnIsAlreadyStored As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CurrencyTicketPriceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCurrencyTicketPrice
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CurrencyAmountColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCurrencyAmount
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TaxRateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTaxRate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property DiscountRateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDiscountRate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property PriceGroupCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPriceGroupCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ContractCustomerCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnContractCustomerCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property VoucherColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVoucher
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ClientCompanyCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnClientCompanyCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ClientCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnClientCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OrderCompanyCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrderCompanyCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OrderCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrderCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property StartValidityDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnStartValidityDate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property EndValidityDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEndValidityDate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property NumFirstTicketColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumFirstTicket
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property NumControlTicketColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumControlTicket
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property NumberOfPrintedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumberOfPrinted
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property NumberOfDuplicateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumberOfDuplicate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property RealNumberOfPrintedColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRealNumberOfPrinted
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property RealNumberOfDuplicateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRealNumberOfDuplicate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property LinkQuantityColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLinkQuantity
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property LabelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLabel
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property AmountLabelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAmountLabel
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ExternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnExternalRef
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property NumberOfUnitColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumberOfUnit
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CautionInternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCautionInternalRef
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property DepositColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDeposit
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property IsAlreadyStoredColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsAlreadyStored
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As AdditionalProductRow
            Get
                Return CType(Me.Rows(index),AdditionalProductRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalProductRowChanging As AdditionalProductRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalProductRowChanged As AdditionalProductRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalProductRowDeleting As AdditionalProductRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalProductRowDeleted As AdditionalProductRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddAdditionalProductRow(ByVal row As AdditionalProductRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddAdditionalProductRow( _
                    ByVal CompanyCode As String,  _
                    ByVal SCashState_InternalRef As String,  _
                    ByVal InternalRef As Double,  _
                    ByVal CashDeskCode As String,  _
                    ByVal CashDeskModelCode As String,  _
                    ByVal UserCode As String,  _
                    ByVal TransactionCode As Long,  _
                    ByVal OperationType As SByte,  _
                    ByVal MainInternalRef As Double,  _
                    ByVal PaymentInternalRef As Double,  _
                    ByVal OperationDate As Date,  _
                    ByVal PaymentTypeCode As String,  _
                    ByVal TicketCompanyCode As String,  _
                    ByVal TicketCode As String,  _
                    ByVal TicketMinUnit As Integer,  _
                    ByVal Usage As Integer,  _
                    ByVal TicketLabel As String,  _
                    ByVal Quantity As Integer,  _
                    ByVal MainCurrencyCode As String,  _
                    ByVal TicketPrice As Double,  _
                    ByVal Amount As Double,  _
                    ByVal Difference As Double,  _
                    ByVal CurrencyCode As String,  _
                    ByVal CurrencyTicketPrice As Double,  _
                    ByVal CurrencyAmount As Double,  _
                    ByVal TaxRate As Double,  _
                    ByVal DiscountRate As Double,  _
                    ByVal PriceGroupCode As String,  _
                    ByVal ContractCustomerCode As String,  _
                    ByVal Voucher As String,  _
                    ByVal ClientCompanyCode As String,  _
                    ByVal ClientCode As String,  _
                    ByVal OrderCompanyCode As String,  _
                    ByVal OrderCode As String,  _
                    ByVal StartValidityDate As Date,  _
                    ByVal EndValidityDate As Date,  _
                    ByVal NumFirstTicket As Long,  _
                    ByVal NumControlTicket As Long,  _
                    ByVal NumberOfPrinted As Integer,  _
                    ByVal NumberOfDuplicate As Integer,  _
                    ByVal RealNumberOfPrinted As Integer,  _
                    ByVal RealNumberOfDuplicate As Integer,  _
                    ByVal LinkQuantity As Integer,  _
                    ByVal Label As String,  _
                    ByVal AmountLabel As String,  _
                    ByVal ExternalRef As String,  _
                    ByVal NumberOfUnit As Integer,  _
                    ByVal CautionInternalRef As Double,  _
                    ByVal Deposit As Byte,  _
                    ByVal IsAlreadyStored As Short) As AdditionalProductRow
            Dim rowAdditionalProductRow As AdditionalProductRow = CType(Me.NewRow,AdditionalProductRow)
            Dim columnValuesArray() As Object = New Object() {CompanyCode, SCashState_InternalRef, InternalRef, CashDeskCode, CashDeskModelCode, UserCode, TransactionCode, OperationType, MainInternalRef, PaymentInternalRef, OperationDate, PaymentTypeCode, TicketCompanyCode, TicketCode, TicketMinUnit, Usage, TicketLabel, Quantity, MainCurrencyCode, TicketPrice, Amount, Difference, CurrencyCode, CurrencyTicketPrice, CurrencyAmount, TaxRate, DiscountRate, PriceGroupCode, ContractCustomerCode, Voucher, ClientCompanyCode, ClientCode, OrderCompanyCode, OrderCode, StartValidityDate, EndValidityDate, NumFirstTicket, NumControlTicket, NumberOfPrinted, NumberOfDuplicate, RealNumberOfPrinted, RealNumberOfDuplicate, LinkQuantity, Label, AmountLabel, ExternalRef, NumberOfUnit, CautionInternalRef, Deposit, IsAlreadyStored}
            rowAdditionalProductRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowAdditionalProductRow)
            Return rowAdditionalProductRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As AdditionalProductDataTable = CType(MyBase.Clone,AdditionalProductDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New AdditionalProductDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnCompanyCode = MyBase.Columns("CompanyCode")
            Me.columnSCashState_InternalRef = MyBase.Columns("SCashState_InternalRef")
            Me.columnInternalRef = MyBase.Columns("InternalRef")
            Me.columnCashDeskCode = MyBase.Columns("CashDeskCode")
            Me.columnCashDeskModelCode = MyBase.Columns("CashDeskModelCode")
            Me.columnUserCode = MyBase.Columns("UserCode")
            Me.columnTransactionCode = MyBase.Columns("TransactionCode")
            Me.columnOperationType = MyBase.Columns("OperationType")
            Me.columnMainInternalRef = MyBase.Columns("MainInternalRef")
            Me.columnPaymentInternalRef = MyBase.Columns("PaymentInternalRef")
            Me.columnOperationDate = MyBase.Columns("OperationDate")
            Me.columnPaymentTypeCode = MyBase.Columns("PaymentTypeCode")
            Me.columnTicketCompanyCode = MyBase.Columns("TicketCompanyCode")
            Me.columnTicketCode = MyBase.Columns("TicketCode")
            Me.columnTicketMinUnit = MyBase.Columns("TicketMinUnit")
            Me.columnUsage = MyBase.Columns("Usage")
            Me.columnTicketLabel = MyBase.Columns("TicketLabel")
            Me.columnQuantity = MyBase.Columns("Quantity")
            Me.columnMainCurrencyCode = MyBase.Columns("MainCurrencyCode")
            Me.columnTicketPrice = MyBase.Columns("TicketPrice")
            Me.columnAmount = MyBase.Columns("Amount")
            Me.columnDifference = MyBase.Columns("Difference")
            Me.columnCurrencyCode = MyBase.Columns("CurrencyCode")
            Me.columnCurrencyTicketPrice = MyBase.Columns("CurrencyTicketPrice")
            Me.columnCurrencyAmount = MyBase.Columns("CurrencyAmount")
            Me.columnTaxRate = MyBase.Columns("TaxRate")
            Me.columnDiscountRate = MyBase.Columns("DiscountRate")
            Me.columnPriceGroupCode = MyBase.Columns("PriceGroupCode")
            Me.columnContractCustomerCode = MyBase.Columns("ContractCustomerCode")
            Me.columnVoucher = MyBase.Columns("Voucher")
            Me.columnClientCompanyCode = MyBase.Columns("ClientCompanyCode")
            Me.columnClientCode = MyBase.Columns("ClientCode")
            Me.columnOrderCompanyCode = MyBase.Columns("OrderCompanyCode")
            Me.columnOrderCode = MyBase.Columns("OrderCode")
            Me.columnStartValidityDate = MyBase.Columns("StartValidityDate")
            Me.columnEndValidityDate = MyBase.Columns("EndValidityDate")
            Me.columnNumFirstTicket = MyBase.Columns("NumFirstTicket")
            Me.columnNumControlTicket = MyBase.Columns("NumControlTicket")
            Me.columnNumberOfPrinted = MyBase.Columns("NumberOfPrinted")
            Me.columnNumberOfDuplicate = MyBase.Columns("NumberOfDuplicate")
            Me.columnRealNumberOfPrinted = MyBase.Columns("RealNumberOfPrinted")
            Me.columnRealNumberOfDuplicate = MyBase.Columns("RealNumberOfDuplicate")
            Me.columnLinkQuantity = MyBase.Columns("LinkQuantity")
            Me.columnLabel = MyBase.Columns("Label")
            Me.columnAmountLabel = MyBase.Columns("AmountLabel")
            Me.columnExternalRef = MyBase.Columns("ExternalRef")
            Me.columnNumberOfUnit = MyBase.Columns("NumberOfUnit")
            Me.columnCautionInternalRef = MyBase.Columns("CautionInternalRef")
            Me.columnDeposit = MyBase.Columns("Deposit")
            Me.columnIsAlreadyStored = MyBase.Columns("IsAlreadyStored")
        End Sub
        
    End Class
    
End Class
