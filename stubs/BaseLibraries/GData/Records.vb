' Stand-in for the maker's GData library: the base of its records (store "GData"), its
' collections, and the smaller records: customer and product types, validity units, taxes,
' groups, labels in other languages, calendars and periods, data presentations, action pads.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    ''' <summary>
    ''' A record of the store "GData", with the finders GGData and the other records use.
    ''' </summary>
    Public MustInherit Class GDataRecord
        Inherits GRecord

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return "GData"
            End Get
        End Property

        Friend Function FindBy(ParamArray criteria() As Object) As Boolean
            Return StoreFind(criteria)
        End Function

        Friend Function FindFirstBy(ParamArray criteria() As Object) As Boolean
            Return StoreFindFirst(criteria)
        End Function

        Friend Function FindNextBy() As Boolean
            Return StoreFindNext()
        End Function

        Friend Function AllBy(Of T As {GRecord, New})(ParamArray criteria() As Object) As List(Of T)
            Return StoreFindAll(Of T)(criteria)
        End Function

        ''' <summary>
        ''' Adds the record; written to the data file at once.
        ''' </summary>
        Public Function AddNew() As Boolean
            Return StoreAdd(True)
        End Function

        Public Function Update() As Boolean
            Return StoreUpdate(True)
        End Function

        Public Function Delete() As Boolean
            Return StoreDelete(True)
        End Function

        ''' <summary>
        ''' The first record of a list, copied into target; False, with the error set, when the
        ''' list is empty.
        ''' </summary>
        Friend Shared Function FirstInto(Of T As GDataRecord)(ByVal list As IEnumerable(Of T), ByRef target As T, ByVal what As String) As Boolean
            Dim first = list.FirstOrDefault()
            If first Is Nothing Then Return NotFound(what)
            target = first
            Return True
        End Function

        Friend Shared Function NotFound(ByVal what As String) As Boolean
            GGData.GB.Error.InitWithString(what & " not found", GBasic.GDeclaration.EErrorLevel.error, "GGData", "Find", what)
            Return False
        End Function

        Friend Shared Function Txt(ByVal value As Object) As String
            Return If(GStore.ToText(value), "")
        End Function

        ''' <summary>
        ''' True when date lies between start and stop; a null bound is open.
        ''' </summary>
        Friend Shared Function InRange(ByVal value As Date, ByVal start As GBDate, ByVal stop_ As GBDate) As Boolean
            Return (start.DateTimeIsNull() OrElse value >= start.Value) AndAlso (stop_.DateTimeIsNull() OrElse value <= stop_.Value)
        End Function
    End Class

    ''' <summary>
    ''' A collection of records, indexed from 1 as the callers expect, with a key per item.
    ''' </summary>
    Public Class GCollection(Of T)
        Implements IEnumerable(Of T)

        Private ReadOnly _items As New List(Of T)
        Private ReadOnly _keys As New Dictionary(Of String, T)

        ''' <summary>
        ''' Adds an item; a record is kept under its id (company;code, with the MinUnit of a ticket)
        ''' unless a key is given.
        ''' </summary>
        Public Sub Add(ByVal item As T, Optional ByVal key As String = Nothing)
            If key Is Nothing Then key = KeyOf(item)
            _items.Add(item)
            If key <> "" AndAlso Not _keys.ContainsKey(key) Then _keys(key) = item
        End Sub

        Friend Sub AddOnce(ByVal item As T)
            If Not _keys.ContainsKey(KeyOf(item)) Then Add(item)
        End Sub

        Private Shared Function KeyOf(ByVal item As T) As String
            If TypeOf item Is GTicket Then
                Dim ticket = DirectCast(CObj(item), GTicket)
                Return GGBasic.FormatId(ticket.CompanyCode, ticket.Code, ticket.MinUnit)
            End If
            If Not TypeOf item Is GDataRecord Then Return ""
            Return GGBasic.FormatId(GGData.MemberText(item, "CompanyCode"), GGData.MemberText(item, "Code"))
        End Function

        Public Function ExistItem(ByVal key As String) As Boolean
            Return _keys.ContainsKey(key)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return _items(index - 1)
            End Get
        End Property

        Public Sub Clear()
            _items.Clear()
            _keys.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class GCollectionGTicket
        Inherits GCollection(Of GTicket)
    End Class

    Public Class GCollectionGPriceGroup
        Inherits GCollection(Of GPriceGroup)
    End Class

    Public Class GCollectionGContractCustomer
        Inherits GCollection(Of GContractCustomer)
    End Class

    Public Class GCollectionGCustomerType
        Inherits GCollection(Of GCustomerType)
    End Class

    Public Class GCollectionGProductType
        Inherits GCollection(Of GProductType)
    End Class

    Public Class GCollectionGUnit
        Inherits GCollection(Of GUnit)
    End Class

    Public Class GCollectionGRTicketCode
        Inherits GCollection(Of GDevice.GRTicketCode)
    End Class

    ''' <summary>
    ''' A consumer category.
    ''' </summary>
    Public Class GCustomerType
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
    End Class

    ''' <summary>
    ''' A product category.
    ''' </summary>
    Public Class GProductType
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
    End Class

    ''' <summary>
    ''' A validity unit: NumberOfRefUnit RefUnits make one unit (e.g. 1 Day, 4 Hour, 1 Period).
    ''' </summary>
    Public Class GUnit
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public RefUnit As ERefUnit
        Public NumberOfRefUnit As New GBInteger
        Public SortOrder As Integer

        ''' <summary>
        ''' The label of a number of units: "3 Day".
        ''' </summary>
        Friend Function LabelFor(ByVal usage As Integer, ByVal label As String) As String
            Return usage.ToString(CultureInfo.InvariantCulture) & " " & label
        End Function

        ''' <summary>
        ''' The end of a validity of usage units starting at start; the null date for an open end.
        ''' </summary>
        Friend Shared Function StopDate(ByVal start As Date, ByVal refUnit As ERefUnit, ByVal count As Integer) As Date
            If count <= 0 Then Return Date.MinValue
            Select Case refUnit
                Case ERefUnit.Second
                    Return start.AddSeconds(count)
                Case ERefUnit.Minute
                    Return start.AddMinutes(count)
                Case ERefUnit.Hour
                    Return start.AddHours(count)
                Case ERefUnit.Week
                    Return start.Date.AddDays(7 * count).AddSeconds(-1)
                Case ERefUnit.Month
                    Return start.Date.AddMonths(count).AddSeconds(-1)
                Case ERefUnit.Year
                    Return start.Date.AddYears(count).AddSeconds(-1)
                Case ERefUnit.Period
                    Dim seasonEnd = New GDGlobal().GD.GDConfig.EndDate
                    Return If(seasonEnd.DateIsNull(), Date.MinValue, New GBDate(seasonEnd.Value).EndOfDay())
                Case Else
                    Return start.Date.AddDays(count).AddSeconds(-1)
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The duration of a ticket in a price group (relative validity).
    ''' </summary>
    Public Class GParamTicket
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public Ticket_MinUnit As Short
        Public Duration As Integer
        Public DurationUnit As ERefUnit
    End Class

    Public Class GTax
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public FiscalId As New GBString
    End Class

    ''' <summary>
    ''' The rate of a tax from a date on.
    ''' </summary>
    Public Class GTaxRate
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Tax_Code As New GBString
        Public StartDate As New GBDate
        Public Rate As Decimal
    End Class

    ''' <summary>
    ''' A group of tickets (payment groups, stock groups ...), of a type.
    ''' </summary>
    Public Class GGroup
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public GroupType As New GBString
        Public Code As New GBString
        Public Label As New GBString

        ''' <summary>
        ''' The group's tickets keyed by company, code and usage. False when a ticket of the group
        ''' is missing.
        ''' </summary>
        Public Function GetIncludedTickets(ByRef tickets As Dictionary(Of GTicketCodeUsage, GTicket)) As Boolean
            If tickets Is Nothing Then tickets = New Dictionary(Of GTicketCodeUsage, GTicket)
            For Each link In AllBy(Of GGroupTicket)("CompanyCode", CompanyCode, "Group_Type", GroupType, "Group_Code", Code)
                Dim ticket As New GTicket
                If Not ticket.Find(link.Ticket_CompanyCode, link.Ticket_Code, link.Ticket_Usage) Then Return False
                Dim key As New GTicketCodeUsage With {.CompanyCode = link.Ticket_CompanyCode.Value, .Code = link.Ticket_Code.Value, .Usage = link.Ticket_Usage.ToString(CultureInfo.InvariantCulture)}
                tickets(key) = ticket
            Next
            Return True
        End Function
    End Class

    Public Class GGroupTicket
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Group_Type As New GBString
        Public Group_Code As New GBString
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public Ticket_Usage As Short
    End Class

    ''' <summary>
    ''' The label of a record in a language: Table names the record class, Code its code.
    ''' </summary>
    Public Class GLabel
        Inherits GDataRecord
        Public Table As String = ""
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Language As EListLanguage
        Public Label As String = ""

        ''' <summary>
        ''' The record's label in the language; Nothing when there is none.
        ''' </summary>
        Friend Shared Function Translate(ByVal record As Object, ByVal language As EListLanguage) As String
            If Not TypeOf record Is GDataRecord Then Return Nothing
            Dim found As New GLabel
            If Not found.FindBy("Table", record.GetType().Name, "CompanyCode", GGData.MemberText(record, "CompanyCode"),
                                "Code", GGData.MemberText(record, "Code"), "Language", language) Then Return Nothing
            Return found.Label
        End Function
    End Class

    ''' <summary>
    ''' A calendar: a season, a calendar of periods, the base calendar of a price group (one
    ''' period type) ...
    ''' </summary>
    Public Class GCalendar
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public [CType] As ECalendarType
        Public Code As New GBString
        Public Label As New GBString
        Public PeriodType_Code As New GBString

        ''' <summary>
        ''' The period type whose period of this calendar holds the date; the base period type
        ''' when the calendar has no period there.
        ''' </summary>
        Public Function FindPeriodType(ByVal [date] As GBDate, ByRef periodType As GPeriodType) As Boolean
            If periodType Is Nothing Then periodType = New GPeriodType
            For Each period In AllBy(Of GPeriod)("CompanyCode", CompanyCode, "Calendar_Type", [CType], "Calendar_Code", Code)
                If InRange([date].Value, period.StartDate, period.StopDateOfDay()) Then
                    Return periodType.FindBy("CompanyCode", CompanyCode, "Calendar_Type", [CType], "Calendar_Code", Code, "Code", period.PeriodType_Code)
                End If
            Next
            If PeriodType_Code.Value <> "" Then
                Return periodType.FindBy("CompanyCode", CompanyCode, "Calendar_Type", [CType], "Calendar_Code", Code, "Code", PeriodType_Code)
            End If
            Return NotFound("PeriodType " & Code.Value & " " & [date].ToString())
        End Function
    End Class

    Public Class GPeriodType
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Calendar_Type As ECalendarType
        Public Calendar_Code As New GBString
        Public Code As New GBString
        Public Label As New GBString
    End Class

    ''' <summary>
    ''' A period of a period type: from StartDate to EndDate (the whole end day when EndDate has no
    ''' time).
    ''' </summary>
    Public Class GPeriod
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Calendar_Type As ECalendarType
        Public Calendar_Code As New GBString
        Public PeriodType_Code As New GBString
        Public StartDate As New GBDate
        Public EndDate As New GBDate

        Friend Function StopDateOfDay() As GBDate
            If EndDate.DateTimeIsNull() OrElse EndDate.Value.TimeOfDay <> TimeSpan.Zero Then Return EndDate
            Return New GBDate(EndDate.EndOfDay())
        End Function
    End Class

    ''' <summary>
    ''' How a kind of data is shown in a company (by label or by number and label).
    ''' </summary>
    Public Class GDataPresentation
        Inherits GDataRecord
        Public CompanyCode As String = ""
        Public DataType As EDataType
        Public Representation As ERepresentation
        Public SortOrder As ESortOrder

        Public Function Find(ByVal companyCode As Object, ByVal dataType As EDataType) As Boolean
            Return FindBy("CompanyCode", companyCode, "DataType", dataType)
        End Function
    End Class

    ''' <summary>
    ''' A keyboard of actions for the host's screen, described in XML.
    ''' </summary>
    Public Class GActionPad
        Inherits GDataRecord
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Label As String = ""
        Public XMLDescription As String = ""

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function
    End Class

End Namespace
