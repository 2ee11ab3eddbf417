Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class PaymentsDataSet
    Inherits Global.System.Data.DataSet

    Private tablePaymentsReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property PaymentsReport() As Global.System.Data.DataTable
        Get
            Return Me.tablePaymentsReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "PaymentsDataSet"
        Me.Namespace = "http://tempuri.org/PaymentsDataSet.xsd"
        Me.tablePaymentsReport = New Global.System.Data.DataTable("PaymentsReport")
        Me.tablePaymentsReport.Columns.Add("PaymentTypeCode", GetType(String))
        Me.tablePaymentsReport.Columns.Add("PaymentTypeLabel", GetType(String))
        Me.tablePaymentsReport.Columns.Add("OrderPaymentType", GetType(String))
        Me.tablePaymentsReport.Columns.Add("NbOperation", GetType(String))
        Me.tablePaymentsReport.Columns.Add("Amount", GetType(Double))
        Me.tablePaymentsReport.Columns.Add("Difference", GetType(Double))
        Me.tablePaymentsReport.Columns.Add("EuroAmount", GetType(Double))
        Me.tablePaymentsReport.Columns.Add("CurrencyAmount", GetType(Double))
        Me.tablePaymentsReport.Columns.Add("OperationDate", GetType(Date))
        Me.tablePaymentsReport.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tablePaymentsReport)
    End Sub
End Class
