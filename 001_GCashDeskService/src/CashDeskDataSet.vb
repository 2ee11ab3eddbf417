' Defines part of a strongly typed DataSet for cash desk data as two nested DataTable classes that
' reach their columns through fields instead of name lookups. AdditionalAttributeDataTable creates
' its thirteen columns in InitClass, rebinds those fields in InitVars after a clone or
' deserialization, and creates rows of its own row type through NewRowFromBuilder. It forwards the
' base table's row change notifications as typed events. GetTypedTableSchema supplies an XML
' schema for serialization and adds the dataset schema to the caller's schema set unless a
' byte-identical copy is already there. AdditionalProductDataTable follows the same pattern: its
' constructors name the table or copy settings from a source table, and read-only properties
' return its column fields.
Option Strict Off
Option Explicit On

Partial Public Class CashDeskDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class AdditionalAttributeDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' The column fields are filled either by InitClass, which creates the columns, or by
        ''' InitVars, which finds existing columns by name. Until one of them runs, every field is
        ''' Nothing. Afterwards each field refers to a column owned by this table instance.
        ''' </summary>
        Private columnCompanyCode As Global.System.Data.DataColumn
        
        Private columnSCashState_InternalRef As Global.System.Data.DataColumn
        
        Private columnSOperation_InternalRef As Global.System.Data.DataColumn
        
        Private columnInternalRef As Global.System.Data.DataColumn
        
        Private columnCode As Global.System.Data.DataColumn
        
        Private columnInfo As Global.System.Data.DataColumn
        
        Private columnStore As Global.System.Data.DataColumn
        
        Private columnQuantity As Global.System.Data.DataColumn
        
        Private columnNumOrder As Global.System.Data.DataColumn
        
        Private columnAttributeLabel As Global.System.Data.DataColumn
        
        Private columnInfoLabel As Global.System.Data.DataColumn
        
        Private columnAttributeType As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' Photo stores raw bytes; InitClass gives it the caption "Picture" while its ColumnName
        ''' stays "Photo".
        ''' </summary>
        Private columnPhoto As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' The row events are raised from the OnRow* overrides below, after the base handling, and
        ''' only when at least one handler is attached.
        ''' </summary>
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalAttributeRowChanged As AdditionalAttributeRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalAttributeRowDeleting As AdditionalAttributeRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event AdditionalAttributeRowDeleted As AdditionalAttributeRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddAdditionalAttributeRow(ByVal row As AdditionalAttributeRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddAdditionalAttributeRow(ByVal CompanyCode As String, ByVal SCashState_InternalRef As String, ByVal SOperation_InternalRef As Double, ByVal InternalRef As Double, ByVal Code As String, ByVal Info As String, ByVal Store As Boolean, ByVal Quantity As Short, ByVal NumOrder As Short, ByVal AttributeLabel As String, ByVal InfoLabel As String, ByVal AttributeType As Long, ByVal Photo() As Byte) As AdditionalAttributeRow
            ' NewRow goes through NewRowFromBuilder, so the cast to AdditionalAttributeRow holds
            ' for every row this table creates.
            Dim rowAdditionalAttributeRow As AdditionalAttributeRow = CType(Me.NewRow,AdditionalAttributeRow)
            ' ItemArray assigns values by position, so this order must match the column order in
            ' InitClass. For example, Quantity 3 and NumOrder 1 land in the eighth and ninth
            ' columns, which are Quantity and NumOrder only because InitClass adds them in that
            ' order. Reordering either list silently swaps values between same-typed columns.
            Dim columnValuesArray() As Object = New Object() {CompanyCode, SCashState_InternalRef, SOperation_InternalRef, InternalRef, Code, Info, Store, Quantity, NumOrder, AttributeLabel, InfoLabel, AttributeType, Photo}
            rowAdditionalAttributeRow.ItemArray = columnValuesArray
            ' Adding the row raises RowChanging and RowChanged with the Add action, so the typed
            ' events fire before this method returns.
            Me.Rows.Add(rowAdditionalAttributeRow)
            Return rowAdditionalAttributeRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            ' Enumerates the Rows collection, so For Each over the table yields each DataRow,
            ' including rows marked Deleted that stay in Rows until AcceptChanges.
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            ' The base Clone copies the schema into a new instance obtained from CreateInstance,
            ' which makes this cast valid.
            Dim cln As AdditionalAttributeDataTable = CType(MyBase.Clone,AdditionalAttributeDataTable)
            ' Binds the clone's column fields to the clone's own columns by name, so typed access
            ' on the copy does not reach columns of this table.
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            ' The base Clone and Copy rely on this override to produce an
            ' AdditionalAttributeDataTable rather than a plain DataTable.
            Return New AdditionalAttributeDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnCompanyCode = MyBase.Columns("CompanyCode")
            Me.columnSCashState_InternalRef = MyBase.Columns("SCashState_InternalRef")
            Me.columnSOperation_InternalRef = MyBase.Columns("SOperation_InternalRef")
            Me.columnInternalRef = MyBase.Columns("InternalRef")
            Me.columnCode = MyBase.Columns("Code")
            Me.columnInfo = MyBase.Columns("Info")
            Me.columnStore = MyBase.Columns("Store")
            Me.columnQuantity = MyBase.Columns("Quantity")
            Me.columnNumOrder = MyBase.Columns("NumOrder")
            Me.columnAttributeLabel = MyBase.Columns("AttributeLabel")
            Me.columnInfoLabel = MyBase.Columns("InfoLabel")
            Me.columnAttributeType = MyBase.Columns("AttributeType")
            Me.columnPhoto = MyBase.Columns("Photo")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnCompanyCode = New Global.System.Data.DataColumn("CompanyCode", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCompanyCode)
            Me.columnSCashState_InternalRef = New Global.System.Data.DataColumn("SCashState_InternalRef", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSCashState_InternalRef)
            Me.columnSOperation_InternalRef = New Global.System.Data.DataColumn("SOperation_InternalRef", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSOperation_InternalRef)
            Me.columnInternalRef = New Global.System.Data.DataColumn("InternalRef", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInternalRef)
            Me.columnCode = New Global.System.Data.DataColumn("Code", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCode)
            Me.columnInfo = New Global.System.Data.DataColumn("Info", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInfo)
            Me.columnStore = New Global.System.Data.DataColumn("Store", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnStore)
            Me.columnQuantity = New Global.System.Data.DataColumn("Quantity", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQuantity)
            Me.columnNumOrder = New Global.System.Data.DataColumn("NumOrder", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumOrder)
            Me.columnAttributeLabel = New Global.System.Data.DataColumn("AttributeLabel", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttributeLabel)
            Me.columnInfoLabel = New Global.System.Data.DataColumn("InfoLabel", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInfoLabel)
            Me.columnAttributeType = New Global.System.Data.DataColumn("AttributeType", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAttributeType)
            ' Byte() lets the column hold an arbitrary binary value; Nothing or DBNull leaves it
            ' empty.
            Me.columnPhoto = New Global.System.Data.DataColumn("Photo", GetType(Byte()), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPhoto)
            ' Caption is what bound display controls show as the header; lookups by name still use
            ' "Photo".
            Me.columnPhoto.Caption = "Picture"
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewAdditionalAttributeRow() As AdditionalAttributeRow
            ' Returns a detached row filled with column defaults. It becomes part of the table
            ' only once it is passed to AddAdditionalAttributeRow.
            Return CType(Me.NewRow,AdditionalAttributeRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            ' DataTable calls this from NewRow and while loading rows. Returning the typed row
            ' here is what lets every row in Rows be cast to AdditionalAttributeRow.
            Return New AdditionalAttributeRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            ' Tells the base table which row class to use when it builds arrays of rows, so those
            ' arrays can hold AdditionalAttributeRow items.
            Return GetType(AdditionalAttributeRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' The base call runs first, so handlers of the plain RowChanged event are notified
            ' before the typed event.
            MyBase.OnRowChanged(e)
            ' Checking the event's backing delegate avoids creating the typed event arguments when
            ' no handler is attached.
            If (Not (Me.AdditionalAttributeRowChangedEvent) Is Nothing) Then
                RaiseEvent AdditionalAttributeRowChanged(Me, New AdditionalAttributeRowChangeEvent(CType(e.Row,AdditionalAttributeRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' RowChanging fires before the change is committed. An exception thrown by a handler
            ' propagates out of the call that changed the row, so a handler can veto an edit or
            ' insert this way.
            MyBase.OnRowChanging(e)
            If (Not (Me.AdditionalAttributeRowChangingEvent) Is Nothing) Then
                RaiseEvent AdditionalAttributeRowChanging(Me, New AdditionalAttributeRowChangeEvent(CType(e.Row,AdditionalAttributeRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' The row is already marked Deleted when this fires, so reading its current column
            ' values in a handler throws; only its original values remain readable.
            MyBase.OnRowDeleted(e)
            If (Not (Me.AdditionalAttributeRowDeletedEvent) Is Nothing) Then
                RaiseEvent AdditionalAttributeRowDeleted(Me, New AdditionalAttributeRowChangeEvent(CType(e.Row,AdditionalAttributeRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' Fires before the row is marked Deleted, while its current values can still be read.
            MyBase.OnRowDeleting(e)
            If (Not (Me.AdditionalAttributeRowDeletingEvent) Is Nothing) Then
                RaiseEvent AdditionalAttributeRowDeleting(Me, New AdditionalAttributeRowChangeEvent(CType(e.Row,AdditionalAttributeRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemoveAdditionalAttributeRow(ByVal row As AdditionalAttributeRow)
            ' Rows.Remove drops the row entirely instead of marking it Deleted. The row then
            ' leaves no deleted state for later change tracking to pick up.
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            ' A fresh dataset is created only to read its Namespace and its serializable schema.
            Dim ds As CashDeskDataSet = New CashDeskDataSet()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            ' MinOccurs 0 with MaxOccurs Decimal.MaxValue means unbounded, so the schema part may
            ' be absent or repeated.
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            ' MinOccurs 1 with the default MaxOccurs of 1 requires exactly one diffgram element.
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            ' The table type name is fixed as a string here, so it must be changed together with a
            ' rename of the class.
            attribute2.FixedValue = "AdditionalAttributeDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' Only schemas that share the dataset's target namespace are compared. If none do, the
            ' code goes straight to xs.Add.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    ' The dataset schema is written once into s1. Each candidate in xs is then
                    ' written into s2 and compared to it byte by byte.
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        ' Truncating s2 before each write stops bytes from a longer earlier
                        ' candidate from remaining and corrupting the length check.
                        s2.SetLength(0)
                        schema.Write(s2)
                        ' Comparing lengths first skips the byte loop for candidates that cannot
                        ' match.
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            ' The empty loop advances both streams together and stops at the first
                            ' unequal pair of bytes or when s1 runs out.
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            ' Reaching the end of s1 is taken as a match. The type is returned
                            ' without adding dsSchema, and the Finally block still closes both
                            ' streams.
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    ' The Finally block runs on every exit, including the early Return inside the
                    ' loop and any exception from Write.
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            ' Reached when xs has no schema for the namespace or none of them matched. For
            ' example, a first call adds dsSchema here, and a second call with the same xs finds
            ' it and returns early.
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class AdditionalProductDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Creates an empty table named "AdditionalProduct". BeginInit and EndInit bracket
        ''' InitClass so the column setup counts as initialization.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AdditionalProduct"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared by their culture names via ToString.
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            ' Prefix and MinimumCapacity are copied unconditionally, whatever the DataSet uses.
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        ''' <summary>
        ''' Each column property returns its field as last set by InitClass or InitVars, so it is
        ''' Nothing before the columns are bound. Reading columns through these properties keeps a
        ''' single binding instead of repeated name lookups.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CompanyCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCompanyCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property SCashState_InternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSCashState_InternalRef
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property InternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInternalRef
            End Get
        End Property
        
        ''' <summary>
        ''' Like the other properties, this returns a DataColumn owned by this table instance; a
        ''' clone exposes its own column objects.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CashDeskCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCashDeskCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CashDeskModelCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCashDeskModelCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property UserCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUserCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TransactionCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTransactionCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OperationTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOperationType
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property MainInternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMainInternalRef
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property PaymentInternalRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPaymentInternalRef
            End Get
        End Property
        
        ''' <summary>
        ''' The property hands out the column object itself, so changes to it, such as its Caption
        ''' or DefaultValue, affect this table's schema.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OperationDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOperationDate
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property PaymentTypeCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPaymentTypeCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TicketCompanyCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTicketCompanyCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TicketCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTicketCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TicketMinUnitColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTicketMinUnit
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property UsageColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUsage
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TicketLabelColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTicketLabel
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QuantityColumn() As Global.System.Data.DataColumn
            Get
                ' This Quantity column is a different DataColumn object from the Quantity column
                ' of AdditionalAttributeDataTable, because a DataColumn belongs to only one table.
                Return Me.columnQuantity
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property MainCurrencyCodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMainCurrencyCode
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property TicketPriceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTicketPrice
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property AmountColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAmount
            End Get
        End Property
        
        ''' <summary>
        ''' The property only returns the column; nothing in this class computes or checks the
        ''' values stored in it.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property DifferenceColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDifference
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property CurrencyCodeColumn() As Global.System.Data.DataColumn
            Get
                ' CurrencyCodeColumn and MainCurrencyCodeColumn return separate fields, so each
                ' may be bound to a different column.
                Return Me.columnCurrencyCode
            End Get
        End Property
        
    End Class
    
End Class
