Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class LogFileDataSet
    Inherits Global.System.Data.DataSet

    Private tableSOperation As Global.System.Data.DataTable

    Private tableSOperationValidityLabel As Global.System.Data.DataTable

    Private tableClient As Global.System.Data.DataTable

    Private tableSErrors As Global.System.Data.DataTable

    Private tablePriceCategory As Global.System.Data.DataTable

    Private tableSCashState As SCashStateDataTable

    Private tablePictures As PicturesDataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property SOperation() As Global.System.Data.DataTable
        Get
            Return Me.tableSOperation
        End Get
    End Property

    Public ReadOnly Property SOperationValidityLabel() As Global.System.Data.DataTable
        Get
            Return Me.tableSOperationValidityLabel
        End Get
    End Property

    Public ReadOnly Property Client() As Global.System.Data.DataTable
        Get
            Return Me.tableClient
        End Get
    End Property

    Public ReadOnly Property SErrors() As Global.System.Data.DataTable
        Get
            Return Me.tableSErrors
        End Get
    End Property

    Public ReadOnly Property PriceCategory() As Global.System.Data.DataTable
        Get
            Return Me.tablePriceCategory
        End Get
    End Property

    Public ReadOnly Property SCashState() As SCashStateDataTable
        Get
            Return Me.tableSCashState
        End Get
    End Property

    Public ReadOnly Property Pictures() As PicturesDataTable
        Get
            Return Me.tablePictures
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "LogFileDataSet"
        Me.Namespace = "http://tempuri.org/LogFileDataSet.xsd"
        Me.tableSOperation = New Global.System.Data.DataTable("SOperation")
        Me.tableSOperation.Columns.Add("CompanyCode", GetType(String))
        Me.tableSOperation.Columns.Add("SCashState_InternalRef", GetType(String))
        Me.tableSOperation.Columns.Add("InternalRef", GetType(Double))
        Me.tableSOperation.Columns.Add("TransactionCode", GetType(Integer))
        Me.tableSOperation.Columns.Add("OperationType", GetType(Integer))
        Me.tableSOperation.Columns.Add("OperationDate", GetType(Date))
        Me.tableSOperation.Columns.Add("StartValidityDate", GetType(Date))
        Me.tableSOperation.Columns.Add("EndValidityDate", GetType(Date))
        Me.tableSOperation.Columns.Add("Ticket", GetType(String))
        Me.tableSOperation.Columns.Add("Label", GetType(String))
        Me.tableSOperation.Columns.Add("Quantity", GetType(Integer))
        Me.tableSOperation.Columns.Add("LinkQuantity", GetType(Integer))
        Me.tableSOperation.Columns.Add("TicketPrice", GetType(Double))
        Me.tableSOperation.Columns.Add("PriceGroupCode", GetType(String))
        Me.tableSOperation.Columns.Add("ClientCompanyCode", GetType(String))
        Me.tableSOperation.Columns.Add("ClientCode", GetType(String))
        Me.tableSOperation.Columns.Add("NumFirstTicket", GetType(Integer))
        Me.tableSOperation.Columns.Add("NumControlTicket", GetType(Integer))
        Me.tableSOperation.Columns.Add("NumberOfPrinted", GetType(Integer))
        Me.tableSOperation.Columns.Add("RealNumberOfPrinted", GetType(Integer))
        Me.tableSOperation.Columns.Add("MainCurrencyCode", GetType(String))
        Me.tableSOperation.Columns.Add("AmountLabel", GetType(String))
        Me.tableSOperation.Columns.Add("CurrencyCode", GetType(String))
        Me.tableSOperation.Columns.Add("Amount", GetType(Double))
        Me.tableSOperation.Columns.Add("TicketLabel", GetType(String))
        Me.tableSOperation.Columns.Add("PaymentTypeCode", GetType(String))
        Me.tableSOperation.Columns.Add("UserName", GetType(String))
        MyBase.Tables.Add(Me.tableSOperation)
        Me.tableSOperationValidityLabel = New Global.System.Data.DataTable("SOperationValidityLabel")
        Me.tableSOperationValidityLabel.Columns.Add("CompanyCode", GetType(String))
        Me.tableSOperationValidityLabel.Columns.Add("InternalRef", GetType(Double))
        Me.tableSOperationValidityLabel.Columns.Add("ValidityLabel", GetType(String))
        MyBase.Tables.Add(Me.tableSOperationValidityLabel)
        Me.tableClient = New Global.System.Data.DataTable("Client")
        Me.tableClient.Columns.Add("CompanyCode", GetType(String))
        Me.tableClient.Columns.Add("Code", GetType(String))
        Me.tableClient.Columns.Add("Name", GetType(String))
        Me.tableClient.Columns.Add("SurName", GetType(String))
        MyBase.Tables.Add(Me.tableClient)
        Me.tableSErrors = New Global.System.Data.DataTable("SErrors")
        Me.tableSErrors.Columns.Add("CompanyCode", GetType(String))
        Me.tableSErrors.Columns.Add("SCashState_InternalRef", GetType(String))
        Me.tableSErrors.Columns.Add("InternalRef", GetType(Double))
        Me.tableSErrors.Columns.Add("ErrorDate", GetType(Date))
        Me.tableSErrors.Columns.Add("TicketNumber", GetType(Integer))
        Me.tableSErrors.Columns.Add("Source", GetType(Integer))
        Me.tableSErrors.Columns.Add("PrinterCode", GetType(Integer))
        Me.tableSErrors.Columns.Add("PrinterLabel", GetType(String))
        Me.tableSErrors.Columns.Add("ErrorCode", GetType(Integer))
        Me.tableSErrors.Columns.Add("Label", GetType(String))
        MyBase.Tables.Add(Me.tableSErrors)
        Me.tablePriceCategory = New Global.System.Data.DataTable("PriceCategory")
        Me.tablePriceCategory.Columns.Add("CompanyCode", GetType(String))
        Me.tablePriceCategory.Columns.Add("Code", GetType(String))
        Me.tablePriceCategory.Columns.Add("Label", GetType(String))
        MyBase.Tables.Add(Me.tablePriceCategory)
        Me.tableSCashState = New SCashStateDataTable()
        MyBase.Tables.Add(Me.tableSCashState)
        Me.tablePictures = New PicturesDataTable()
        MyBase.Tables.Add(Me.tablePictures)
    End Sub

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class SCashStateDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("SCashState")
            Me.Columns.Add("CompanyId", GetType(String))
            Me.Columns.Add("CompanyCode", GetType(String))
            Me.Columns.Add("InternalRef", GetType(String))
            Me.Columns.Add("PositionNumber", GetType(String))
            Me.Columns.Add("AccountingDate", GetType(String))
            Me.Columns.Add("FirstOperationDate", GetType(String))
            Me.Columns.Add("LastOperationDate", GetType(String))
            Me.Columns.Add("CashDeskLabel", GetType(String))
            Me.Columns.Add("CashDeskModelLabel", GetType(String))
            Me.Columns.Add("UserName", GetType(String))
        End Sub

        Public Function NewSCashStateRow() As SCashStateRow
            Return CType(Me.NewRow,SCashStateRow)
        End Function

        Public Sub AddSCashStateRow(ByVal row As SCashStateRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SCashStateRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SCashStateRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class SCashStateRow
        Inherits Global.System.Data.DataRow

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property CompanyId() As String
            Get
                Return CType(Me("CompanyId"),String)
            End Get
            Set
                Me("CompanyId") = value
            End Set
        End Property

        Public Property CompanyCode() As String
            Get
                Return CType(Me("CompanyCode"),String)
            End Get
            Set
                Me("CompanyCode") = value
            End Set
        End Property

        Public Property InternalRef() As String
            Get
                Return CType(Me("InternalRef"),String)
            End Get
            Set
                Me("InternalRef") = value
            End Set
        End Property

        Public Property PositionNumber() As String
            Get
                Return CType(Me("PositionNumber"),String)
            End Get
            Set
                Me("PositionNumber") = value
            End Set
        End Property

        Public Property AccountingDate() As String
            Get
                Return CType(Me("AccountingDate"),String)
            End Get
            Set
                Me("AccountingDate") = value
            End Set
        End Property

        Public Property FirstOperationDate() As String
            Get
                Return CType(Me("FirstOperationDate"),String)
            End Get
            Set
                Me("FirstOperationDate") = value
            End Set
        End Property

        Public Property LastOperationDate() As String
            Get
                Return CType(Me("LastOperationDate"),String)
            End Get
            Set
                Me("LastOperationDate") = value
            End Set
        End Property

        Public Property CashDeskLabel() As String
            Get
                Return CType(Me("CashDeskLabel"),String)
            End Get
            Set
                Me("CashDeskLabel") = value
            End Set
        End Property

        Public Property CashDeskModelLabel() As String
            Get
                Return CType(Me("CashDeskModelLabel"),String)
            End Get
            Set
                Me("CashDeskModelLabel") = value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return CType(Me("UserName"),String)
            End Get
            Set
                Me("UserName") = value
            End Set
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class PicturesDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("Pictures")
            Me.Columns.Add("CancellationWhite", GetType(Byte()))
            Me.Columns.Add("CancellationGrey", GetType(Byte()))
            Me.Columns.Add("ProductWhite", GetType(Byte()))
            Me.Columns.Add("ProductGrey", GetType(Byte()))
            Me.Columns.Add("PaymentWhite", GetType(Byte()))
            Me.Columns.Add("PaymentGrey", GetType(Byte()))
        End Sub

        Public Function NewPicturesRow() As PicturesRow
            Return CType(Me.NewRow,PicturesRow)
        End Function

        Public Sub AddPicturesRow(ByVal row As PicturesRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New PicturesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(PicturesRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class PicturesRow
        Inherits Global.System.Data.DataRow

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property CancellationWhite() As Byte()
            Get
                Return CType(Me("CancellationWhite"),Byte())
            End Get
            Set
                Me("CancellationWhite") = value
            End Set
        End Property

        Public Property CancellationGrey() As Byte()
            Get
                Return CType(Me("CancellationGrey"),Byte())
            End Get
            Set
                Me("CancellationGrey") = value
            End Set
        End Property

        Public Property ProductWhite() As Byte()
            Get
                Return CType(Me("ProductWhite"),Byte())
            End Get
            Set
                Me("ProductWhite") = value
            End Set
        End Property

        Public Property ProductGrey() As Byte()
            Get
                Return CType(Me("ProductGrey"),Byte())
            End Get
            Set
                Me("ProductGrey") = value
            End Set
        End Property

        Public Property PaymentWhite() As Byte()
            Get
                Return CType(Me("PaymentWhite"),Byte())
            End Get
            Set
                Me("PaymentWhite") = value
            End Set
        End Property

        Public Property PaymentGrey() As Byte()
            Get
                Return CType(Me("PaymentGrey"),Byte())
            End Get
            Set
                Me("PaymentGrey") = value
            End Set
        End Property
    End Class
End Class
