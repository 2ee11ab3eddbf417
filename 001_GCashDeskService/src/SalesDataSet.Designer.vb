Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class SalesDataSet
    Inherits Global.System.Data.DataSet

    Private tableSalesReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property SalesReport() As Global.System.Data.DataTable
        Get
            Return Me.tableSalesReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "SalesDataSet"
        Me.Namespace = "http://tempuri.org/SalesDataSet.xsd"
        Me.tableSalesReport = New Global.System.Data.DataTable("SalesReport")
        Me.tableSalesReport.Columns.Add("CompanyCode", GetType(String))
        Me.tableSalesReport.Columns.Add("CompanyName", GetType(String))
        Me.tableSalesReport.Columns.Add("Ticket", GetType(String))
        Me.tableSalesReport.Columns.Add("PriceGroupCode", GetType(String))
        Me.tableSalesReport.Columns.Add("PriceGroupLabel", GetType(String))
        Me.tableSalesReport.Columns.Add("Label", GetType(String))
        Me.tableSalesReport.Columns.Add("Quantity", GetType(Integer))
        Me.tableSalesReport.Columns.Add("UnitPrice", GetType(Double))
        Me.tableSalesReport.Columns.Add("EuroUnitPrice", GetType(Double))
        Me.tableSalesReport.Columns.Add("Amount", GetType(Double))
        Me.tableSalesReport.Columns.Add("EuroAmount", GetType(Double))
        Me.tableSalesReport.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tableSalesReport)
    End Sub
End Class
