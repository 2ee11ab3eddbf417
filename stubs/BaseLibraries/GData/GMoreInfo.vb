' Stand-in for the maker's GData library: more-infos (the attributes a sale, a payment or a
' customer may carry), with their value formats and checks, and the info lists their values come
' from. A value is kept as text: dates "yyyyMMdd" (with "HHmmss" for date-times), numbers in the
' invariant culture, Booleans "1" or "0".
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GMoreInfo
        Inherits GDataRecord

        Public Enum EMIValidationStatus
            Valid = 0
            ErrorOnCast = 1
            ErrorStringLenghtGreaterThanMaxLen = 2
            ErrorStringLenghtSmallerThanMinLen = 3
            ErrorValueGreaterThanMaxVal = 4
            ErrorValueSmallerThanMinVal = 5
            ValueNotInList = 6
            ValueNotMatchingRegExp = 7
        End Enum

        Private Const DateFormat As String = "yyyyMMdd"
        Private Const DateTimeFormat As String = "yyyyMMddHHmmss"

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public MIType As EMoreInfoType
        Public ProcessType As EMoreInfoProcess
        Public DefaultValue As New GBString
        Public MinValue As New GBString
        Public MaxValue As New GBString
        Public MinLength As Integer
        Public MaxLength As Integer
        Public RegExp As New GBString
        Public Format As New GBString
        Public FreeEdit As New GBBoolean
        Public InfoSys As New GBBoolean
        Public MultiLine As New GBBoolean
        Public InfoList_CompanyCode As New GBString
        Public InfoListCode As New GBString

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

#Region "Values"

        Public Shared Function GetStringValue(ByVal value As Date, ByVal type As EMoreInfoType) As String
            Return value.ToString(If(type = EMoreInfoType.DATETIME, DateTimeFormat, DateFormat), CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetStringValue(ByVal value As Integer) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetStringValue(ByVal value As Long) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetStringValue(ByVal value As ULong) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function GetStringValue(ByVal value As Boolean) As String
            Return If(value, "1", "0")
        End Function

        Public Shared Function GetStringValue(ByVal value As String) As String
            Return If(value, "")
        End Function

        Public Shared Function GetValue(ByVal text As String, ByRef value As Integer) As Boolean
            Return Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        End Function

        Public Shared Function GetValue(ByVal text As String, ByRef value As Long) As Boolean
            Return Long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        End Function

        Public Shared Function GetValue(ByVal text As String, ByRef value As ULong) As Boolean
            Return ULong.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        End Function

        Public Shared Function GetValue(ByVal text As String, ByRef value As Boolean) As Boolean
            Select Case If(text, "").Trim().ToLowerInvariant()
                Case "1", "true"
                    value = True
                Case "0", "false"
                    value = False
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Public Shared Function GetValue(ByVal text As String, ByVal type As EMoreInfoType, ByRef value As Date) As Boolean
            Return Date.TryParseExact(text, New String() {DateTimeFormat, DateFormat}, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
        End Function

        ''' <summary>
        ''' The smallest value a type can hold, as text.
        ''' </summary>
        Public Shared Function GetSupportedMinValue(ByVal type As EMoreInfoType) As String
            Select Case type
                Case EMoreInfoType.INTEGER
                    Return GetStringValue(Integer.MinValue)
                Case EMoreInfoType.Int64
                    Return GetStringValue(Long.MinValue)
                Case EMoreInfoType.UInt64
                    Return "0"
                Case EMoreInfoType.DATE_, EMoreInfoType.DATETIME
                    Return GetStringValue(New Date(1900, 1, 1), type)
                Case Else
                    Return ""
            End Select
        End Function

        Public Shared Function GetSupportedMaxValue(ByVal type As EMoreInfoType) As String
            Select Case type
                Case EMoreInfoType.INTEGER
                    Return GetStringValue(Integer.MaxValue)
                Case EMoreInfoType.Int64
                    Return GetStringValue(Long.MaxValue)
                Case EMoreInfoType.UInt64
                    Return GetStringValue(ULong.MaxValue)
                Case EMoreInfoType.DATE_, EMoreInfoType.DATETIME
                    Return GetStringValue(New Date(9999, 12, 31, 23, 59, 59), type)
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Checks a value (as text) against the more-info's type, length, bounds, pattern and list.
        ''' </summary>
        Public Function IsValidStringValue(ByVal text As String) As EMIValidationStatus
            text = If(text, "")
            Select Case MIType
                Case EMoreInfoType.INTEGER, EMoreInfoType.Int64, EMoreInfoType.UInt64
                    Dim value As Decimal
                    If Not Decimal.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Return EMIValidationStatus.ErrorOnCast
                    Dim bound As Decimal
                    If Decimal.TryParse(MinValue.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, bound) AndAlso value < bound Then Return EMIValidationStatus.ErrorValueSmallerThanMinVal
                    If Decimal.TryParse(MaxValue.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, bound) AndAlso value > bound Then Return EMIValidationStatus.ErrorValueGreaterThanMaxVal
                Case EMoreInfoType.DATE_, EMoreInfoType.DATETIME
                    Dim value, bound As Date
                    If Not GetValue(text, MIType, value) Then Return EMIValidationStatus.ErrorOnCast
                    If GetValue(MinValue.Value, MIType, bound) AndAlso value < bound Then Return EMIValidationStatus.ErrorValueSmallerThanMinVal
                    If GetValue(MaxValue.Value, MIType, bound) AndAlso value > bound Then Return EMIValidationStatus.ErrorValueGreaterThanMaxVal
                Case EMoreInfoType.BOOLEAN
                    Dim value As Boolean
                    If Not GetValue(text, value) Then Return EMIValidationStatus.ErrorOnCast
                Case EMoreInfoType.InfoList
                    Dim item As New GInfoListItem
                    If Not item.FindBy("CompanyCode", InfoList_CompanyCode, "InfoList_Code", InfoListCode, "Code", text) Then Return EMIValidationStatus.ValueNotInList
                Case Else
                    If MaxLength > 0 AndAlso text.Length > MaxLength Then Return EMIValidationStatus.ErrorStringLenghtGreaterThanMaxLen
                    If text.Length < MinLength Then Return EMIValidationStatus.ErrorStringLenghtSmallerThanMinLen
            End Select
            If RegExp.Value <> "" AndAlso Not Regex.IsMatch(text, RegExp.Value) Then Return EMIValidationStatus.ValueNotMatchingRegExp
            Return EMIValidationStatus.Valid
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A list of values (its items are GInfoListItem rows).
    ''' </summary>
    Public Class GInfoList
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

        Public Function FindFirstInfoListItem(ByRef item As GInfoListItem) As Boolean
            If item Is Nothing Then item = New GInfoListItem
            Return item.FindFirstBy("CompanyCode", CompanyCode, "InfoList_Code", Code)
        End Function

        Public Function FindNextInfoListItem(ByRef item As GInfoListItem) As Boolean
            Return item IsNot Nothing AndAlso item.FindNextBy()
        End Function
    End Class

    Public Class GInfoListItem
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public InfoList_Code As New GBString
        Public Code As New GBString
        Public Label As New GBString
    End Class

    Partial Public Class GGData

        Public Function FindMoreInfo(ByVal companyCode As Object, ByVal code As Object, ByRef moreInfo As GMoreInfo) As Boolean
            If moreInfo Is Nothing Then moreInfo = New GMoreInfo
            Return moreInfo.Find(companyCode, code)
        End Function

        Public Function FindAllMoreInfo(ByVal companyCode As Object, ByRef moreInfos As List(Of GMoreInfo)) As Boolean
            moreInfos = New GMoreInfo().AllBy(Of GMoreInfo)("CompanyCode", companyCode)
            Return moreInfos.Count > 0 OrElse GDataRecord.NotFound("MoreInfo " & GDataRecord.Txt(companyCode))
        End Function

        Public Function FindInfoList(ByVal companyCode As Object, ByVal code As Object, ByRef infoList As GInfoList) As Boolean
            If infoList Is Nothing Then infoList = New GInfoList
            Return infoList.FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function FindInfoListItem(ByVal companyCode As Object, ByVal infoListCode As Object, ByVal code As Object, ByRef item As GInfoListItem) As Boolean
            If item Is Nothing Then item = New GInfoListItem
            Return item.FindBy("CompanyCode", companyCode, "InfoList_Code", infoListCode, "Code", code)
        End Function

        Public Function FindInfoListItems(ByVal companyCode As Object, ByVal infoListCode As Object, ByRef items As List(Of GInfoListItem)) As Boolean
            Dim infoList As New GInfoList
            If Not FindInfoList(companyCode, infoListCode, infoList) Then Return False
            items = infoList.AllBy(Of GInfoListItem)("CompanyCode", companyCode, "InfoList_Code", infoListCode)
            Return True
        End Function

        Public Function FindFirstInfoListItem(ByVal infoList As GInfoList, ByRef item As GInfoListItem) As Boolean
            Return infoList.FindFirstInfoListItem(item)
        End Function

        Public Function FindNextInfoListItem(ByRef item As GInfoListItem) As Boolean
            Return item IsNot Nothing AndAlso item.FindNextBy()
        End Function

    End Class

End Namespace
