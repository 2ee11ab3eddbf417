' Stand-in for the maker's data access, shared by every data library of the stand-ins: GStore is
' one library's data, a System.Data.DataSet read from the plain XML file that the settings name
' under [Data] (one table a record class, one column a field, every value kept as text) and
' written back on commit; GRecord maps a record's public fields onto a row of its table.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Reflection

Namespace GBasic

    Public Class GStore
        Private Shared ReadOnly _stores As New Dictionary(Of String, GStore)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _name As String
        Private ReadOnly _fileName As String
        Private ReadOnly _data As DataSet
        Public ReadOnly SyncRoot As New Object

        Private Sub New(ByVal name As String, ByVal fileName As String)
            _name = name
            _fileName = fileName
            _data = New DataSet(name)
            If fileName <> "" AndAlso File.Exists(fileName) Then
                _data.ReadXml(fileName, XmlReadMode.InferSchema)
            End If
            _data.AcceptChanges()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property

        Public ReadOnly Property Data As DataSet
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Reads the library's data file again (at the library's Init): what an earlier run wrote is
        ''' what this one reads.
        ''' </summary>
        Public Shared Function Open(ByVal libraryName As String) As GStore
            Dim store As New GStore(libraryName, New GBGlobal().GB.SettingPath("Data", libraryName))
            SyncLock _stores
                _stores(libraryName) = store
            End SyncLock
            Return store
        End Function

        ''' <summary>
        ''' The library's store, opened on first use.
        ''' </summary>
        Public Shared Function [Get](ByVal libraryName As String) As GStore
            SyncLock _stores
                Dim store As GStore = Nothing
                If _stores.TryGetValue(libraryName, store) Then Return store
            End SyncLock
            Return Open(libraryName)
        End Function

        ''' <summary>
        ''' The table of a record class, made on first use; a missing column is added as text.
        ''' </summary>
        Public Function Table(ByVal tableName As String, ParamArray columns() As String) As DataTable
            SyncLock SyncRoot
                Dim result As DataTable = _data.Tables(tableName)
                If result Is Nothing Then result = _data.Tables.Add(tableName)
                For Each column In columns
                    If Not result.Columns.Contains(column) Then result.Columns.Add(column, GetType(String))
                Next
                Return result
            End SyncLock
        End Function

        ''' <summary>
        ''' Keeps what was written since the last commit and writes the data file.
        ''' </summary>
        Public Sub Commit()
            SyncLock SyncRoot
                _data.AcceptChanges()
                If _fileName <> "" Then
                    Directory.CreateDirectory(Path.GetDirectoryName(_fileName))
                    _data.WriteXml(_fileName)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes in the rows of data received from the head office: a row replaces the rows of its
        ''' table with the same key (the primary key its schema names); the file is written.
        ''' </summary>
        Public Sub Receive(ByVal received As DataSet)
            SyncLock SyncRoot
                For Each source As DataTable In received.Tables
                    Dim target = Table(source.TableName, (From c As DataColumn In source.Columns Select c.ColumnName).ToArray())
                    For Each row As DataRow In source.Rows
                        For Each old In target.Select().Where(Function(r) source.PrimaryKey.All(Function(k) r(k.ColumnName).Equals(row(k)))).ToList()
                            old.Delete()
                        Next
                        target.ImportRow(row)
                    Next
                Next
                Commit()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Drops what was written since the last commit.
        ''' </summary>
        Public Sub Rollback()
            SyncLock SyncRoot
                _data.RejectChanges()
            End SyncLock
        End Sub

        ''' <summary>
        ''' A value as the store keeps it: text, in the invariant culture.
        ''' </summary>
        Public Shared Function ToText(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            If TypeOf value Is GBString Then Return DirectCast(value, GBString).Value
            If TypeOf value Is GBDate Then Return ToText(DirectCast(value, GBDate).Value)
            If TypeOf value Is GBDouble Then Return ToText(DirectCast(value, GBDouble).Value)
            If TypeOf value Is GBBoolean Then Return ToText(DirectCast(value, GBBoolean).Value)
            If TypeOf value Is GBInteger Then Return ToText(DirectCast(value, GBInteger).Value)
            If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "true", "false")
            If TypeOf value Is Byte() Then Return Convert.ToBase64String(DirectCast(value, Byte()))
            If TypeOf value Is [Enum] Then Return value.ToString()
            If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            Return value.ToString()
        End Function

        ''' <summary>
        ''' A stored text as a value of the given type.
        ''' </summary>
        Public Shared Function FromText(ByVal text As String, ByVal type As Type) As Object
            If type Is GetType(String) Then Return If(text, "")
            If text Is Nothing OrElse text = "" Then
                If type Is GetType(Byte()) Then Return Nothing
                If type.IsValueType Then Return Activator.CreateInstance(type)
                Return Nothing
            End If
            If type.IsEnum Then
                Dim number As Long
                If Long.TryParse(text, number) Then Return [Enum].ToObject(type, number)
                Return [Enum].Parse(type, text, True)
            End If
            If type Is GetType(Date) Then Return Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.None)
            If type Is GetType(Boolean) Then Return text = "1" OrElse text.Equals("true", StringComparison.OrdinalIgnoreCase)
            If type Is GetType(Byte()) Then Return Convert.FromBase64String(text)
            Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' A record of a data library. Its public fields and properties of the GB wrapper types or of
    ''' plain value types are its columns; a derived class writes its finders with the Store helpers.
    ''' </summary>
    Public MustInherit Class GRecord
        Private _row As DataRow
        Private _cursor As List(Of DataRow)
        Private _cursorIndex As Integer

        ''' <summary>
        ''' The library whose store holds the record, e.g. "GData".
        ''' </summary>
        Protected MustOverride ReadOnly Property StoreName As String

        Protected Overridable ReadOnly Property TableName As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Protected ReadOnly Property DataStore As GStore
            Get
                Return GStore.Get(StoreName)
            End Get
        End Property

        ''' <summary>
        ''' True once the record was found or added.
        ''' </summary>
        Public ReadOnly Property IsStored As Boolean
            Get
                Return _row IsNot Nothing AndAlso _row.RowState <> DataRowState.Deleted AndAlso _row.RowState <> DataRowState.Detached
            End Get
        End Property

        Private Shared Function Members(ByVal type As Type) As List(Of MemberInfo)
            Dim result As New List(Of MemberInfo)
            For Each field In type.GetFields(BindingFlags.Public Or BindingFlags.Instance)
                If IsColumnType(field.FieldType) Then result.Add(field)
            Next
            For Each prop In type.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If prop.CanRead AndAlso prop.GetIndexParameters().Length = 0 AndAlso IsColumnType(prop.PropertyType) AndAlso
                   (prop.CanWrite OrElse IsWrapper(prop.PropertyType)) Then result.Add(prop)
            Next
            Return result
        End Function

        Private Shared Function IsColumnType(ByVal type As Type) As Boolean
            Return IsWrapper(type) OrElse type Is GetType(String) OrElse
                   type Is GetType(Byte()) OrElse type.IsPrimitive OrElse type.IsEnum OrElse
                   type Is GetType(Decimal) OrElse type Is GetType(Date)
        End Function

        Private Shared Function IsWrapper(ByVal type As Type) As Boolean
            Return type Is GetType(GBString) OrElse type Is GetType(GBDate) OrElse type Is GetType(GBDouble) OrElse
                   type Is GetType(GBBoolean) OrElse type Is GetType(GBInteger)
        End Function

        Private Shared Function MemberType(ByVal member As MemberInfo) As Type
            If TypeOf member Is FieldInfo Then Return DirectCast(member, FieldInfo).FieldType
            Return DirectCast(member, PropertyInfo).PropertyType
        End Function

        Private Function GetMember(ByVal member As MemberInfo) As Object
            If TypeOf member Is FieldInfo Then Return DirectCast(member, FieldInfo).GetValue(Me)
            Return DirectCast(member, PropertyInfo).GetValue(Me, Nothing)
        End Function

        Private Sub SetMember(ByVal member As MemberInfo, ByVal text As String)
            Dim type = MemberType(member)
            If IsWrapper(type) Then
                ' A new wrapper each time: callers may have handed this record's wrapper to another.
                Dim wrapper = GetMember(member)
                If wrapper Is Nothing OrElse TypeOf member Is FieldInfo OrElse DirectCast(member, PropertyInfo).CanWrite Then
                    wrapper = Activator.CreateInstance(type)
                    If TypeOf member Is FieldInfo Then DirectCast(member, FieldInfo).SetValue(Me, wrapper) Else DirectCast(member, PropertyInfo).SetValue(Me, wrapper, Nothing)
                End If
                Dim valueProperty = type.GetProperty("Value")
                valueProperty.SetValue(wrapper, GStore.FromText(text, valueProperty.PropertyType), Nothing)
            ElseIf TypeOf member Is FieldInfo Then
                DirectCast(member, FieldInfo).SetValue(Me, GStore.FromText(text, type))
            ElseIf DirectCast(member, PropertyInfo).CanWrite Then
                DirectCast(member, PropertyInfo).SetValue(Me, GStore.FromText(text, type), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Fills the record's fields from a row of its table.
        ''' </summary>
        Public Sub LoadFrom(ByVal row As DataRow)
            _row = row
            For Each member In Members(Me.GetType())
                If row.Table.Columns.Contains(member.Name) Then
                    Dim value = row(member.Name)
                    SetMember(member, If(IsDBNull(value), Nothing, CStr(value)))
                End If
            Next
        End Sub

        Private Sub SaveTo(ByVal row As DataRow)
            For Each member In Members(Me.GetType())
                Dim text = GStore.ToText(GetMember(member))
                row(member.Name) = If(text Is Nothing, CObj(DBNull.Value), text)
            Next
        End Sub

        Private Function OwnTable() As DataTable
            Dim names As New List(Of String)
            For Each member In Members(Me.GetType())
                names.Add(member.Name)
            Next
            Return DataStore.Table(TableName, names.ToArray())
        End Function

        ''' <summary>
        ''' The rows whose columns equal the given values, in the order of the table; criteria are
        ''' pairs of a column name and a value (a GB wrapper, text, number, date, enum).
        ''' </summary>
        Protected Function StoreRows(ParamArray criteria() As Object) As List(Of DataRow)
            Dim result As New List(Of DataRow)
            SyncLock DataStore.SyncRoot
                Dim table = OwnTable()
                For i = 0 To criteria.Length - 2 Step 2
                    If Not table.Columns.Contains(CStr(criteria(i))) Then table.Columns.Add(CStr(criteria(i)), GetType(String))
                Next
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim match = True
                    For i = 0 To criteria.Length - 2 Step 2
                        Dim wanted = GStore.ToText(criteria(i + 1))
                        Dim value = row(CStr(criteria(i)))
                        Dim actual = If(IsDBNull(value), Nothing, CStr(value))
                        If If(actual, "") <> If(wanted, "") Then
                            match = False
                            Exit For
                        End If
                    Next
                    If match Then result.Add(row)
                Next
            End SyncLock
            Return result
        End Function

        ''' <summary>
        ''' Loads the first matching row into the record; False, with GB.Error set, when none.
        ''' </summary>
        Protected Function StoreFind(ParamArray criteria() As Object) As Boolean
            Dim rows = StoreRows(criteria)
            If rows.Count = 0 Then Return NotFound(criteria)
            LoadFrom(rows(0))
            Return True
        End Function

        ''' <summary>
        ''' Loads the first matching row and keeps the others for StoreFindNext.
        ''' </summary>
        Protected Function StoreFindFirst(ParamArray criteria() As Object) As Boolean
            _cursor = StoreRows(criteria)
            _cursorIndex = 0
            Return StoreFindNext()
        End Function

        Protected Function StoreFindNext() As Boolean
            If _cursor Is Nothing OrElse _cursorIndex >= _cursor.Count Then
                _cursor = Nothing
                Return False
            End If
            LoadFrom(_cursor(_cursorIndex))
            _cursorIndex += 1
            Return True
        End Function

        ''' <summary>
        ''' Every matching row as a new record of type T.
        ''' </summary>
        Protected Function StoreFindAll(Of T As {GRecord, New})(ParamArray criteria() As Object) As List(Of T)
            Dim result As New List(Of T)
            For Each row In New T().StoreRows(criteria)
                Dim record As New T
                record.LoadFrom(row)
                result.Add(record)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Adds the record as a new row; the file is written when commit is True.
        ''' </summary>
        Protected Function StoreAdd(ByVal commit As Boolean) As Boolean
            SyncLock DataStore.SyncRoot
                Dim table = OwnTable()
                Dim row = table.NewRow()
                SaveTo(row)
                table.Rows.Add(row)
                _row = row
                If commit Then DataStore.Commit()
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Writes the record's fields back to the row it was found in or added as.
        ''' </summary>
        Protected Function StoreUpdate(ByVal commit As Boolean) As Boolean
            If Not IsStored Then Return NotFound(New Object() {})
            SyncLock DataStore.SyncRoot
                OwnTable()
                SaveTo(_row)
                If commit Then DataStore.Commit()
            End SyncLock
            Return True
        End Function

        Protected Function StoreDelete(ByVal commit As Boolean) As Boolean
            If Not IsStored Then Return NotFound(New Object() {})
            SyncLock DataStore.SyncRoot
                _row.Delete()
                _row = Nothing
                If commit Then DataStore.Commit()
            End SyncLock
            Return True
        End Function

        Private Function NotFound(ByVal criteria() As Object) As Boolean
            Dim info As New List(Of String)
            For i = 0 To criteria.Length - 2 Step 2
                info.Add(CStr(criteria(i)) & "=" & GStore.ToText(criteria(i + 1)))
            Next
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString(TableName & " not found", GDeclaration.EErrorLevel.error, TableName, "Find", String.Join(";", info.ToArray()))
            Return False
        End Function
    End Class

End Namespace
