' Stand-in for the maker's GSale library: SQL on the sale journal. The journal is a store of
' tables, not a database: a query runs in SQLite (Mono.Data.Sqlite) on an in-memory copy of the
' journal's tables that it names, and its rows come back as they are, for a DAO.Recordset.
Imports System.Data
Imports System.Text.RegularExpressions
Imports GBasic
Imports Mono.Data.Sqlite

Namespace GSale

    Partial Public Class GGSale

        ''' <summary>
        ''' The rows of the query. Its SQL is Access's: "&amp;" joins texts, where SQLite writes "||";
        ''' that is the only change made, and only outside the quoted texts.
        ''' </summary>
        Private Shared Function Query(ByVal sql As String) As DataTable
            Dim result As New DataTable
            Using connection As New SqliteConnection("Data Source=:memory:")
                connection.Open()
                Dim store = GStore.Get("GSale")
                SyncLock store.SyncRoot
                    For Each table As DataTable In store.Data.Tables
                        If Regex.IsMatch(sql, "\b" & table.TableName & "\b", RegexOptions.IgnoreCase) Then Copy(table, connection)
                    Next
                End SyncLock
                Using command As New SqliteCommand(Regex.Replace(sql, "'[^']*'|&", Function(m) If(m.Value = "&", "||", m.Value)), connection),
                      reader = command.ExecuteReader()
                    For i = 0 To reader.FieldCount - 1
                        result.Columns.Add(reader.GetName(i), GetType(Object))
                    Next
                    Dim values(reader.FieldCount - 1) As Object
                    While reader.Read()
                        reader.GetValues(values)
                        result.Rows.Add(values)
                    End While
                End Using
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Copies a table of the journal. The store keeps every value as text; the columns of the
        ''' record's numeric fields are NUMERIC, so that SQLite reads their texts as numbers.
        ''' </summary>
        Private Shared Sub Copy(ByVal table As DataTable, ByVal connection As SqliteConnection)
            Dim record = GetType(GGSale).Assembly.GetType("GSale.G" & table.TableName)
            Dim columns As New List(Of String)
            For Each column As DataColumn In table.Columns
                Dim field = If(record Is Nothing, Nothing, record.GetField(column.ColumnName))
                Dim type = If(field Is Nothing, GetType(String), field.FieldType)
                Dim number = type Is GetType(GBDouble) OrElse type Is GetType(GBInteger) OrElse (type.IsPrimitive AndAlso type IsNot GetType(Boolean))
                columns.Add("""" & column.ColumnName & """ " & If(number, "NUMERIC", "TEXT"))
            Next
            Using command As New SqliteCommand("CREATE TABLE """ & table.TableName & """ (" & String.Join(", ", columns) & ")", connection)
                command.ExecuteNonQuery()
                command.CommandText = "INSERT INTO """ & table.TableName & """ VALUES (" & String.Join(", ", Enumerable.Range(0, columns.Count).Select(Function(i) "@p" & i)) & ")"
                For i = 0 To columns.Count - 1
                    command.Parameters.Add(New SqliteParameter("@p" & i))
                Next
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    For i = 0 To columns.Count - 1
                        command.Parameters(i).Value = row(i)
                    Next
                    command.ExecuteNonQuery()
                Next
            End Using
        End Sub

    End Class

End Namespace
