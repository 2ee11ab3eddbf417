' Stand-in for the DAO library: a Recordset over the rows of a DataTable, as the sale journal's
' queries hand them out.
Imports System.Data

Namespace DAO

    Public Class Recordset
        Private ReadOnly _table As DataTable
        Private _position As Integer

        Public Sub New(ByVal table As DataTable)
            _table = table
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return _table Is Nothing OrElse _position >= _table.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' A field of the current row.
        ''' </summary>
        Public ReadOnly Property Fields(ByVal name As String) As Field
            Get
                Return New Field(_table.Rows(_position)(name))
            End Get
        End Property

        Public Sub MoveNext()
            _position += 1
        End Sub

        Public Sub Close()
            _position = Integer.MaxValue
        End Sub
    End Class

    Public Class Field
        Public ReadOnly Value As Object

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
