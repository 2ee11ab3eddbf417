' Stand-in for the report engine (CrystalDecisions.*): a renderer with no .rpt file. A report keeps
' its data source, parameters, formula fields, text objects, sections and subreports, each made
' on first use by name (an index past the known ones makes a new one), and renders them as text:
' title, parameters, formulas, text objects, then every table of the data source row by row.
' PrintToPrinter appends that text to Printer.txt in the printers' folder (the devices folder once
' the device stand-in has started), ExportToDisk writes it to
' the file named, and the viewer counts one page per 60 lines of it.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Private ReadOnly _tables As New List(Of DataTable)
        Private _name As String
        Private _isSubreport As Boolean
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Public ReadOnly Property Subreports As New Subreports
        Public ReadOnly Property Database As Database

        Public Const LinesPerPage As Integer = 60

        Public Sub New()
            Database = New Database(_tables)
        End Sub

        Friend Sub New(ByVal name As String)
            Me.New()
            _name = name
            _isSubreport = True
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(_name, Me.GetType().Name)
            End Get
        End Property

        Public ReadOnly Property IsSubreport As Boolean
            Get
                Return _isSubreport
            End Get
        End Property

        ''' <summary>
        ''' Keeps a DataSet's tables or one DataTable as the data source; Nothing clears it.
        ''' </summary>
        Public Sub SetDataSource(ByVal dataSource As Object)
            _tables.Clear()
            If TypeOf dataSource Is DataSet Then
                For Each table As DataTable In DirectCast(dataSource, DataSet).Tables
                    _tables.Add(table)
                Next
            ElseIf TypeOf dataSource Is DataTable Then
                _tables.Add(DirectCast(dataSource, DataTable))
            ElseIf dataSource IsNot Nothing Then
                Throw New ArgumentException("A data source is a DataSet or a DataTable.", "dataSource")
            End If
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            DataDefinition.ParameterFields(name).CurrentValue = value
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object, ByVal subreportName As String)
            Subreports(subreportName).SetParameterValue(name, value)
        End Sub

        ''' <summary>
        ''' Unloads the report: its data source is let go.
        ''' </summary>
        Public Sub Close()
            _tables.Clear()
        End Sub

        ''' <summary>
        ''' pageSettings and reformatReport are ignored and no printer is used: the text is appended
        ''' to a file. Crystal Reports instead sends the formatted report to the printer that
        ''' printerSettings names.
        ''' </summary>
        Public Sub PrintToPrinter(ByVal printerSettings As PrinterSettings, ByVal pageSettings As PageSettings, ByVal reformatReport As Boolean)
            Dim target = Path.Combine(PrinterFolder, "Printer.txt")
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            Dim header = String.Format("--- {0:yyyy-MM-dd HH:mm:ss} printer '{1}'", Date.Now, If(printerSettings Is Nothing, "", printerSettings.PrinterName))
            File.AppendAllText(target, header & Environment.NewLine & Render())
        End Sub

        ''' <summary>
        ''' formatType is ignored and the file always gets the plain rendered text. Crystal Reports
        ''' writes the report in the chosen format, such as a PDF document for PortableDocFormat.
        ''' </summary>
        Public Sub ExportToDisk(ByVal formatType As CrystalDecisions.Shared.ExportFormatType, ByVal fileName As String)
            Dim folder = Path.GetDirectoryName(Path.GetFullPath(fileName))
            Directory.CreateDirectory(folder)
            File.WriteAllText(fileName, Render())
        End Sub

        ''' <summary>
        ''' The report as text, as it is printed and exported.
        ''' </summary>
        Public Function Render() As String
            Dim text As New StringBuilder
            RenderTo(text, "")
            Return text.ToString()
        End Function

        ''' <summary>
        ''' The number of pages of the rendered text: one a LinesPerPage lines, at least one.
        ''' </summary>
        Public Function PageCount() As Integer
            Dim lines = Render().Split(New String() {Environment.NewLine}, StringSplitOptions.None).Length - 1
            Return Math.Max(1, (lines + LinesPerPage - 1) \ LinesPerPage)
        End Function

        Private Sub RenderTo(ByVal text As StringBuilder, ByVal indent As String)
            Dim title = SummaryInfo.ReportTitle
            If String.IsNullOrEmpty(title) AndAlso TypeOf Me Is ReportClass Then title = DirectCast(Me, ReportClass).ResourceName
            text.AppendLine(indent & "== " & Name & If(String.IsNullOrEmpty(title), "", ": " & title))
            For Each parameter As ParameterFieldDefinition In DataDefinition.ParameterFields
                If parameter.CurrentValue IsNot Nothing Then text.AppendLine(indent & "Parameter " & parameter.Name & " = " & Format(parameter.CurrentValue))
            Next
            For Each formula As FormulaFieldDefinition In DataDefinition.FormulaFields
                text.AppendLine(indent & "Formula " & formula.Name & " = " & formula.Text)
            Next
            For Each item In ReportDefinition.AllObjects
                Dim textObject = TryCast(item, TextObject)
                If textObject Is Nothing OrElse (item.Section IsNot Nothing AndAlso item.Section.SectionFormat.EnableSuppress) Then Continue For
                text.AppendLine(indent & textObject.Name & ": " & textObject.Text)
            Next
            For Each table In _tables
                text.AppendLine(indent & "Table " & table.TableName & " (" & table.Rows.Count & " rows)")
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim cells As New List(Of String)
                    For Each column As DataColumn In table.Columns
                        cells.Add(column.ColumnName & "=" & Format(row(column)))
                    Next
                    text.AppendLine(indent & "  " & String.Join(" | ", cells.ToArray()))
                Next
            Next
            For Each subreport As ReportDocument In Subreports
                subreport.RenderTo(text, indent & "    ")
            Next
        End Sub

        Private Shared Function Format(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If TypeOf value Is Byte() Then Return "<" & DirectCast(value, Byte()).Length & " bytes>"
            If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return value.ToString()
        End Function

        ''' <summary>
        ''' The folder the printers write to: the program's folder unless the device layer names
        ''' another when it starts.
        ''' </summary>
        Public Shared Property PrinterFolder As String = AppDomain.CurrentDomain.BaseDirectory
    End Class

    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
    End Class

    Public Class Database
        ''' <summary>
        ''' In this stub Tables holds the DataTables of the data source itself. In Crystal Reports,
        ''' Database.Tables holds the report's Table objects, which carry their own logon and
        ''' location settings.
        ''' </summary>
        Public ReadOnly Property Tables As ICollection

        Friend Sub New(ByVal tables As List(Of DataTable))
            Me.Tables = tables
        End Sub
    End Class

    ''' <summary>
    ''' A report's layout: its sections and the objects in them, made on first use.
    ''' </summary>
    Public Class ReportDefinition
        Friend ReadOnly AllObjects As New List(Of ReportObject)
        Public ReadOnly Property Sections As New Sections
        Public ReadOnly Property ReportObjects As ReportObjects

        Public Sub New()
            ReportObjects = New ReportObjects(Me, Nothing)
            Sections.Definition = Me
        End Sub
    End Class

    Public Class Sections
        Implements IEnumerable

        Private ReadOnly _items As New List(Of Section)
        Friend Definition As ReportDefinition

        ''' <summary>
        ''' The section at a position, made with the ones before it when past the known ones.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Section
            Get
                While _items.Count <= index
                    _items.Add(New Section(Definition, "Section" & (_items.Count + 1)))
                End While
                Return _items(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Section
            Get
                For Each section In _items
                    If String.Equals(section.Name, name, StringComparison.OrdinalIgnoreCase) Then Return section
                Next
                _items.Add(New Section(Definition, name))
                Return _items(_items.Count - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Section
        Public ReadOnly Property Name As String
        Public ReadOnly Property ReportObjects As ReportObjects
        Public ReadOnly Property SectionFormat As New SectionFormat

        Friend Sub New(ByVal definition As ReportDefinition, ByVal name As String)
            Me.Name = name
            ReportObjects = New ReportObjects(definition, Me)
        End Sub
    End Class

    Public Class SectionFormat
        ''' <summary>
        ''' A suppressed section's objects are left out of the rendered text.
        ''' </summary>
        Public Property EnableSuppress As Boolean
    End Class

    ''' <summary>
    ''' The objects of a report (or of one of its sections), found by name across the whole
    ''' report and made as text objects on first use.
    ''' </summary>
    Public Class ReportObjects
        Implements IEnumerable

        Private ReadOnly _definition As ReportDefinition
        Private ReadOnly _section As Section

        Friend Sub New(ByVal definition As ReportDefinition, ByVal section As Section)
            _definition = definition
            _section = section
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As ReportObject
            Get
                For Each reportObject In _definition.AllObjects
                    If String.Equals(reportObject.Name, name, StringComparison.OrdinalIgnoreCase) Then Return reportObject
                Next
                Dim created As New TextObject(name, _section)
                _definition.AllObjects.Add(created)
                Return created
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _definition.AllObjects.FindAll(Function(o) _section Is Nothing OrElse o.Section Is _section).GetEnumerator()
        End Function
    End Class

    Public Class ReportObject
        Public ReadOnly Property Name As String
        Public ReadOnly Property Section As Section

        Friend Sub New(ByVal name As String, ByVal section As Section)
            Me.Name = name
            Me.Section = section
        End Sub
    End Class

    Public Class TextObject
        Inherits ReportObject

        Public Property Text As String = ""
        Public Property Font As Font

        Friend Sub New(ByVal name As String, ByVal section As Section)
            MyBase.New(name, section)
        End Sub

        Public Sub ApplyFont(ByVal font As Font)
            Me.Font = font
        End Sub
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New NamedItems(Of ParameterFieldDefinition)("Parameter")
        Public ReadOnly Property FormulaFields As New NamedItems(Of FormulaFieldDefinition)("Formula")
    End Class

    Public MustInherit Class FieldDefinition
        Public Property Name As String
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition

        Public Property Text As String = ""
    End Class

    Public Class ParameterFieldDefinition
        Inherits FieldDefinition
        Implements CrystalDecisions.Shared.IParameterField

        Public Property CurrentValue As Object

        Public ReadOnly Property ParameterFieldName As String Implements CrystalDecisions.Shared.IParameterField.Name
            Get
                Return Name
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Fields found by name or position and made on first use (a position past the known ones
    ''' makes the ones before it, named prefix1, prefix2 ...).
    ''' </summary>
    Public Class NamedItems(Of T As {FieldDefinition, New})
        Implements IEnumerable

        Private ReadOnly _items As New List(Of T)
        Private ReadOnly _prefix As String

        Friend Sub New(ByVal prefix As String)
            _prefix = prefix
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As T
            Get
                Dim found = _items.Find(Function(i) String.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then
                    found = New T With {.Name = name}
                    _items.Add(found)
                End If
                Return found
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                While _items.Count <= index
                    _items.Add(New T With {.Name = _prefix & (_items.Count + 1)})
                End While
                Return _items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class Subreports
        Implements IEnumerable

        Private ReadOnly _items As New List(Of ReportDocument)

        ''' <summary>
        ''' The subreport of that name, made on first use.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As ReportDocument
            Get
                Dim found = _items.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then
                    found = New ReportDocument(name)
                    _items.Add(found)
                End If
                Return found
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

End Namespace

Namespace CrystalDecisions.ReportSource

    Public Interface ICachedReport
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
    End Interface

    Public Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromMinutes(10)
    End Class

End Namespace

Namespace CrystalDecisions.Shared

    ''' <summary>
    ''' Only PortableDocFormat is declared in this stub, while the ExportFormatType of Crystal
    ''' Reports also lists other formats such as Word and Excel.
    ''' </summary>
    Public Enum ExportFormatType
        PortableDocFormat
    End Enum

    Public Class ExportOptions
    End Class

    Public Interface IParameterField
        ReadOnly Property Name As String
    End Interface

    Public Class RequestContext
    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    ''' <summary>
    ''' A viewer that is never shown: it pages the rendered text of its report.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits Component

        Private _currentPage As Integer = 1
        Public Property ReportSource As Object

        Public Sub ShowLastPage()
            Dim report = TryCast(ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
            _currentPage = If(report Is Nothing, 1, report.PageCount())
        End Sub

        Public Function GetCurrentPageNumber() As Integer
            Return _currentPage
        End Function
    End Class

End Namespace
