Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class DataCarrierDataSet
    Inherits Global.System.Data.DataSet

    Private tableOwner As OwnerDataTable

    Private tablePermission As PermissionDataTable

    Private tableSpecificFeature As SpecificFeatureDataTable

    Private tableSaleOperation As SaleOperationDataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property Owner() As OwnerDataTable
        Get
            Return Me.tableOwner
        End Get
    End Property

    Public ReadOnly Property Permission() As PermissionDataTable
        Get
            Return Me.tablePermission
        End Get
    End Property

    Public ReadOnly Property SpecificFeature() As SpecificFeatureDataTable
        Get
            Return Me.tableSpecificFeature
        End Get
    End Property

    Public ReadOnly Property SaleOperation() As SaleOperationDataTable
        Get
            Return Me.tableSaleOperation
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "DataCarrierDataSet"
        Me.Namespace = "http://tempuri.org/DataCarrierDataSet.xsd"
        Me.tableOwner = New OwnerDataTable()
        MyBase.Tables.Add(Me.tableOwner)
        Me.tablePermission = New PermissionDataTable()
        MyBase.Tables.Add(Me.tablePermission)
        Me.tableSpecificFeature = New SpecificFeatureDataTable()
        MyBase.Tables.Add(Me.tableSpecificFeature)
        Me.tableSaleOperation = New SaleOperationDataTable()
        MyBase.Tables.Add(Me.tableSaleOperation)
    End Sub

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class OwnerDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("Owner")
            Me.Columns.Add("CompanyId", GetType(String))
            Me.Columns.Add("Id", GetType(String))
            Me.Columns.Add("Picture", GetType(Byte()))
        End Sub

        Public Function NewOwnerRow() As OwnerRow
            Return CType(Me.NewRow,OwnerRow)
        End Function

        Public Sub AddOwnerRow(ByVal row As OwnerRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New OwnerRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(OwnerRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class OwnerRow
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

        Public Property Id() As String
            Get
                Return CType(Me("Id"),String)
            End Get
            Set
                Me("Id") = value
            End Set
        End Property

        Public Property Picture() As Byte()
            Get
                Return CType(Me("Picture"),Byte())
            End Get
            Set
                Me("Picture") = value
            End Set
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class PermissionDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("Permission")
            Me.Columns.Add("OwnerId", GetType(String))
            Me.Columns.Add("Application", GetType(String))
            Me.Columns.Add("Permission", GetType(String))
            Me.Columns.Add("ValidityStartDate", GetType(String))
            Me.Columns.Add("ValidityEndDate", GetType(String))
            Me.Columns.Add("LastUseDate", GetType(String))
        End Sub

        Public Function NewPermissionRow() As PermissionRow
            Return CType(Me.NewRow,PermissionRow)
        End Function

        Public Sub AddPermissionRow(ByVal row As PermissionRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New PermissionRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(PermissionRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class PermissionRow
        Inherits Global.System.Data.DataRow

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property OwnerId() As String
            Get
                Return CType(Me("OwnerId"),String)
            End Get
            Set
                Me("OwnerId") = value
            End Set
        End Property

        Public Property Application() As String
            Get
                Return CType(Me("Application"),String)
            End Get
            Set
                Me("Application") = value
            End Set
        End Property

        Public Property Permission() As String
            Get
                Return CType(Me("Permission"),String)
            End Get
            Set
                Me("Permission") = value
            End Set
        End Property

        Public Property ValidityStartDate() As String
            Get
                Return CType(Me("ValidityStartDate"),String)
            End Get
            Set
                Me("ValidityStartDate") = value
            End Set
        End Property

        Public Property ValidityEndDate() As String
            Get
                Return CType(Me("ValidityEndDate"),String)
            End Get
            Set
                Me("ValidityEndDate") = value
            End Set
        End Property

        Public Property LastUseDate() As String
            Get
                Return CType(Me("LastUseDate"),String)
            End Get
            Set
                Me("LastUseDate") = value
            End Set
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class SpecificFeatureDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("SpecificFeature")
            Me.Columns.Add("OwnerId", GetType(String))
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Value", GetType(String))
        End Sub

        Public Function NewSpecificFeatureRow() As SpecificFeatureRow
            Return CType(Me.NewRow,SpecificFeatureRow)
        End Function

        Public Sub AddSpecificFeatureRow(ByVal row As SpecificFeatureRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SpecificFeatureRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SpecificFeatureRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class SpecificFeatureRow
        Inherits Global.System.Data.DataRow

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property OwnerId() As String
            Get
                Return CType(Me("OwnerId"),String)
            End Get
            Set
                Me("OwnerId") = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me("Name"),String)
            End Get
            Set
                Me("Name") = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return CType(Me("Value"),String)
            End Get
            Set
                Me("Value") = value
            End Set
        End Property
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    Partial Public Class SaleOperationDataTable
        Inherits Global.System.Data.DataTable

        Public Sub New()
            MyBase.New("SaleOperation")
            Me.Columns.Add("CompanyId", GetType(String))
            Me.Columns.Add("SCashState", GetType(String))
            Me.Columns.Add("TransactionCode", GetType(String))
            Me.Columns.Add("SortOperationDate", GetType(Date))
            Me.Columns.Add("OperationDate", GetType(String))
            Me.Columns.Add("ProductLabel", GetType(String))
            Me.Columns.Add("Quantity", GetType(Integer))
            Me.Columns.Add("ValidityValue", GetType(String))
            Me.Columns.Add("UnitPrice", GetType(Double))
            Me.Columns.Add("Credit", GetType(String))
        End Sub

        Public Function NewSaleOperationRow() As SaleOperationRow
            Return CType(Me.NewRow,SaleOperationRow)
        End Function

        Public Sub AddSaleOperationRow(ByVal row As SaleOperationRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SaleOperationRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SaleOperationRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class SaleOperationRow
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

        Public Property SCashState() As String
            Get
                Return CType(Me("SCashState"),String)
            End Get
            Set
                Me("SCashState") = value
            End Set
        End Property

        Public Property TransactionCode() As String
            Get
                Return CType(Me("TransactionCode"),String)
            End Get
            Set
                Me("TransactionCode") = value
            End Set
        End Property

        Public Property SortOperationDate() As Date
            Get
                Return CType(Me("SortOperationDate"),Date)
            End Get
            Set
                Me("SortOperationDate") = value
            End Set
        End Property

        Public Property OperationDate() As String
            Get
                Return CType(Me("OperationDate"),String)
            End Get
            Set
                Me("OperationDate") = value
            End Set
        End Property

        Public Property ProductLabel() As String
            Get
                Return CType(Me("ProductLabel"),String)
            End Get
            Set
                Me("ProductLabel") = value
            End Set
        End Property

        Public Property Quantity() As Integer
            Get
                Return CType(Me("Quantity"),Integer)
            End Get
            Set
                Me("Quantity") = value
            End Set
        End Property

        Public Property ValidityValue() As String
            Get
                Return CType(Me("ValidityValue"),String)
            End Get
            Set
                Me("ValidityValue") = value
            End Set
        End Property

        Public Property UnitPrice() As Double
            Get
                Return CType(Me("UnitPrice"),Double)
            End Get
            Set
                Me("UnitPrice") = value
            End Set
        End Property

        Public Property Credit() As String
            Get
                Return CType(Me("Credit"),String)
            End Get
            Set
                Me("Credit") = value
            End Set
        End Property
    End Class
End Class
