Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class B2BSalesDataSet
    Inherits Global.System.Data.DataSet

    Private tableB2BSalesReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property B2BSalesReport() As Global.System.Data.DataTable
        Get
            Return Me.tableB2BSalesReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "B2BSalesDataSet"
        Me.Namespace = "http://tempuri.org/B2BSalesDataSet.xsd"
        Me.tableB2BSalesReport = New Global.System.Data.DataTable("B2BSalesReport")
        Me.tableB2BSalesReport.Columns.Add("CompanyCode", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("CompanyName", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("ContractCustomerCode", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("ContractCustomerName", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("Voucher", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("OperationType", GetType(Integer))
        Me.tableB2BSalesReport.Columns.Add("Ticket", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("TicketLabel", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("PriceGroupCode", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("PriceGroupLabel", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("SaleDate", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("UnitPrice", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("EuroUnitPrice", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("Quantity", GetType(Integer))
        Me.tableB2BSalesReport.Columns.Add("TermAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("EuroTermAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("CashAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("EuroCashAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("Amount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("EuroAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("OrderAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("EuroOrderAmount", GetType(Double))
        Me.tableB2BSalesReport.Columns.Add("OrderQuantity", GetType(Integer))
        Me.tableB2BSalesReport.Columns.Add("CurrencyCode", GetType(String))
        Me.tableB2BSalesReport.Columns.Add("ValidityDate", GetType(String))
        MyBase.Tables.Add(Me.tableB2BSalesReport)
    End Sub
End Class
