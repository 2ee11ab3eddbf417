' Stand-in for the maker's GData library: price groups (price categories), the tickets they
' sell (GPriceGroupTicket) and the categories derived from those tickets, prices by period type of
' the group's calendar and by currency (GPrice), and the calendar finders of GGData.
Imports System.Collections.Generic
Imports System.Linq
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GPriceGroup
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public PGType As EPriceGroupType
        Public Sale As New GBBoolean
        Public Loyalty As New GBBoolean
        Public SortOrder As Long
        Public Calendar_CompanyCode As New GBString
        Public Calendar_Code As New GBString
        Public Group_CompanyCode As New GBString
        Public Group_Code As New GBString
        ''' <summary>
        ''' The price group whose prices a discount group starts from.
        ''' </summary>
        Public BPriceGroup_CompanyCode As New GBString
        Public BPriceGroup_Code As New GBString

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' The tickets the price group sells.
        ''' </summary>
        Public Function FindProducts(ByRef tickets As GCollectionGTicket) As Boolean
            If tickets Is Nothing Then tickets = New GCollectionGTicket
            For Each ticket In TicketsSold()
                tickets.Add(ticket)
            Next
            Return tickets.Count > 0 OrElse NotFound("Tickets of price group " & Code.Value)
        End Function

        Private Function TicketsSold() As List(Of GTicket)
            Dim result As New List(Of GTicket)
            For Each link In AllBy(Of GPriceGroupTicket)("CompanyCode", CompanyCode, "PriceGroup_Code", Code)
                Dim ticket As New GTicket
                If ticket.Find(link.Ticket_CompanyCode, link.Ticket_Code, link.Ticket_MinUnit) Then result.Add(ticket)
            Next
            Return result
        End Function

        Private Function TicketsOf(ByVal productTypeCompanyCode As Object, ByVal productTypeCode As Object) As IEnumerable(Of GTicket)
            Return TicketsSold().Where(Function(t) t.ProductType_CompanyCode.Value = Txt(productTypeCompanyCode) AndAlso t.ProductType_Code.Value = Txt(productTypeCode))
        End Function

        ''' <summary>
        ''' The product types of the group's tickets.
        ''' </summary>
        Public Function FindProductTypes(ByRef productTypes As GCollectionGProductType) As Boolean
            If productTypes Is Nothing Then productTypes = New GCollectionGProductType
            For Each ticket In TicketsSold()
                Dim productType As New GProductType
                If productType.FindBy("CompanyCode", ticket.ProductType_CompanyCode, "Code", ticket.ProductType_Code) Then productTypes.AddOnce(productType)
            Next
            Return productTypes.Count > 0 OrElse NotFound("Product types of price group " & Code.Value)
        End Function

        ''' <summary>
        ''' The validity units of the group's tickets of a product type.
        ''' </summary>
        Public Function FindUnits(ByVal productTypeCompanyCode As Object, ByVal productTypeCode As Object, ByRef units As GCollectionGUnit) As Boolean
            If units Is Nothing Then units = New GCollectionGUnit
            For Each ticket In TicketsOf(productTypeCompanyCode, productTypeCode)
                Dim unit As New GUnit
                If unit.FindBy("CompanyCode", ticket.Unit_CompanyCode, "Code", ticket.Unit_Code) Then units.AddOnce(unit)
            Next
            Return units.Count > 0 OrElse NotFound("Units of price group " & Code.Value)
        End Function

        ''' <summary>
        ''' The usages (numbers of units) the group's tickets of a product type and unit cover.
        ''' </summary>
        Public Function FindValidities(ByVal productTypeCompanyCode As Object, ByVal productTypeCode As Object, ByVal unitCompanyCode As Object, ByVal unitCode As Object,
                                       ByRef usages As GCollectionInteger) As Boolean
            If usages Is Nothing Then usages = New GCollectionInteger
            For Each ticket In TicketsOf(productTypeCompanyCode, productTypeCode)
                If ticket.Unit_CompanyCode.Value <> Txt(unitCompanyCode) OrElse ticket.Unit_Code.Value <> Txt(unitCode) Then Continue For
                For usage As Integer = ticket.MinUnit To ticket.MaxUnit
                    If Not usages.Contains(usage) Then usages.Add(usage)
                Next
            Next
            usages.Sort()
            Return usages.Count > 0 OrElse NotFound("Validities of price group " & Code.Value)
        End Function

        ''' <summary>
        ''' The customer types of the group's tickets of a product type and unit covering usage.
        ''' </summary>
        Public Function FindCustomerTypes(ByVal productTypeCompanyCode As Object, ByVal productTypeCode As Object, ByVal unitCompanyCode As Object, ByVal unitCode As Object,
                                          ByVal usage As Short, ByRef customerTypes As GCollectionGCustomerType) As Boolean
            If customerTypes Is Nothing Then customerTypes = New GCollectionGCustomerType
            For Each ticket In TicketsOf(productTypeCompanyCode, productTypeCode)
                If ticket.Unit_CompanyCode.Value <> Txt(unitCompanyCode) OrElse ticket.Unit_Code.Value <> Txt(unitCode) OrElse usage < ticket.MinUnit OrElse usage > ticket.MaxUnit Then Continue For
                Dim customerType As New GCustomerType
                If customerType.FindBy("CompanyCode", ticket.CustomerType_CompanyCode, "Code", ticket.CustomerType_Code) Then customerTypes.AddOnce(customerType)
            Next
            Return customerTypes.Count > 0 OrElse NotFound("Customer types of price group " & Code.Value)
        End Function

        ''' <summary>
        ''' True when the ticket (code and usage) is linked to a ticket in this group.
        ''' </summary>
        Public Function IsLinkTicketGroup(ByVal ticketCode As Object, ByVal minUnit As Object) As Boolean
            Return New GLinkTicket().FindBy("CompanyCode", CompanyCode, "PriceGroup_Code", Code, "Link_Code", ticketCode, "Link_MinUnit", minUnit)
        End Function

        ''' <summary>
        ''' The group's calendar of periods (else its base calendar).
        ''' </summary>
        Friend Function Calendar(ByRef result As GCalendar) As Boolean
            Dim calendars = AllBy(Of GCalendar)("CompanyCode", Calendar_CompanyCode, "Code", Calendar_Code)
            result = If(calendars.FirstOrDefault(Function(c) c.CType <> ECalendarType.Base), calendars.FirstOrDefault())
            Return result IsNot Nothing OrElse NotFound("Calendar " & Calendar_Code.Value)
        End Function

        ''' <summary>
        ''' The period type of the group's calendar at a date.
        ''' </summary>
        Public Function FindPeriodType(ByVal [date] As GBDate, ByRef periodType As GPeriodType) As Boolean
            Dim found As GCalendar = Nothing
            Return Calendar(found) AndAlso found.FindPeriodType([date], periodType)
        End Function

        ''' <summary>
        ''' The price of usage units of a ticket in a currency for a validity starting at a date: in
        ''' the period type of the group's calendar, else in its base calendar, else (when
        ''' fromBaseGroup is True) in the base price group.
        ''' </summary>
        Public Function FindPriceWithDate(ByVal ticket As GTicket, ByVal usage As Short, ByVal currencyCode As Object, ByVal [date] As GBDate,
                                          ByRef price As GBDouble, ByVal fromBaseGroup As Boolean) As Boolean
            If price Is Nothing Then price = New GBDouble
            Dim found As New GPrice
            If PriceAt(ticket, usage, currencyCode, [date], found) Then
                price.Value = found.Price.Value
                Return True
            End If
            Dim baseGroup As New GPriceGroup
            If fromBaseGroup AndAlso BPriceGroup_Code.Value <> "" AndAlso baseGroup.Find(BPriceGroup_CompanyCode, BPriceGroup_Code) Then
                Return baseGroup.FindPriceWithDate(ticket, usage, currencyCode, [date], price, False)
            End If
            Return False
        End Function

        ''' <summary>
        ''' The price of a ticket with its mandatory linked tickets of the group (each times its
        ''' quantity, free ones left out), and the ticket's own price; a ticket without links has its
        ''' own price. False when a price is missing.
        ''' </summary>
        Public Function FindPriceWithDateWithLinkTicket(ByVal ticket As GTicket, ByVal usage As Short, ByVal currencyCode As Object, ByVal [date] As GBDate,
                                                        ByRef price As GBDouble, ByRef ownPrice As GBDouble) As Boolean
            If price Is Nothing Then price = New GBDouble
            If ownPrice Is Nothing Then ownPrice = New GBDouble
            Dim links = ticket.Links(Code.Value).Where(Function(l) l.LinkType = ELinkTicketType.Mandatory).ToList()
            Dim own As New GBDouble
            If Not FindPriceWithDate(ticket, usage, currencyCode, [date], own, False) Then Return False
            Dim total = own.Value
            For Each link In links
                If link.Free Then Continue For
                Dim linked As New GTicket
                Dim linkedPrice As New GBDouble
                If Not linked.Find(link.Link_CompanyCode, link.Link_Code, link.Link_MinUnit) Then Return False
                If Not FindPriceWithDate(linked, If(link.SameValidity, usage, link.Link_MinUnit), currencyCode, [date], linkedPrice, False) Then Return False
                total += linkedPrice.Value * link.Quantity
            Next
            price.Value = total
            ownPrice.Value = own.Value
            Return True
        End Function

        Private Function PriceAt(ByVal ticket As GTicket, ByVal usage As Short, ByVal currencyCode As Object, ByVal [date] As GBDate, ByRef price As GPrice) As Boolean
            Dim gd = New GDGlobal().GD
            Dim periodType As New GPeriodType
            If FindPeriodType([date], periodType) AndAlso
               gd.FindPrice(CompanyCode, Code, ticket.CompanyCode, ticket.Code, usage, periodType.CompanyCode, periodType.Calendar_Code, periodType.Calendar_Type, periodType.Code,
                            CompanyCode, currencyCode, price) Then Return True
            Dim baseCalendar As New GCalendar
            Return gd.FindCalendar(Calendar_CompanyCode, Calendar_Code, ECalendarType.Base, baseCalendar) AndAlso
                   gd.FindPrice(CompanyCode, Code, ticket.CompanyCode, ticket.Code, usage, baseCalendar.CompanyCode, baseCalendar.Code, baseCalendar.CType, baseCalendar.PeriodType_Code,
                                CompanyCode, currencyCode, price)
        End Function
    End Class

    ''' <summary>
    ''' A ticket (company, code, MinUnit) a price group sells.
    ''' </summary>
    Public Class GPriceGroupTicket
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public Ticket_MinUnit As Short
    End Class

    ''' <summary>
    ''' The price of Unit units of a ticket in a price group, in a period type of a calendar and in
    ''' a currency; DiscountPrice is the discount rate of a discount group.
    ''' </summary>
    Public Class GPrice
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public Ticket_CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public Unit As Short
        Public PeriodType_CompanyCode As New GBString
        Public Calendar_Type As ECalendarType
        Public Calendar_Code As New GBString
        Public PeriodType_Code As New GBString
        Public Currency_CompanyCode As New GBString
        Public Currency_Code As New GBString
        Public Price As New GBDouble
        Public DiscountPrice As New GBDouble
    End Class

    Partial Public Class GGData

        Public Function FindPriceGroup(ByVal companyCode As Object, ByVal code As Object, ByRef priceGroup As GPriceGroup) As Boolean
            If priceGroup Is Nothing Then priceGroup = New GPriceGroup
            Return priceGroup.Find(companyCode, code)
        End Function

        Public Function FindAllPriceGroup(ByVal companyCode As Object, ByRef priceGroups As List(Of GPriceGroup)) As Boolean
            priceGroups = New GPriceGroup().AllBy(Of GPriceGroup)("CompanyCode", companyCode)
            Return priceGroups.Count > 0 OrElse GDataRecord.NotFound("Price groups of " & GDataRecord.Txt(companyCode))
        End Function

        ''' <summary>
        ''' The company's own price group.
        ''' </summary>
        Public Function FindDefaultPriceGroup(ByVal companyCode As Object, ByRef priceGroup As GPriceGroup) As Boolean
            Dim company As New GCompany
            If Not company.Find(companyCode) Then Return False
            Return FindPriceGroup(company.PriceGroup_CompanyCode, company.PriceGroup_Code, priceGroup)
        End Function

        Public Function FindPrice(ByVal priceGroupCompanyCode As Object, ByVal priceGroupCode As Object, ByVal ticketCompanyCode As Object, ByVal ticketCode As Object,
                                  ByVal usage As Object, ByVal periodTypeCompanyCode As Object, ByVal calendarCode As Object, ByVal calendarType As ECalendarType,
                                  ByVal periodTypeCode As Object, ByVal currencyCompanyCode As Object, ByVal currencyCode As Object, ByRef price As GPrice) As Boolean
            If price Is Nothing Then price = New GPrice
            Return price.FindBy("CompanyCode", priceGroupCompanyCode, "PriceGroup_Code", priceGroupCode, "Ticket_CompanyCode", ticketCompanyCode, "Ticket_Code", ticketCode,
                                "Unit", usage, "PeriodType_CompanyCode", periodTypeCompanyCode, "Calendar_Type", calendarType, "Calendar_Code", calendarCode,
                                "PeriodType_Code", periodTypeCode, "Currency_CompanyCode", currencyCompanyCode, "Currency_Code", currencyCode)
        End Function

        Public Function FindCalendar(ByVal companyCode As Object, ByVal code As Object, ByVal calendarType As ECalendarType, ByRef calendar As GCalendar) As Boolean
            If calendar Is Nothing Then calendar = New GCalendar
            Return calendar.FindBy("CompanyCode", companyCode, "CType", calendarType, "Code", code)
        End Function

        Public Function FindPeriodType(ByVal companyCode As Object, ByVal calendarCode As Object, ByVal calendarType As ECalendarType, ByVal code As Object, ByRef periodType As GPeriodType) As Boolean
            If periodType Is Nothing Then periodType = New GPeriodType
            Return periodType.FindBy("CompanyCode", companyCode, "Calendar_Type", calendarType, "Calendar_Code", calendarCode, "Code", code)
        End Function

        ''' <summary>
        ''' The period of a period type that holds the date.
        ''' </summary>
        Public Function FindPeriodWithDate(ByVal [date] As GBDate, ByVal periodType As GPeriodType, ByRef period As GPeriod) As Boolean
            Dim periods = New GPeriod().AllBy(Of GPeriod)("CompanyCode", periodType.CompanyCode, "Calendar_Type", periodType.Calendar_Type,
                                                          "Calendar_Code", periodType.Calendar_Code, "PeriodType_Code", periodType.Code)
            Return GDataRecord.FirstInto(periods.Where(Function(p) GDataRecord.InRange([date].Value, p.StartDate, p.StopDateOfDay())), period, "Period " & periodType.Code.Value)
        End Function

        ''' <summary>
        ''' The period types of a season calendar with a period between two dates, in the order of
        ''' their first such period.
        ''' </summary>
        Public Function FindPeriodTypeList(ByVal companyCode As Object, ByVal calendarCode As Object, ByVal startDate As Object, ByVal endDate As Object,
                                           ByRef periodTypes As List(Of GPeriodType)) As Boolean
            periodTypes = New List(Of GPeriodType)
            For Each period In PeriodsBetween(companyCode, calendarCode, startDate, endDate)
                Dim periodType As New GPeriodType
                If periodTypes.Any(Function(p) p.Code.Value = period.PeriodType_Code.Value) Then Continue For
                If FindPeriodType(companyCode, calendarCode, period.Calendar_Type, period.PeriodType_Code, periodType) Then periodTypes.Add(periodType)
            Next
            Return periodTypes.Count > 0 OrElse GDataRecord.NotFound("Period types of " & GDataRecord.Txt(calendarCode))
        End Function

        ''' <summary>
        ''' The period type whose periods cover the longest part of the range between two dates.
        ''' </summary>
        Public Function FindBestPeriodType(ByVal companyCode As Object, ByVal calendarCode As Object, ByVal startDate As Object, ByVal endDate As Object,
                                           ByRef periodType As GPeriodType) As Boolean
            Dim first = DateOf(startDate)
            Dim last = DateOf(endDate)
            Dim best = PeriodsBetween(companyCode, calendarCode, startDate, endDate).
                GroupBy(Function(p) p.PeriodType_Code.Value).
                OrderByDescending(Function(g) g.Sum(Function(p) (Min(p.StopDateOfDay().Value, last) - Max(p.StartDate.Value, first)).TotalSeconds)).
                FirstOrDefault()
            If best Is Nothing Then Return GDataRecord.NotFound("Period type of " & GDataRecord.Txt(calendarCode))
            Return FindPeriodType(companyCode, calendarCode, best.First().Calendar_Type, best.Key, periodType)
        End Function

        Private Function PeriodsBetween(ByVal companyCode As Object, ByVal calendarCode As Object, ByVal startDate As Object, ByVal endDate As Object) As List(Of GPeriod)
            Dim first = DateOf(startDate)
            Dim last = DateOf(endDate)
            If last = Date.MinValue Then last = Date.MaxValue
            Return New GPeriod().AllBy(Of GPeriod)("CompanyCode", companyCode, "Calendar_Code", calendarCode).
                Where(Function(p) p.StartDate.Value <= last AndAlso (p.EndDate.DateTimeIsNull() OrElse p.StopDateOfDay().Value >= first)).
                OrderBy(Function(p) p.StartDate.Value).ToList()
        End Function

        Private Shared Function DateOf(ByVal value As Object) As Date
            If TypeOf value Is GBDate Then Return DirectCast(value, GBDate).Value
            If value Is Nothing Then Return Date.MinValue
            Return CDate(value)
        End Function

        Private Shared Function Min(ByVal a As Date, ByVal b As Date) As Date
            Return If(a < b, a, b)
        End Function

        Private Shared Function Max(ByVal a As Date, ByVal b As Date) As Date
            Return If(a > b, a, b)
        End Function

    End Class

End Namespace
