Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class RecycledKeycardDataSet
    Inherits Global.System.Data.DataSet

    Private tableRecycledKeycardReport As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property RecycledKeycardReport() As Global.System.Data.DataTable
        Get
            Return Me.tableRecycledKeycardReport
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "RecycledKeycardDataSet"
        Me.Namespace = "http://tempuri.org/RecycledKeycardDataSet.xsd"
        Me.tableRecycledKeycardReport = New Global.System.Data.DataTable("RecycledKeycardReport")
        Me.tableRecycledKeycardReport.Columns.Add("CompanyCode", GetType(String))
        Me.tableRecycledKeycardReport.Columns.Add("SCashState_InternalRef", GetType(String))
        Me.tableRecycledKeycardReport.Columns.Add("InternalRef", GetType(String))
        Me.tableRecycledKeycardReport.Columns.Add("SerialNumber", GetType(String))
        Me.tableRecycledKeycardReport.Columns.Add("RecycledDate", GetType(Date))
        Me.tableRecycledKeycardReport.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tableRecycledKeycardReport)
    End Sub
End Class
