' Turns stored extra-information definitions (GMoreInfo) into typed attribute-type views: each
' information type gets its own view class, filled with limits, defaults and list entries. Each
' view is then tagged with restriction flags drawn from the caller's arguments and the definition
' itself. A separate builder handles the performance type, whose list comes from the period types
' of a season calendar within a date range. SetNewDefaultValue later updates a view built here,
' matching list entries by the same company/code id format the builders use. The remaining helpers
' assemble error text from the global error state, create unopened database connections from
' global settings, and prepare Crystal Reports text.
Imports System.Collections.Generic
Imports GData
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports GBasic

Imports Skidata.Services
Imports Skidata.Internationalization
Imports GCashDeskService.StockFeature

Partial Friend Module HelperModule

#Region "Constantes"
    'Generic informations
#End Region

    'Dans la classe : ManageCustomerService
#Region "create Attribute Type View"
    ''' <summary>
    ''' Picks a view class from moreInfo.MIType and fills it, then adds the shared Id, label and
    ''' restriction flags. An MIType with no matching case, PERFORMANCE for instance, returns
    ''' Nothing. Restrictions are OR-ed onto whatever flags the new view already holds, so the three
    ''' flag steps below can run in any order.
    ''' </summary>
    Friend Function GetAttributeTypeViewFrom(ByVal login As Skidata.CashDeskServices.LoginView, ByVal moreInfo As GMoreInfo, ByVal isMandatory As Boolean, ByVal ForAll As Boolean) As AttributeTypeView

        Dim b_attributeTypeView As AttributeTypeView = Nothing

        Select Case moreInfo.MIType

            Case GDeclaration.EMoreInfoType.PICTURE
                Dim picture As New PictureAttributeTypeView()

                picture.PicturePath = GGlobal.GetPathTempPhoto

                b_attributeTypeView = picture
            Case GDeclaration.EMoreInfoType.INTEGER
                Dim integer_ As New NumericAttributeTypeView()

                Dim min As Integer
                ' A configured minimum that cannot be read as an Integer falls back to the lowest
                ' value the type supports, so MinValue is always filled from one source or the
                ' other.
                If Not GMoreInfo.GetValue(moreInfo.MinValue.Value, min) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMinValue(moreInfo.MIType), min)
                End If
                integer_.MinValue = min

                Dim max As Integer
                If Not GMoreInfo.GetValue(moreInfo.MaxValue.Value, max) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMaxValue(moreInfo.MIType), max)
                End If
                integer_.MaxValue = max

                Dim def As Integer
                ' A default is copied only when it parses; otherwise the view keeps the default it
                ' was constructed with.
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, def) Then
                    integer_.DefaultValue = def
                End If

                integer_.NumericType = NumericAttributeTypeEnum.INTEGER

                b_attributeTypeView = integer_
            Case GDeclaration.EMoreInfoType.TIME
                Dim time As New NumericAttributeTypeView()

                ' TIME limits are read as Long but reported with NumericType INTEGER, like plain
                ' integers.
                Dim min As Long
                If Not GMoreInfo.GetValue(moreInfo.MinValue.Value, min) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMinValue(moreInfo.MIType), min)
                End If
                time.MinValue = min

                Dim max As Long
                If Not GMoreInfo.GetValue(moreInfo.MaxValue.Value, max) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMaxValue(moreInfo.MIType), max)
                End If
                time.MaxValue = max

                Dim def As Long
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, def) Then
                    time.DefaultValue = def
                End If

                time.NumericType = NumericAttributeTypeEnum.INTEGER

                b_attributeTypeView = time
            Case GDeclaration.EMoreInfoType.SERIAL_NUMBER
                Dim serial_number As New NumericAttributeTypeView()

                ' SERIAL_NUMBER uses UInt64 so that limits beyond the Long range still parse.
                Dim min As UInt64
                If Not GMoreInfo.GetValue(moreInfo.MinValue.Value, min) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMinValue(moreInfo.MIType), min)
                End If
                serial_number.MinValue = min

                Dim max As UInt64
                If Not GMoreInfo.GetValue(moreInfo.MaxValue.Value, max) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMaxValue(moreInfo.MIType), max)
                End If
                serial_number.MaxValue = max

                Dim def As UInt64
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, def) Then
                    serial_number.DefaultValue = def
                End If

                serial_number.NumericType = NumericAttributeTypeEnum.INTEGER

                b_attributeTypeView = serial_number
            Case GDeclaration.EMoreInfoType.LIST
                Dim list As New ListAttributeTypeView()

                'List
                Dim infoList As New GInfoList
                ' List entries are filled only when the info list is found; otherwise list.List
                ' keeps its constructed value.
                If (GGlobal.MyGData.FindInfoList(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, infoList)) Then

                    ' Keys are label followed by id, so entries come out sorted by label and two
                    ' entries with the same label still get distinct keys. For example, two
                    ' "Child" items with different ids get keys "Child" plus each id. Adding the
                    ' same label and id twice makes Add throw.
                    Dim tmpList As New SortedList(Of String, ListItemView)

                    Dim infoListItem As New GInfoListItem
                    ' FindFirstInfoListItem and FindNextInfoListItem refill the same infoListItem
                    ' object and return False once the list is exhausted.
                    Dim svres As Boolean = infoList.FindFirstInfoListItem(infoListItem)

                    While (svres)

                        Dim inforItem As New ListItemView

                        inforItem.Id = GBasic.GGBasic.FormatId(infoListItem.CompanyCode, infoListItem.Code)
                        inforItem.StringRepresentation = GGlobal.MyGData.GetLabel(infoListItem)

                        tmpList.Add(inforItem.StringRepresentation & inforItem.Id, inforItem)

                        ' The default is compared against the raw item code, not the formatted id.
                        ' If several items share that code, the last one read wins.
                        If moreInfo.DefaultValue.Value = infoListItem.Code.Value Then
                            list.DefaultValue = inforItem
                        End If

                        svres = infoList.FindNextInfoListItem(infoListItem)

                    End While
                    ' With an upper bound of Count - 1, an empty list gives a zero-length array
                    ' rather than Nothing.
                    Dim arrayInforItem(tmpList.Count - 1) As ListItemView

                    tmpList.Values.CopyTo(arrayInforItem, 0)

                    list.List = arrayInforItem
                End If

                'ValueOutsideList
                list.ValueOutsideListAuthorized = moreInfo.FreeEdit.Value
                ' FreeEdit decides whether a value outside the list is allowed. The outside-value
                ' view exists only when it is allowed, and SetNewDefaultValue relies on this.
                list.ValueOutsideList = Nothing

                If (moreInfo.FreeEdit.Value) Then

                    list.ValueOutsideList = New StringAttributeTypeView
                    list.ValueOutsideList.MaxLength = moreInfo.MaxLength
                    list.ValueOutsideList.MinLength = moreInfo.MinLength
                    list.ValueOutsideList.DefaultValue = moreInfo.DefaultValue.Value

                End If

                b_attributeTypeView = list
            Case GDeclaration.EMoreInfoType.STRING
                Dim string_ As StringAttributeTypeView = Nothing

                ' Precedence runs multiline first, then format, then regular expression, then
                ' plain string. A definition with both a format and a pattern therefore gets only
                ' the format.
                If moreInfo.MultiLine.Value Then
                    string_ = New MultilineStringAttributeTypeView()
                ElseIf Not String.IsNullOrEmpty(moreInfo.Format.Value) Then
                    string_ = New FormatedStringAttributeTypeView()
                    CType(string_, FormatedStringAttributeTypeView).Format = (moreInfo.Format.Value)
                ElseIf Not String.IsNullOrEmpty(moreInfo.RegExp.Value) Then
                    string_ = New RegularStringAttributeTypeView()
                    If Not String.IsNullOrEmpty(moreInfo.RegExp.Value) Then
                        Try
                            ' An invalid pattern makes the Regex constructor throw. The view is
                            ' still returned, but with Expression set to Nothing.
                            CType(string_, RegularStringAttributeTypeView).Expression = New System.Text.RegularExpressions.Regex(moreInfo.RegExp.Value)
                        Catch ex As Exception
                            CType(string_, RegularStringAttributeTypeView).Expression = Nothing
                        End Try
                    End If
                Else
                    string_ = New StringAttributeTypeView()
                End If
                If string_ IsNot Nothing Then
                    string_.DefaultValue = (moreInfo.DefaultValue.Value)
                    string_.MaxLength = (moreInfo.MaxLength)
                    string_.MinLength = (moreInfo.MinLength)
                    b_attributeTypeView = string_
                End If
            Case GDeclaration.EMoreInfoType.DATE_
                Dim date_ As New DateAttributeTypeView()
                date_.DateType = DateAttributeTypeEnum.DATE

                Dim min As Date
                If Not GMoreInfo.GetValue(moreInfo.MinValue.Value, moreInfo.MIType, min) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMinValue(moreInfo.MIType), moreInfo.MIType, min)
                End If
                ' The time of day is dropped, so limits and default are whole dates.
                date_.MinValue = (New DateTime(min.Year, min.Month, min.Day))

                Dim max As Date
                If Not GMoreInfo.GetValue(moreInfo.MaxValue.Value, moreInfo.MIType, max) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMaxValue(moreInfo.MIType), moreInfo.MIType, max)
                End If
                date_.MaxValue = (New DateTime(max.Year, max.Month, max.Day))

                Dim def As Date
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, moreInfo.MIType, def) Then
                    date_.DefaultValue = New DateTime(def.Year, def.Month, def.Day)
                End If

                b_attributeTypeView = date_
            Case GDeclaration.EMoreInfoType.DATETIME
                Dim dateTime_ As New DateAttributeTypeView()
                dateTime_.DateType = DateAttributeTypeEnum.DATETIME

                Dim min As Date
                If Not GMoreInfo.GetValue(moreInfo.MinValue.Value, moreInfo.MIType, min) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMinValue(moreInfo.MIType), moreInfo.MIType, min)
                End If
                ' Limits are rebuilt from date parts down to the second, which drops any
                ' fractional seconds.
                dateTime_.MinValue = (New DateTime(min.Year, min.Month, min.Day, min.Hour, min.Minute, min.Second))

                Dim max As Date
                If Not GMoreInfo.GetValue(moreInfo.MaxValue.Value, moreInfo.MIType, max) Then
                    GMoreInfo.GetValue(GMoreInfo.GetSupportedMaxValue(moreInfo.MIType), moreInfo.MIType, max)
                End If
                dateTime_.MaxValue = (New DateTime(max.Year, max.Month, max.Day, max.Hour, max.Minute, max.Second))

                Dim def As Date
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, moreInfo.MIType, def) Then
                    dateTime_.DefaultValue = New DateTime(def.Year, def.Month, def.Day, def.Hour, def.Minute, def.Second)
                End If

                b_attributeTypeView = dateTime_
            Case GDeclaration.EMoreInfoType.BOOLEAN
                Dim bool As New BooleanAttributeTypeView()

                Dim def As Boolean
                If GMoreInfo.GetValue(moreInfo.DefaultValue.Value, def) Then
                    bool.DefaultValue = def
                End If

                b_attributeTypeView = bool
        End Select

        ' These steps are shared by every type, and run only when a case above produced a view.
        If b_attributeTypeView IsNot Nothing Then
            b_attributeTypeView.Id = GGBasic.FormatId(moreInfo.CompanyCode, moreInfo.Code)
            b_attributeTypeView.StringRepresentation = GGlobal.MyGData.GetLabel(moreInfo)

            ' When ForAll is False, the attribute is limited to cashier access.
            If Not ForAll Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.CASHIER_ACCESS_ONLY
            End If

            ' Any process type other than ENone makes the value read-only.
            If (moreInfo.ProcessType <> GDeclaration.EMoreInfoProcess.ENone) Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.READ_ONLY
            End If

            If (isMandatory) Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.MANDATORY
            End If

        End If

        Return b_attributeTypeView

    End Function
    ''' <summary>
    ''' Handles only the PERFORMANCE type and returns Nothing for any other. If the season calendar
    ''' is missing, the view is returned with its List left as constructed. If the calendar exists
    ''' but no period types match startDate to endDate, List becomes an empty array. The default is
    ''' the period type that FindBestPeriodType picks for the same range, matched by formatted id.
    ''' </summary>
    Friend Function GetAttributeTypeViewPerformanceFrom(ByVal login As Skidata.CashDeskServices.LoginView, ByVal moreInfo As GMoreInfo, ByVal startDate As GBasic.GBDate, ByVal endDate As GBasic.GBDate, ByVal isMandatory As Boolean, ByVal ForAll As Boolean) As AttributeTypeView

        Dim b_attributeTypeView As AttributeTypeView = Nothing

        If moreInfo.MIType = GDeclaration.EMoreInfoType.PERFORMANCE Then
            Dim list As New PerformanceAttributeTypeView()
            Dim calendar = New GData.GCalendar
            If GGlobal.MyGData.FindCalendar(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, GData.GDeclaration.ECalendarType.SEASON, calendar) Then
                Dim tmpList As New SortedList(Of String, ListItemView)
                Dim periodTypeList = New List(Of GData.GPeriodType)
                If GGlobal.MyGData.FindPeriodTypeList(moreInfo.InfoList_CompanyCode, calendar.Code, startDate, endDate, periodTypeList) Then
                    Dim defaultid As String = Nothing
                    Dim bestPeriodType = New GData.GPeriodType
                    ' defaultid stays Nothing when no best period type is found, and the check
                    ' inside the loop then leaves DefaultValue unset.
                    If GGlobal.MyGData.FindBestPeriodType(moreInfo.InfoList_CompanyCode, calendar.Code, startDate, endDate, bestPeriodType) Then
                        defaultid = GBasic.GGBasic.FormatId(bestPeriodType.CompanyCode, bestPeriodType.Code)
                    End If
                    For Each periodType As GPeriodType In periodTypeList
                        Dim listItem = New ListItemView()
                        listItem.Id = GBasic.GGBasic.FormatId(periodType.CompanyCode, periodType.Code)
                        listItem.StringRepresentation = GGlobal.MyGData.GetLabel(periodType)
                        ' The label-then-id key sorts period types by label, as in the info-list
                        ' case of GetAttributeTypeViewFrom.
                        tmpList.Add(listItem.StringRepresentation & listItem.Id, listItem)
                        If Not String.IsNullOrEmpty(defaultid) AndAlso listItem.Id = defaultid Then
                            list.DefaultValue = listItem
                        End If
                    Next
                End If
                ' This runs even when FindPeriodTypeList fails, so a found calendar always yields
                ' an array, which may be empty.
                Dim arrayinfotpl(tmpList.Count - 1) As ListItemView
                tmpList.Values.CopyTo(arrayinfotpl, 0)
                list.List = arrayinfotpl
            End If
            b_attributeTypeView = list
        End If

        ' The flags match those of GetAttributeTypeViewFrom, with a contingent flag added below.
        ' Their order makes no difference because each is OR-ed in.
        If b_attributeTypeView IsNot Nothing Then
            b_attributeTypeView.Id = GGBasic.FormatId(moreInfo.CompanyCode, moreInfo.Code)
            b_attributeTypeView.StringRepresentation = GGlobal.MyGData.GetLabel(moreInfo)
            If (moreInfo.ProcessType <> GDeclaration.EMoreInfoProcess.ENone) Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.READ_ONLY
            End If

            If (isMandatory) Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.MANDATORY
            End If

            If Not ForAll Then
                b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.CASHIER_ACCESS_ONLY
            End If

            ' When contingents are enabled, only the presence of the definition's code as a key in
            ' MICals matters; its presence marks the value as coming from a contingent.
            If StockHelper.IsContingentEnabled AndAlso StockHelper.MICals IsNot Nothing Then
                Dim micode As String = String.Empty
                If StockHelper.MICals.TryGetValue(moreInfo.Code.Value, micode) Then
                    b_attributeTypeView.AttributeValueRestrictions = b_attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.FROM_CONTINGENT
                End If
            End If

        End If

        Return b_attributeTypeView

    End Function
#End Region

#Region "Object Pad Attributes"
    ''' <summary>
    ''' Only B2CUSER produces a view. NONE and any other value return Nothing.
    ''' </summary>
    Friend Function GetObjectPadAttributeTypeViewFrom(ByVal login As Skidata.CashDeskServices.LoginView, ByVal objectPadType As ObjectPadAttributeTypeEnum, ByVal defaultValueId As String) As ObjectPadAttributeTypeView

        Dim b_attributeTypeView As ObjectPadAttributeTypeView = Nothing

        Select Case objectPadType
            Case ObjectPadAttributeTypeEnum.NONE
                b_attributeTypeView = Nothing
            Case ObjectPadAttributeTypeEnum.B2CUSER
                ' A B2C customer pad is always mandatory and carries the yellow restriction.
                Dim restrictions As AttributeValueRestrictionsEnum = AttributeValueRestrictionsEnum.YELLOW_RESTRICTION Or AttributeValueRestrictionsEnum.MANDATORY
                Dim defaultValue As ListItemView = Nothing
                ' defaultValueId is looked up as a customer id. When no customer is found, the
                ' view is created without a default.
                Dim customer As Skidata.CashDeskServices.B2CCustomerView = Skidata.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, defaultValueId)
                If Not IsNothing(customer) Then
                    defaultValue = New ListItemView(customer.Id, customer.StringRepresentation)
                End If
                b_attributeTypeView = New ObjectPadAttributeTypeView(cB2CCustomerAttributeType, FindMessage(LocalizationEnum.B2CCustomer), defaultValue, restrictions, ObjectPadAttributeTypeEnum.B2CUSER)
        End Select

        Return b_attributeTypeView
    End Function
#End Region

    'Dans la classe : ManageSaleService
#Region "set default value"
    ''' <summary>
    ''' Set the new default value of the attributetype
    ''' </summary>
    Friend Function SetNewDefaultValue(ByVal MICompanyCode As GBasic.GBString, ByVal MICode As GBasic.GBString, ByVal newInfo As GBasic.GBString, ByRef attributeType As AttributeTypeView) As Object
        'INFO : the newInfo is code
        If String.IsNullOrEmpty(newInfo.Value) Then
            ' An empty code leaves the view untouched and reports that no default was set.
            Return Nothing
        End If

        ' The multiline, formatted and regular-expression string views derive from
        ' StringAttributeTypeView, so this test covers them too. For all these scalar views the
        ' raw code string is stored as the default, with no parsing.
        If TypeOf (attributeType) Is StringAttributeTypeView OrElse
            TypeOf (attributeType) Is PictureAttributeTypeView OrElse
            TypeOf (attributeType) Is NumericAttributeTypeView OrElse
            TypeOf (attributeType) Is DateAttributeTypeView OrElse
            TypeOf (attributeType) Is BooleanAttributeTypeView Then

            attributeType.DefaultValue = newInfo.Value
            Return newInfo.Value

        ElseIf TypeOf (attributeType) Is ListAttributeTypeView OrElse TypeOf (attributeType) Is PerformanceAttributeTypeView Then

            Dim values() As ListItemView = Nothing

            ' Both tests run in turn and each overwrites values. A view matching neither leaves
            ' values as Nothing, and the item loop is skipped.
            If TypeOf (attributeType) Is PerformanceAttributeTypeView Then
                values = CType(attributeType, PerformanceAttributeTypeView).List
            End If
            If TypeOf (attributeType) Is ListAttributeTypeView Then
                values = CType(attributeType, ListAttributeTypeView).List
            End If

            If values IsNot Nothing AndAlso values.Length > 0 Then

                'find the list item view in the list
                For Each value As ListItemView In values
                    ' Ids are rebuilt with the same FormatId call used when the items were
                    ' created. An item therefore matches only if its company code equals
                    ' MICompanyCode and its code equals newInfo.
                    If (value.Id = GBasic.GGBasic.FormatId(MICompanyCode, newInfo)) Then
                        attributeType.DefaultValue = value
                        Return value
                    End If
                Next
            End If
            'the newValue is not in the list
            If TypeOf (attributeType) Is ListAttributeTypeView Then
                ' A code not found in the list is kept as free text only when outside values are
                ' allowed. GetAttributeTypeViewFrom creates ValueOutsideList whenever it sets this
                ' flag.
                If CType(attributeType, ListAttributeTypeView).ValueOutsideListAuthorized Then
                    CType(attributeType, ListAttributeTypeView).ValueOutsideList.DefaultValue = newInfo.Value
                    Return newInfo.Value
                End If
            End If
        End If

        ' Reached for performance views and for list views without free edit when no item matched.
        ' In both cases the default is left unchanged.
        Return Nothing
    End Function
#End Region

    'Dans la classe : ServiceManagerBase

#Region "Utils"
    ''' <summary>
    ''' Generic string to describe an error
    ''' </summary>
    Friend Function GetExceptionString() As String
        ' Returns the short form: the message plus any extra info, without class, method, domain
        ' or code.
        Return GetExceptionString(False)
    End Function
    ''' <summary>
    ''' Reads the last error held in GGlobal.MyGBasic.Error. For example, message "M" with Info "I"
    ''' gives "M I". With details, a new line follows with "(Class - Method - &lt;Domain label&gt; d
    ''' - &lt;Code label&gt; c)", the labels coming from FindMessage.
    ''' </summary>
    Friend Function GetExceptionString(ByVal withAllDetails As Boolean) As String
        Dim exceptionString As String = String.Empty

        With GGlobal.MyGBasic.Error
            exceptionString = .message.Message
            If Not String.IsNullOrEmpty(.Info) Then
                exceptionString &= " " & .Info
            End If
            If (withAllDetails) Then
                exceptionString &= vbNewLine & "("
                exceptionString &= .Class & " - "
                exceptionString &= .Method & " - "
                exceptionString &= FindMessage(LocalizationEnum.Domain) & " " & .message.Domain.ToString & " - "
                exceptionString &= FindMessage(LocalizationEnum.Code) & " " & .message.Code.ToString & ")"
            End If
        End With
        Return exceptionString

    End Function

    '''<summary>
    ''' Return a database connection
    ''' </summary>
    Friend Function GetDatabaseConnectionString() As OleDbConnection
        ' Returns a new, unopened Jet OLE DB connection, which the caller must open and dispose.
        ' The database path and system database are wrapped in double quotes so that paths
        ' containing spaces or semicolons stay one value.
        GetDatabaseConnectionString = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & GGlobal.MyGSale.DBPath & """;" & _
                                                          "User Id=" & GGlobal.MyGBasic.UserName & ";Password=" & GGlobal.MyGBasic.Password & ";" & _
                                                          "Jet OLEDB:System database=""" & GGlobal.MyGBasic.SystemDB & """;")

    End Function
    '''<summary>
    ''' Return a report database connection
    ''' </summary>
    Friend Function GetReportDatabaseConnectionString() As OdbcConnection
        ' Returns an unopened ODBC connection to the report DSN, using the same user name and
        ' password as the other connections.
        Return New OdbcConnection("DSN=" & GGlobal.MyGReport.DSN & _
                                                         ";UID=" & GGlobal.MyGBasic.UserName & ";PWD=" & GGlobal.MyGBasic.Password)

    End Function
    '''<summary>
    ''' Return a CRM database connection
    ''' </summary>
    Friend Function GetCRMDatabaseConnectionString() As OdbcConnection
        ' Same as the report connection, but for the DSN held by GGlobal.MyGClient.
        Return New OdbcConnection("DSN=" & GGlobal.MyGClient.DSN & _
                                                         ";UID=" & GGlobal.MyGBasic.UserName & ";PWD=" & GGlobal.MyGBasic.Password)

    End Function
    ''' <summary>
    ''' Format the formula text to be used in a crystal report formula
    ''' </summary>
    ''' <param name="formulaText">text to format</param>
    Friend Function FormatReportFormulas(ByVal formulaText As String) As String

        ' Put simple quote around formula text
        Return "'" & Replace(formulaText, "'", "''") & "'"

    End Function
    ''' <summary>
    ''' Replace filter and value default message by specific report filters message
    ''' </summary>
    ''' <param name="report">report to be update</param>
    Friend Sub FilterHeaderLabel(ByVal report As ReportDocument)

        ' The report must contain a subreport named "FilterHeader" with text objects "Filter" and
        ' "Value". If a name is missing, the lookup fails and nothing further is set.
        CType(report.Subreports("FilterHeader").ReportDefinition.ReportObjects("Filter"), TextObject).Text = GGlobal.MyGMessage.FindMessage(GDeclaration.EDomain.TEXT, GDeclaration.ETextCode.STR_FILTERS_BY)
        CType(report.Subreports("FilterHeader").ReportDefinition.ReportObjects("Value"), TextObject).Text = GGlobal.MyGMessage.FindMessage(GDeclaration.EDomain.TEXT, GDeclaration.ETextCode.STR_VALUE_BY)

    End Sub
    ''' <summary>
    ''' Get the adminUserName message
    ''' </summary>
    Friend Function GetAdminUserName() As String
        ' Produces the localized admin label followed by the fixed suffix " (ADMIN)".
        Return FindMessage(LocalizationEnum.AdminUserName) & " (" & "ADMIN" & ")"
    End Function

#End Region

End Module
