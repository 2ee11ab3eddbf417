Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class CancellationsDataSet
    Inherits Global.System.Data.DataSet

    Private tableCashDesk As Global.System.Data.DataTable

    Private tablePriceCategory As Global.System.Data.DataTable

    Private tableSOperation As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property CashDesk() As Global.System.Data.DataTable
        Get
            Return Me.tableCashDesk
        End Get
    End Property

    Public ReadOnly Property PriceCategory() As Global.System.Data.DataTable
        Get
            Return Me.tablePriceCategory
        End Get
    End Property

    Public ReadOnly Property SOperation() As Global.System.Data.DataTable
        Get
            Return Me.tableSOperation
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "CancellationsDataSet"
        Me.Namespace = "http://tempuri.org/CancellationsDataSet.xsd"
        Me.tableCashDesk = New Global.System.Data.DataTable("CashDesk")
        Me.tableCashDesk.Columns.Add("Code", GetType(String))
        Me.tableCashDesk.Columns.Add("CompanyCode", GetType(String))
        Me.tableCashDesk.Columns.Add("Label", GetType(String))
        MyBase.Tables.Add(Me.tableCashDesk)
        Me.tablePriceCategory = New Global.System.Data.DataTable("PriceCategory")
        Me.tablePriceCategory.Columns.Add("CompanyCode", GetType(String))
        Me.tablePriceCategory.Columns.Add("Code", GetType(String))
        Me.tablePriceCategory.Columns.Add("Label", GetType(String))
        MyBase.Tables.Add(Me.tablePriceCategory)
        Me.tableSOperation = New Global.System.Data.DataTable("SOperation")
        Me.tableSOperation.Columns.Add("TicketCompanyCode", GetType(String))
        Me.tableSOperation.Columns.Add("STicket", GetType(String))
        Me.tableSOperation.Columns.Add("PriceGroupCode", GetType(String))
        Me.tableSOperation.Columns.Add("CashDeskCode", GetType(String))
        Me.tableSOperation.Columns.Add("NumTicket", GetType(Integer))
        Me.tableSOperation.Columns.Add("TicketLabel", GetType(String))
        Me.tableSOperation.Columns.Add("SQuantity", GetType(Integer))
        Me.tableSOperation.Columns.Add("TicketPrice", GetType(Double))
        Me.tableSOperation.Columns.Add("SAmount", GetType(Double))
        Me.tableSOperation.Columns.Add("CompanyCode", GetType(String))
        MyBase.Tables.Add(Me.tableSOperation)
    End Sub
End Class
