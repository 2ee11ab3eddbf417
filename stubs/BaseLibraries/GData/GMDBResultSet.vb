' Stand-in for the maker's GData library: queries the callers write in SQL against the
' reference data, answered from the store "GData": SELECT columns FROM tables (each with an
' alias; a table "Period" is the record table "GPeriod") WHERE conditions joined by AND, each
' comparing columns and literals ('text', numbers, #dates#) with =, <>, <, <=, >, >=. A column is
' compared as its record field's type (enums by number, dates as dates).
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports GBasic

Namespace GData

    Public Class GMDBColumn
        Public Value As Object

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' The rows a query found, read one after the other.
    ''' </summary>
    Public Class GMDBResultSet
        Private ReadOnly _rows As List(Of Dictionary(Of String, Object))
        Private _index As Integer

        Friend Sub New(ByVal rows As List(Of Dictionary(Of String, Object)))
            _rows = rows
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return _index >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property rdoColumns(ByVal name As String) As GMDBColumn
            Get
                Dim value As Object = Nothing
                _rows(_index).TryGetValue(name, value)
                Return New GMDBColumn(value)
            End Get
        End Property

        Public Sub MoveNext()
            _index += 1
        End Sub

        Public Sub Close()
            _index = _rows.Count
        End Sub
    End Class

    Partial Public Class GGData

        Private Class SqlSource
            Public Table As DataTable
            Public Alias_ As String
            Public RecordType As Type
        End Class

        ''' <summary>
        ''' Runs a query on the store; False, with the error set, when it cannot be read.
        ''' </summary>
        Public Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As GMDBResultSet) As Boolean
            Try
                Dim query = Regex.Match(sql, "^\s*SELECT\s+(?<cols>.+?)\s+FROM\s+(?<from>.+?)(\s+WHERE\s+(?<where>.+?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If Not query.Success Then Throw New ArgumentException("Query not understood")
                Dim sources As New List(Of SqlSource)
                For Each part In query.Groups("from").Value.Split(","c)
                    Dim words = Regex.Split(part.Trim(), "\s+(?:AS\s+)?", RegexOptions.IgnoreCase)
                    Dim table = GStore.Get("GData").Data.Tables(words(0))
                    If table Is Nothing Then table = GStore.Get("GData").Data.Tables("G" & words(0))
                    If table Is Nothing Then table = New DataTable(words(0))
                    sources.Add(New SqlSource With {.Table = table, .Alias_ = words(words.Length - 1),
                                                    .RecordType = GetType(GGData).Assembly.GetType("GData." & table.TableName)})
                Next
                Dim conditions = If(query.Groups("where").Success, Regex.Split(query.Groups("where").Value, "\s+AND\s+", RegexOptions.IgnoreCase), New String() {})
                Dim columns = query.Groups("cols").Value.Split(","c).Select(Function(c) c.Trim()).ToArray()
                Dim rows As New List(Of Dictionary(Of String, Object))
                Join(sources, 0, New DataRow(sources.Count - 1) {}, conditions, columns, rows)
                result = New GMDBResultSet(rows)
                Return True
            Catch ex As Exception
                GB.Error.InitWithException(ex, "GGData", "ExecuteQueryWithResultNoNbr", sql)
                Return False
            End Try
        End Function

        Private Shared Sub Join(ByVal sources As List(Of SqlSource), ByVal level As Integer, ByVal current As DataRow(), ByVal conditions As String(),
                                ByVal columns As String(), ByVal rows As List(Of Dictionary(Of String, Object)))
            If level = sources.Count Then
                For Each condition In conditions
                    Dim parts = Regex.Match(condition.Trim(), "^(?<l>.+?)\s*(?<op><>|>=|<=|=|<|>)\s*(?<r>.+)$")
                    If Not parts.Success Then Throw New ArgumentException("Condition not understood: " & condition)
                    Dim order = Compare(Operand(parts.Groups("l").Value, sources, current), Operand(parts.Groups("r").Value, sources, current))
                    Dim ok As Boolean
                    Select Case parts.Groups("op").Value
                        Case "=" : ok = order = 0
                        Case "<>" : ok = order <> 0
                        Case "<" : ok = order < 0
                        Case "<=" : ok = order <= 0
                        Case ">" : ok = order > 0
                        Case Else : ok = order >= 0
                    End Select
                    If Not ok Then Return
                Next
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each column In columns
                    row(column.Substring(column.IndexOf("."c) + 1)) = Operand(column, sources, current)
                Next
                rows.Add(row)
                Return
            End If
            For Each row As DataRow In sources(level).Table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                current(level) = row
                Join(sources, level + 1, current, conditions, columns, rows)
            Next
        End Sub

        ''' <summary>
        ''' The value of a literal, or of a column of the current rows as its field's type.
        ''' </summary>
        Private Shared Function Operand(ByVal text As String, ByVal sources As List(Of SqlSource), ByVal current As DataRow()) As Object
            text = text.Trim()
            If text.StartsWith("'") Then Return text.Substring(1, text.Length - 2).Replace("''", "'")
            If text.StartsWith("#") Then Return Date.Parse(text.Trim("#"c), CultureInfo.InvariantCulture)
            Dim number As Decimal
            If Decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, number) Then Return number
            Dim dot = text.IndexOf("."c)
            Dim column = text.Substring(dot + 1)
            For i = 0 To sources.Count - 1
                If dot >= 0 AndAlso Not sources(i).Alias_.Equals(text.Substring(0, dot), StringComparison.OrdinalIgnoreCase) Then Continue For
                If Not sources(i).Table.Columns.Contains(column) Then Continue For
                Dim value = current(i)(column)
                Return Typed(sources(i).RecordType, column, If(IsDBNull(value), Nothing, CStr(value)))
            Next
            Throw New ArgumentException("Unknown column " & text)
        End Function

        Private Shared Function Typed(ByVal recordType As Type, ByVal column As String, ByVal text As String) As Object
            Dim field = If(recordType Is Nothing, Nothing, recordType.GetField(column, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase))
            If field Is Nothing Then Return text
            Dim type = field.FieldType
            If type.Namespace = "GBasic" AndAlso type.GetProperty("Value") IsNot Nothing Then type = type.GetProperty("Value").PropertyType
            Dim value = GStore.FromText(text, type)
            If type.IsEnum OrElse (type.IsPrimitive AndAlso type IsNot GetType(Boolean)) Then Return System.Convert.ToDecimal(value)
            Return value
        End Function

        Private Shared Function Compare(ByVal a As Object, ByVal b As Object) As Integer
            If TypeOf a Is Date OrElse TypeOf b Is Date Then Return Date.Compare(CDate(a), CDate(b))
            If TypeOf a Is Decimal OrElse TypeOf b Is Decimal Then
                Dim x, y As Decimal
                If Decimal.TryParse(GStore.ToText(a), NumberStyles.Number, CultureInfo.InvariantCulture, x) AndAlso
                   Decimal.TryParse(GStore.ToText(b), NumberStyles.Number, CultureInfo.InvariantCulture, y) Then Return Decimal.Compare(x, y)
            End If
            Return String.CompareOrdinal(If(GStore.ToText(a), ""), If(GStore.ToText(b), ""))
        End Function

    End Class

End Namespace
