' Stand-in for the maker's GBasic library: the ids the host sees for records. An id is the record's
' key parts joined by ";" (company code, code, and the validity unit where there is one); a
' parent-child id (a linked product, a payment type with its currency) joins the parent's and the
' child's ids with ">". Also the rounding and comparison helpers of GGBasic, and the machine's
' lock key and dongle.
Imports System.Drawing
Imports System.Globalization
Imports System.IO

Namespace GBasic

    Partial Public Class GGBasic
        Private Const PartSeparator As String = ";"
        Private Const ChildSeparator As String = ">"

        ''' <summary>
        ''' FormatId(code), (companyCode, code), (companyCode, code, unit), (parentCompany, parentCode,
        ''' childCompany, childCode) or (parentCompany, parentCode, parentUnit, childCompany, childCode,
        ''' childUnit). The id of nothing (every part empty) is empty.
        ''' </summary>
        Public Shared Function FormatId(ByVal ParamArray parts() As Object) As String
            Select Case parts.Length
                Case 4
                    Return FormatId(parts(0), parts(1)) & ChildSeparator & FormatId(parts(2), parts(3))
                Case 6
                    Return FormatId(parts(0), parts(1), parts(2)) & ChildSeparator & FormatId(parts(3), parts(4), parts(5))
                Case Else
                    Dim texts(parts.Length - 1) As String
                    For i = 0 To parts.Length - 1
                        texts(i) = If(parts(i) Is Nothing, "", parts(i).ToString())
                    Next
                    If Array.TrueForAll(texts, Function(t) t = "") Then Return ""
                    Return String.Join(PartSeparator, texts)
            End Select
        End Function

        Private Shared Function Part(ByVal id As String, ByVal index As Integer) As String
            Dim parts = If(id, "").Split(New String() {PartSeparator}, StringSplitOptions.None)
            If parts.Length = 1 Then Return If(index = 1, parts(0), "")
            If index < parts.Length Then Return parts(index)
            Return ""
        End Function

        Private Shared Function Parent(ByVal id As String) As String
            Dim cut = If(id, "").IndexOf(ChildSeparator, StringComparison.Ordinal)
            Return If(cut < 0, If(id, ""), id.Substring(0, cut))
        End Function

        Private Shared Function Child(ByVal id As String) As String
            Dim cut = If(id, "").IndexOf(ChildSeparator, StringComparison.Ordinal)
            Return If(cut < 0, If(id, ""), id.Substring(cut + ChildSeparator.Length))
        End Function

        Private Shared Function Unit(ByVal id As String) As Short
            Dim value As Short
            Short.TryParse(Part(id, 2), NumberStyles.Integer, CultureInfo.InvariantCulture, value)
            Return value
        End Function

        ''' <summary>
        ''' The code of an id (of the child's part for a parent-child id).
        ''' </summary>
        Public Shared Function GetCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Child(id), 1))
        End Function

        Public Shared Function GetCompanyCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Child(id), 0))
        End Function

        Public Shared Function GetValidityUnitFromId(ByVal id As String) As Short
            Return Unit(Child(id))
        End Function

        Public Shared Function IsParentChildId(ByVal id As String) As Boolean
            Return If(id, "").Contains(ChildSeparator)
        End Function

        Public Shared Function GetParentCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Parent(id), 1))
        End Function

        Public Shared Function GetParentCompanyCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Parent(id), 0))
        End Function

        Public Shared Function GetParentValidityUnitFromId(ByVal id As String) As Short
            Return Unit(Parent(id))
        End Function

        Public Shared Function GetChildCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Child(id), 1))
        End Function

        Public Shared Function GetChildCompanyCodeFromId(ByVal id As String) As GBString
            Return New GBString(Part(Child(id), 0))
        End Function

        Public Shared Function GetGCodeAndCompanyFromId(ByVal id As String) As GCodeAndCompany
            Return New GCodeAndCompany(GetCodeFromId(id).Value, GetCompanyCodeFromId(id).Value)
        End Function

        ''' <summary>
        ''' Rounds half away from zero to the given number of decimals.
        ''' </summary>
        Public Function RoundDoubleWithPrecisionSym(ByVal value As Decimal, ByVal precision As Integer, ByVal mode As GDeclaration.ERoundDoubleMode) As Decimal
            Return Math.Round(value, Math.Max(0, precision), MidpointRounding.AwayFromZero)
        End Function

        Public Function RoundDoubleWithPrecisionSym_Decimal(ByVal value As Decimal, ByVal precision As Integer) As Decimal
            Return RoundDoubleWithPrecisionSym(value, precision, GDeclaration.ERoundDoubleMode.Rounding)
        End Function

        ''' <summary>
        ''' Equal to within a thousandth of the smallest currency unit.
        ''' </summary>
        Public Function IsDoubleEQ(ByVal a As Decimal, ByVal b As Decimal) As Boolean
            Return Math.Abs(a - b) < 0.00001D
        End Function

        Public Function IsDoubleNE(ByVal a As Decimal, ByVal b As Decimal) As Boolean
            Return Not IsDoubleEQ(a, b)
        End Function

        ''' <summary>
        ''' A text for a report formula: quotes doubled.
        ''' </summary>
        Public Function VBtoCR2(ByVal text As String) As String
            Return If(text, "").Replace("""", """""")
        End Function

        ''' <summary>
        ''' The machine's lock key, from the settings ([Settings] LockKey); False when there is none.
        ''' </summary>
        Public Function LockKey(ByRef key As GBString) As Boolean
            If key Is Nothing Then key = New GBString
            key.Value = GetLockKey()
            Return key.Value <> ""
        End Function

        Public Function GetLockKey() As String
            Return Setting("Settings", "LockKey", "")
        End Function

        Public Shared Function GetExePath() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
        End Function

        Public Sub SetNoMsgBoxForError()
            ' Errors are never shown in a message box here: there is no screen.
        End Sub

        Public Function CopyFile(ByVal source As String, ByVal target As String, ByVal overwrite As Boolean) As Boolean
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                File.Copy(source, target, overwrite)
                Return True
            Catch ex As Exception
                [Error].InitWithException(ex, "GGBasic", "CopyFile", source)
                Return False
            End Try
        End Function

        Public Function ImageToBytes(ByVal image As Image) As Byte()
            If image Is Nothing Then Return Nothing
            Using stream As New MemoryStream
                image.Save(stream, Imaging.ImageFormat.Png)
                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' The protection dongle. No dongle is present here: every check refuses.
        ''' </summary>
        Public ReadOnly Property Dongle As GDongle = New GDongle
    End Class

    Public Class GDongle
        ''' <summary>
        ''' Always False: there is no dongle on this machine, and no key is made for one.
        ''' </summary>
        Public Function CheckDongle(ByVal companyCode As Short, ByVal showMessage As Boolean) As Boolean
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString("Dongle not found", GDeclaration.EErrorLevel.error, "GDongle", "CheckDongle", CStr(companyCode))
            Return False
        End Function
    End Class

    Public Class GCodeAndCompany
        Public Code As String = ""
        Public CompanyCode As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal code As String, ByVal companyCode As String)
            Me.Code = code
            Me.CompanyCode = companyCode
        End Sub
    End Class

    Public Class GCollectionGCodeAndCompany
        Inherits Collections.Generic.List(Of GCodeAndCompany)
    End Class

    ''' <summary>
    ''' A ticket code with its usage (validity unit), usable as a dictionary key.
    ''' </summary>
    Public Class GTicketCodeUsage
        Public Code As String = ""
        Public CompanyCode As String = ""
        Public Usage As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A ticket of the cash desk's company ([Settings] CompanyCode).
        ''' </summary>
        Public Sub New(ByVal usage As String, ByVal code As String)
            Me.Usage = usage
            Me.Code = code
            CompanyCode = New GBGlobal().GB.Setting("Settings", "CompanyCode", "")
        End Sub

        Public Sub New(ByVal companyCode As String, ByVal code As String, ByVal usage As Object)
            Me.CompanyCode = companyCode
            Me.Code = code
            Me.Usage = CStr(usage)
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other = TryCast(obj, GTicketCodeUsage)
            Return other IsNot Nothing AndAlso other.Code = Code AndAlso other.CompanyCode = CompanyCode AndAlso other.Usage = Usage
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (CompanyCode & ";" & Code & ";" & Usage).GetHashCode()
        End Function
    End Class

    Public Class GItem
        Public Code As String = ""
        Public Suffix As String = ""
    End Class

    Public Class GItemList
        Inherits Collections.Generic.List(Of GItem)
    End Class

    Public Class GCollectionInteger
        Inherits Collections.Generic.List(Of Integer)
    End Class

    Public Class GCompanyCodeLabel
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Label As String = ""
    End Class

    Public Class GCompanyCodeLabelCollection
        Inherits Collections.Generic.List(Of GCompanyCodeLabel)
    End Class

    ''' <summary>
    ''' A collection of items found by their key.
    ''' </summary>
    Public Class GGenericCollection(Of T)
        Private ReadOnly _items As New Collections.Generic.Dictionary(Of String, T)

        Public Sub Add(ByVal item As T, ByVal key As String)
            _items(key) = item
        End Sub

        Public Function FindItem(ByVal key As String) As T
            Dim item As T = Nothing
            _items.TryGetValue(key, item)
            Return item
        End Function

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
    End Class

    Public Class GKeyboardKey
        Public Label As String = ""
        Public UnicodeKey As Char

        ''' <summary>
        ''' The key of a keyboard shortcut text ("F5", "A"); Nothing when the text names no key.
        ''' </summary>
        Public Shared Function GetKeyboardKeyFromKey(ByVal key As String) As GKeyboardKey
            If String.IsNullOrEmpty(key) Then Return Nothing
            Return New GKeyboardKey With {.Label = key, .UnicodeKey = key(0)}
        End Function
    End Class

End Namespace
