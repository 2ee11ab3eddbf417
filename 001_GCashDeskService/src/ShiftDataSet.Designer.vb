Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class ShiftDataSet
    Inherits Global.System.Data.DataSet

    Private tableShiftReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property ShiftReport() As Global.System.Data.DataTable
        Get
            Return Me.tableShiftReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "ShiftDataSet"
        Me.Namespace = "http://tempuri.org/ShiftDataSet.xsd"
        Me.tableShiftReport = New Global.System.Data.DataTable("ShiftReport")
        Me.tableShiftReport.Columns.Add("PaymentTypeCode", GetType(String))
        Me.tableShiftReport.Columns.Add("PaymentTypeLabel", GetType(String))
        Me.tableShiftReport.Columns.Add("NbOperation", GetType(String))
        Me.tableShiftReport.Columns.Add("Amount", GetType(Double))
        Me.tableShiftReport.Columns.Add("Difference", GetType(Double))
        Me.tableShiftReport.Columns.Add("CurrencyAmount", GetType(Double))
        Me.tableShiftReport.Columns.Add("Format", GetType(String))
        Me.tableShiftReport.Columns.Add("CodeAlpha", GetType(String))
        Me.tableShiftReport.Columns.Add("OrderPaymentType", GetType(String))
        Me.tableShiftReport.Columns.Add("WithCode", GetType(Boolean))
        Me.tableShiftReport.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tableShiftReport)
    End Sub
End Class
