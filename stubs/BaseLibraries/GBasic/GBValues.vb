' Stand-in for the maker's GBasic library: the value wrappers (GBString, GBDate, GBDouble,
' GBBoolean, GBInteger) that the records of every data library hold their fields in.
Imports System.Globalization

Namespace GBasic

    Public Class GBString
        Public Property Value As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As String)
            Me.Value = If(value, "")
        End Sub

        Public Sub SQLToVB(ByVal value As Object)
            Me.Value = If(value Is Nothing OrElse IsDBNull(value), "", CStr(value))
        End Sub

        ''' <summary>
        ''' The text for a report formula: quotes doubled.
        ''' </summary>
        Public Function VBtoCR() As String
            Return Value.Replace("""", """""")
        End Function

        Public Function VBtoSQL() As String
            Return "'" & Value.Replace("'", "''") & "'"
        End Function

        Public Function VBtoSQLEgal() As String
            Return "=" & VBtoSQL()
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    Public Class GBBoolean
        Public Property Value As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Boolean)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function
    End Class

    Public Class GBInteger
        Public Property Value As Short

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Short)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class GBDouble
        Public Property Value As Decimal

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Decimal)
            Me.Value = value
        End Sub

        Public Sub SQLToVB(ByVal value As Object)
            Me.Value = If(value Is Nothing OrElse IsDBNull(value), 0D, CDec(value))
        End Sub

        Public Function DoubleIsNull() As Boolean
            Return Value = 0D
        End Function

        Public Overrides Function ToString() As String
            Return Value.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>
    ''' A date that may be null: the null date is Date.MinValue.
    ''' </summary>
    Public Class GBDate
        Public Property Value As Date

        Public Sub New()
        End Sub

        Public Sub New(ByVal value As Date)
            Me.Value = value
        End Sub

        Public Function DateIsNull() As Boolean
            Return Value.Date = Date.MinValue
        End Function

        Public Function DateTimeIsNull() As Boolean
            Return Value = Date.MinValue
        End Function

        Public Sub SetDateNull()
            Value = Date.MinValue
        End Sub

        Public Sub SetDateTimeNull()
            Value = Date.MinValue
        End Sub

        Public Function IsToday() As Boolean
            Return Value.Date = Date.Today
        End Function

        Public Function IsInfTo(ByVal other As Date) As Boolean
            Return Value < other
        End Function

        Public Function IsInfTo(ByVal other As GBDate) As Boolean
            Return Value < other.Value
        End Function

        Public Function IsSupTo(ByVal other As Date) As Boolean
            Return Value > other
        End Function

        Public Function IsSupTo(ByVal other As GBDate) As Boolean
            Return Value > other.Value
        End Function

        Public Function IsEgalTo(ByVal other As GBDate) As Boolean
            Return other IsNot Nothing AndAlso Value = other.Value
        End Function

        Public Function StartOfDay() As Date
            Return Value.Date
        End Function

        Public Function EndOfDay() As Date
            Return Value.Date.AddDays(1).AddSeconds(-1)
        End Function

        Public Function DateFormatString() As String
            Return Value.ToString("d", CultureInfo.CurrentCulture)
        End Function

        Public Function DateTimeFormatString() As String
            Return Value.ToString("g", CultureInfo.CurrentCulture)
        End Function

        Public Function FormatString() As String
            Return Value.ToString("g", CultureInfo.CurrentCulture)
        End Function

        Public Function DateVBtoSQL(Optional ByVal baseType As Object = Nothing) As String
            Return "#" & Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "#"
        End Function

        Public Function DateTimeVBtoSQL(Optional ByVal baseType As Object = Nothing) As String
            Return "#" & Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
        End Function

        ''' <summary>
        ''' The current date and time in the database's sortable form.
        ''' </summary>
        Public Function DateTimeFormatStringDB() As String
            Return Date.Now.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The date in the database's reversed form, yyyyMMdd (used in file names).
        ''' </summary>
        Public Function DateFormatStringRevDB() As String
            Return Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A date written in the database's reversed form; the null date when the text is none.
        ''' </summary>
        Public Shared Function ParseStringRevDB(ByVal text As String) As Date
            Dim result As Date
            If Date.TryParseExact(text, {"yyyyMMdd", "yyyyMMddHHmmss", "yyyyMMddHHmmssfff"}, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
            Return Date.MinValue
        End Function

        Public Overrides Function ToString() As String
            Return Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
