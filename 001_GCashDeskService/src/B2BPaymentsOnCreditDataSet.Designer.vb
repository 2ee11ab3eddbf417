Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class B2BPaymentsOnCreditDataSet
    Inherits Global.System.Data.DataSet

    Private tableB2BPaymentsOnCreditReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property B2BPaymentsOnCreditReport() As Global.System.Data.DataTable
        Get
            Return Me.tableB2BPaymentsOnCreditReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "B2BPaymentsOnCreditDataSet"
        Me.Namespace = "http://tempuri.org/B2BPaymentsOnCreditDataSet.xsd"
        Me.tableB2BPaymentsOnCreditReport = New Global.System.Data.DataTable("B2BPaymentsOnCreditReport")
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("CompanyCode", GetType(String))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("CompanyName", GetType(String))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("ContractCustomerCode", GetType(String))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("ContractCustomerName", GetType(String))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("Voucher", GetType(String))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("Amount", GetType(Double))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("EuroAmount", GetType(Double))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("NbOperation", GetType(Integer))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("OperationDate", GetType(Date))
        Me.tableB2BPaymentsOnCreditReport.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tableB2BPaymentsOnCreditReport)
    End Sub
End Class
