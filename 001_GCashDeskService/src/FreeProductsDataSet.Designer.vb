Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
Partial Public Class FreeProductsDataSet
    Inherits Global.System.Data.DataSet

    Private tableAdditionalAttributeFree As Global.System.Data.DataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    Public ReadOnly Property AdditionalAttributeFree() As Global.System.Data.DataTable
        Get
            Return Me.tableAdditionalAttributeFree
        End Get
    End Property

    Private Sub InitClass()
        Me.DataSetName = "FreeProductsDataSet"
        Me.Namespace = "http://tempuri.org/FreeProductsDataSet.xsd"
        Me.tableAdditionalAttributeFree = New Global.System.Data.DataTable("AdditionalAttributeFree")
        Me.tableAdditionalAttributeFree.Columns.Add("PriceGroupCode", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("PriceGroupLabel", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("NumTicket", GetType(Long))
        Me.tableAdditionalAttributeFree.Columns.Add("Ticket", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Label", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("InfoQte", GetType(Integer))
        Me.tableAdditionalAttributeFree.Columns.Add("Info", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("InfoLabel", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info1Code", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info1Label", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info1ListCode", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info1Type", GetType(Integer))
        Me.tableAdditionalAttributeFree.Columns.Add("Info1ListItems", GetType(Byte()))
        Me.tableAdditionalAttributeFree.Columns.Add("Info2Code", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info2Label", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info2ListCode", GetType(String))
        Me.tableAdditionalAttributeFree.Columns.Add("Info2Type", GetType(Integer))
        Me.tableAdditionalAttributeFree.Columns.Add("Info2ListItems", GetType(Byte()))
        Me.tableAdditionalAttributeFree.Columns.Add("CurrencyCode", GetType(String))
        MyBase.Tables.Add(Me.tableAdditionalAttributeFree)
    End Sub
End Class
