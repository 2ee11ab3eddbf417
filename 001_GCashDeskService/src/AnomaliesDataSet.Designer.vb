Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class AnomaliesDataSet
    Inherits Global.System.Data.DataSet

    Private tableAnomaliesReport As Global.System.Data.DataTable

    Private tableSErrors As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property AnomaliesReport() As Global.System.Data.DataTable
        Get
            Return Me.tableAnomaliesReport
        End Get
    End Property

    Public ReadOnly Property SErrors() As Global.System.Data.DataTable
        Get
            Return Me.tableSErrors
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "AnomaliesDataSet"
        Me.Namespace = "http://tempuri.org/AnomaliesDataSet.xsd"
        Me.tableAnomaliesReport = New Global.System.Data.DataTable("AnomaliesReport")
        Me.tableAnomaliesReport.Columns.Add("CompanyCode", GetType(String))
        Me.tableAnomaliesReport.Columns.Add("SCashState_InternalRef", GetType(String))
        Me.tableAnomaliesReport.Columns.Add("InternalRef", GetType(Double))
        Me.tableAnomaliesReport.Columns.Add("TransactionCode", GetType(Integer))
        Me.tableAnomaliesReport.Columns.Add("OperationType", GetType(Integer))
        Me.tableAnomaliesReport.Columns.Add("Quantity", GetType(Integer))
        Me.tableAnomaliesReport.Columns.Add("RealNumberOfPrinted", GetType(Integer))
        Me.tableAnomaliesReport.Columns.Add("GeneralText", GetType(String))
        Me.tableAnomaliesReport.Columns.Add("Label", GetType(String))
        MyBase.Tables.Add(Me.tableAnomaliesReport)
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
    End Sub
End Class
