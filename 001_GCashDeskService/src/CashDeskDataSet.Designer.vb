'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.ComponentModel.ToolboxItem(True), _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"), _
 Global.System.Xml.Serialization.XmlRootAttribute("CashDeskDataSet"), _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")> _
Partial Public Class CashDeskDataSet
    Inherits Global.System.Data.DataSet
    
    Private tableSOperation As SOperationDataTable
    
    Private tableAdditionalAttribute As AdditionalAttributeDataTable
    
    Private tableAdditionalProduct As AdditionalProductDataTable
    
    Private tablePaymentAdditionalAttribute As PaymentAdditionalAttributeDataTable
    
    Private tableHistoryReport As HistoryReportDataTable
    
    Private tableCompany As CompanyDataTable
    
    Private tableAddressee As AddresseeDataTable
    
    Private tableCompanyData As CompanyDataDataTable
    
    Private tableOrderInvoice As OrderInvoiceDataTable
    
    Private tableB2CCustomer As B2CCustomerDataTable
    
    Private tablePermission As PermissionDataTable
    
    Private tableMilesHisto As MilesHistoDataTable
    
    Private tableIssuingMedium As IssuingMediumDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("SOperation")) Is Nothing) Then
                MyBase.Tables.Add(New SOperationDataTable(ds.Tables("SOperation")))
            End If
            If (Not (ds.Tables("AdditionalAttribute")) Is Nothing) Then
                MyBase.Tables.Add(New AdditionalAttributeDataTable(ds.Tables("AdditionalAttribute")))
            End If
            If (Not (ds.Tables("AdditionalProduct")) Is Nothing) Then
                MyBase.Tables.Add(New AdditionalProductDataTable(ds.Tables("AdditionalProduct")))
            End If
            If (Not (ds.Tables("PaymentAdditionalAttribute")) Is Nothing) Then
                MyBase.Tables.Add(New PaymentAdditionalAttributeDataTable(ds.Tables("PaymentAdditionalAttribute")))
            End If
            If (Not (ds.Tables("HistoryReport")) Is Nothing) Then
                MyBase.Tables.Add(New HistoryReportDataTable(ds.Tables("HistoryReport")))
            End If
            If (Not (ds.Tables("Company")) Is Nothing) Then
                MyBase.Tables.Add(New CompanyDataTable(ds.Tables("Company")))
            End If
            If (Not (ds.Tables("Addressee")) Is Nothing) Then
                MyBase.Tables.Add(New AddresseeDataTable(ds.Tables("Addressee")))
            End If
            If (Not (ds.Tables("CompanyData")) Is Nothing) Then
                MyBase.Tables.Add(New CompanyDataDataTable(ds.Tables("CompanyData")))
            End If
            If (Not (ds.Tables("OrderInvoice")) Is Nothing) Then
                MyBase.Tables.Add(New OrderInvoiceDataTable(ds.Tables("OrderInvoice")))
            End If
            If (Not (ds.Tables("B2CCustomer")) Is Nothing) Then
                MyBase.Tables.Add(New B2CCustomerDataTable(ds.Tables("B2CCustomer")))
            End If
            If (Not (ds.Tables("Permission")) Is Nothing) Then
                MyBase.Tables.Add(New PermissionDataTable(ds.Tables("Permission")))
            End If
            If (Not (ds.Tables("MilesHisto")) Is Nothing) Then
                MyBase.Tables.Add(New MilesHistoDataTable(ds.Tables("MilesHisto")))
            End If
            If (Not (ds.Tables("IssuingMedium")) Is Nothing) Then
                MyBase.Tables.Add(New IssuingMediumDataTable(ds.Tables("IssuingMedium")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SOperation() As SOperationDataTable
        Get
            Return Me.tableSOperation
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AdditionalAttribute() As AdditionalAttributeDataTable
        Get
            Return Me.tableAdditionalAttribute
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AdditionalProduct() As AdditionalProductDataTable
        Get
            Return Me.tableAdditionalProduct
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property PaymentAdditionalAttribute() As PaymentAdditionalAttributeDataTable
        Get
            Return Me.tablePaymentAdditionalAttribute
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property HistoryReport() As HistoryReportDataTable
        Get
            Return Me.tableHistoryReport
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Company() As CompanyDataTable
        Get
            Return Me.tableCompany
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Addressee() As AddresseeDataTable
        Get
            Return Me.tableAddressee
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property CompanyData() As CompanyDataDataTable
        Get
            Return Me.tableCompanyData
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property OrderInvoice() As OrderInvoiceDataTable
        Get
            Return Me.tableOrderInvoice
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property B2CCustomer() As B2CCustomerDataTable
        Get
            Return Me.tableB2CCustomer
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Permission() As PermissionDataTable
        Get
            Return Me.tablePermission
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property MilesHisto() As MilesHistoDataTable
        Get
            Return Me.tableMilesHisto
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property IssuingMedium() As IssuingMediumDataTable
        Get
            Return Me.tableIssuingMedium
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As CashDeskDataSet = CType(MyBase.Clone,CashDeskDataSet)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("SOperation")) Is Nothing) Then
                MyBase.Tables.Add(New SOperationDataTable(ds.Tables("SOperation")))
            End If
            If (Not (ds.Tables("AdditionalAttribute")) Is Nothing) Then
                MyBase.Tables.Add(New AdditionalAttributeDataTable(ds.Tables("AdditionalAttribute")))
            End If
            If (Not (ds.Tables("AdditionalProduct")) Is Nothing) Then
                MyBase.Tables.Add(New AdditionalProductDataTable(ds.Tables("AdditionalProduct")))
            End If
            If (Not (ds.Tables("PaymentAdditionalAttribute")) Is Nothing) Then
                MyBase.Tables.Add(New PaymentAdditionalAttributeDataTable(ds.Tables("PaymentAdditionalAttribute")))
            End If
            If (Not (ds.Tables("HistoryReport")) Is Nothing) Then
                MyBase.Tables.Add(New HistoryReportDataTable(ds.Tables("HistoryReport")))
            End If
            If (Not (ds.Tables("Company")) Is Nothing) Then
                MyBase.Tables.Add(New CompanyDataTable(ds.Tables("Company")))
            End If
            If (Not (ds.Tables("Addressee")) Is Nothing) Then
                MyBase.Tables.Add(New AddresseeDataTable(ds.Tables("Addressee")))
            End If
            If (Not (ds.Tables("CompanyData")) Is Nothing) Then
                MyBase.Tables.Add(New CompanyDataDataTable(ds.Tables("CompanyData")))
            End If
            If (Not (ds.Tables("OrderInvoice")) Is Nothing) Then
                MyBase.Tables.Add(New OrderInvoiceDataTable(ds.Tables("OrderInvoice")))
            End If
            If (Not (ds.Tables("B2CCustomer")) Is Nothing) Then
                MyBase.Tables.Add(New B2CCustomerDataTable(ds.Tables("B2CCustomer")))
            End If
            If (Not (ds.Tables("Permission")) Is Nothing) Then
                MyBase.Tables.Add(New PermissionDataTable(ds.Tables("Permission")))
            End If
            If (Not (ds.Tables("MilesHisto")) Is Nothing) Then
                MyBase.Tables.Add(New MilesHistoDataTable(ds.Tables("MilesHisto")))
            End If
            If (Not (ds.Tables("IssuingMedium")) Is Nothing) Then
                MyBase.Tables.Add(New IssuingMediumDataTable(ds.Tables("IssuingMedium")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableSOperation = CType(MyBase.Tables("SOperation"),SOperationDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSOperation) Is Nothing) Then
                Me.tableSOperation.InitVars
            End If
        End If
        Me.tableAdditionalAttribute = CType(MyBase.Tables("AdditionalAttribute"),AdditionalAttributeDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAdditionalAttribute) Is Nothing) Then
                Me.tableAdditionalAttribute.InitVars
            End If
        End If
        Me.tableAdditionalProduct = CType(MyBase.Tables("AdditionalProduct"),AdditionalProductDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAdditionalProduct) Is Nothing) Then
                Me.tableAdditionalProduct.InitVars
            End If
        End If
        Me.tablePaymentAdditionalAttribute = CType(MyBase.Tables("PaymentAdditionalAttribute"),PaymentAdditionalAttributeDataTable)
        If (initTable = true) Then
            If (Not (Me.tablePaymentAdditionalAttribute) Is Nothing) Then
                Me.tablePaymentAdditionalAttribute.InitVars
            End If
        End If
        Me.tableHistoryReport = CType(MyBase.Tables("HistoryReport"),HistoryReportDataTable)
        If (initTable = true) Then
            If (Not (Me.tableHistoryReport) Is Nothing) Then
                Me.tableHistoryReport.InitVars
            End If
        End If
        Me.tableCompany = CType(MyBase.Tables("Company"),CompanyDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCompany) Is Nothing) Then
                Me.tableCompany.InitVars
            End If
        End If
        Me.tableAddressee = CType(MyBase.Tables("Addressee"),AddresseeDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAddressee) Is Nothing) Then
                Me.tableAddressee.InitVars
            End If
        End If
        Me.tableCompanyData = CType(MyBase.Tables("CompanyData"),CompanyDataDataTable)
        If (initTable = true) Then
            If (Not (Me.tableCompanyData) Is Nothing) Then
                Me.tableCompanyData.InitVars
            End If
        End If
        Me.tableOrderInvoice = CType(MyBase.Tables("OrderInvoice"),OrderInvoiceDataTable)
        If (initTable = true) Then
            If (Not (Me.tableOrderInvoice) Is Nothing) Then
                Me.tableOrderInvoice.InitVars
            End If
        End If
        Me.tableB2CCustomer = CType(MyBase.Tables("B2CCustomer"),B2CCustomerDataTable)
        If (initTable = true) Then
            If (Not (Me.tableB2CCustomer) Is Nothing) Then
                Me.tableB2CCustomer.InitVars
            End If
        End If
        Me.tablePermission = CType(MyBase.Tables("Permission"),PermissionDataTable)
        If (initTable = true) Then
            If (Not (Me.tablePermission) Is Nothing) Then
                Me.tablePermission.InitVars
            End If
        End If
        Me.tableMilesHisto = CType(MyBase.Tables("MilesHisto"),MilesHistoDataTable)
        If (initTable = true) Then
            If (Not (Me.tableMilesHisto) Is Nothing) Then
                Me.tableMilesHisto.InitVars
            End If
        End If
        Me.tableIssuingMedium = CType(MyBase.Tables("IssuingMedium"),IssuingMediumDataTable)
        If (initTable = true) Then
            If (Not (Me.tableIssuingMedium) Is Nothing) Then
                Me.tableIssuingMedium.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "CashDeskDataSet"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/CashDeskDataSet.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableSOperation = New SOperationDataTable()
        MyBase.Tables.Add(Me.tableSOperation)
        Me.tableAdditionalAttribute = New AdditionalAttributeDataTable()
        MyBase.Tables.Add(Me.tableAdditionalAttribute)
        Me.tableAdditionalProduct = New AdditionalProductDataTable()
        MyBase.Tables.Add(Me.tableAdditionalProduct)
        Me.tablePaymentAdditionalAttribute = New PaymentAdditionalAttributeDataTable()
        MyBase.Tables.Add(Me.tablePaymentAdditionalAttribute)
        Me.tableHistoryReport = New HistoryReportDataTable()
        MyBase.Tables.Add(Me.tableHistoryReport)
        Me.tableCompany = New CompanyDataTable()
        MyBase.Tables.Add(Me.tableCompany)
        Me.tableAddressee = New AddresseeDataTable()
        MyBase.Tables.Add(Me.tableAddressee)
        Me.tableCompanyData = New CompanyDataDataTable()
        MyBase.Tables.Add(Me.tableCompanyData)
        Me.tableOrderInvoice = New OrderInvoiceDataTable()
        MyBase.Tables.Add(Me.tableOrderInvoice)
        Me.tableB2CCustomer = New B2CCustomerDataTable()
        MyBase.Tables.Add(Me.tableB2CCustomer)
        Me.tablePermission = New PermissionDataTable()
        MyBase.Tables.Add(Me.tablePermission)
        Me.tableMilesHisto = New MilesHistoDataTable()
        MyBase.Tables.Add(Me.tableMilesHisto)
        Me.tableIssuingMedium = New IssuingMediumDataTable()
        MyBase.Tables.Add(Me.tableIssuingMedium)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeSOperation() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeAdditionalAttribute() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeAdditionalProduct() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializePaymentAdditionalAttribute() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeHistoryReport() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeCompany() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeAddressee() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeCompanyData() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeOrderInvoice() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeB2CCustomer() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializePermission() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeMilesHisto() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeIssuingMedium() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As CashDeskDataSet = New CashDeskDataSet()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
End Class
