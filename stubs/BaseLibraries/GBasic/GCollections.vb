' Stand-in for the maker's GBasic library: the keyed collections (GCollectionLong,
' GCollectionString) and the string helpers UnNullify, Truncate and the id helpers.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace GBasic

    Public Class GCollectionLong
        Private ReadOnly _items As New Dictionary(Of String, Long)

        Public Sub Add(ByVal value As Long, ByVal key As String)
            _items(key) = value
        End Sub

        ''' <summary>
        ''' The value kept under the key; 0 when there is none.
        ''' </summary>
        Public Function FindItem(ByVal key As String) As Long
            Dim value As Long
            _items.TryGetValue(key, value)
            Return value
        End Function

        Public Sub Remove(ByVal key As String)
            _items.Remove(key)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

    Public Class GCollectionString
        Implements IEnumerable(Of String)

        Private ReadOnly _keys As New List(Of String)
        Private ReadOnly _items As New Dictionary(Of String, String)

        Public Sub Add(ByVal value As String, Optional ByVal key As String = Nothing)
            If key Is Nothing Then key = "#" & _keys.Count
            If Not _items.ContainsKey(key) Then _keys.Add(key)
            _items(key) = value
        End Sub

        Public Function ExistItem(ByVal key As String) As Boolean
            Return _items.ContainsKey(key)
        End Function

        Public Sub Remove(ByVal key As String)
            If _items.Remove(key) Then _keys.Remove(key)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _keys.Count
            End Get
        End Property

        ''' <summary>
        ''' The item at a position, counted from 1 as in the VB6 collections.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As String
            Get
                Return _items(_keys(index - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of String) Implements IEnumerable(Of String).GetEnumerator
            Dim values As New List(Of String)
            For Each key In _keys
                values.Add(_items(key))
            Next
            Return values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Module StringExtensions
        ''' <summary>
        ''' "" for Nothing, else the text.
        ''' </summary>
        <Extension()>
        Public Function UnNullify(ByVal text As String) As String
            Return If(text, "")
        End Function

        ''' <summary>
        ''' The text cut to at most length characters.
        ''' </summary>
        <Extension()>
        Public Function Truncate(ByVal text As String, ByVal length As Integer) As String
            If text Is Nothing OrElse text.Length <= length Then Return text
            Return text.Substring(0, Math.Max(0, length))
        End Function
        ''' <summary>
        ''' The id of a code in the company: GGBasic.FormatId(companyCode, parts...). Files that import
        ''' GBasic reach GGBasic.FormatId through these as well, with any number of parts.
        ''' </summary>
        <Extension()>
        Public Function FormatId(ByVal companyCode As GBString, ByVal ParamArray parts() As Object) As String
            Return GGBasic.FormatId(New Object() {companyCode}.Concat(parts).ToArray())
        End Function

        <Extension()>
        Public Function FormatId(ByVal companyCode As String, ByVal ParamArray parts() As Object) As String
            Return GGBasic.FormatId(New Object() {companyCode}.Concat(parts).ToArray())
        End Function

        <Extension()>
        Public Function GetCompanyCodeFromId(ByVal id As String) As GBString
            Return GGBasic.GetCompanyCodeFromId(id)
        End Function

        <Extension()>
        Public Function GetCodeFromId(ByVal id As String) As GBString
            Return GGBasic.GetCodeFromId(id)
        End Function
    End Module

End Namespace
