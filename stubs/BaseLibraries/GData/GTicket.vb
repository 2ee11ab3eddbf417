' Stand-in for the maker's GData library: tickets (products) and their relations: the tickets
' linked to a ticket and the more-infos asked with it (for all price groups, or for one), its
' printing formats and supports, its labels in other languages, its validity and the dates it may
' be sold for. A ticket is found by company, code and usage (a number of validity units between
' MinUnit and MaxUnit).
Imports System.Collections.Generic
Imports System.Linq
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GTicket
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public MinUnit As Short = 1
        Public MaxUnit As Short = 1
        Public PriceMode As ETicketPriceMode
        Public Unit_CompanyCode As New GBString
        Public Unit_Code As New GBString
        Public DurationUnit As ERefUnit
        Public ValidityDateType As EValidityDateMode
        ''' <summary>
        ''' The fixed validity of an absolute ticket (the season when null).
        ''' </summary>
        Public StartValidityDate As New GBDate
        Public EndValidityDate As New GBDate
        ''' <summary>
        ''' The validity dates the ticket may be sold for (open when null), applied to the start or
        ''' the end of the validity (SaleValidityRule).
        ''' </summary>
        Public SaleStartDate As New GBDate
        Public SaleEndDate As New GBDate
        Public SaleValidityRule As ESaleValidityRule
        Public CustomerType_CompanyCode As New GBString
        Public CustomerType_Code As New GBString
        Public ProductType_CompanyCode As New GBString
        Public ProductType_Code As New GBString
        Public Tax_CompanyCode As New GBString
        Public TaxCode As New GBString
        Public Printable As New GBBoolean
        Public Duplicate As New GBBoolean
        Public CRetraining As New GBBoolean
        Public CRetrainingType As ERetrainingType
        Public CDuplicate As New GBBoolean
        Public B2CRequired As New GBBoolean
        Public DepositRequired As New GBBoolean
        Public LinkedCancelable As New GBBoolean
        Public DuplicatePrintingFormat_CompanyCode As New GBString
        Public DuplicatePrintingFormat_Code As New GBString
        Public Support_CompanyCode As New GBString
        Public Support_Code As New GBString
        Public VariableSupport As New GBBoolean
        Public CSupport_CompanyCode As New GBString
        Public CSupport_Code As New GBString
        Public CVariableSupport As New GBBoolean
        Public RefundTicket_CompanyCode As New GBString
        Public RefundTicket_Code As New GBString
        Public RefundTicket_MinUnit As New GBInteger
        Public ReloadGroupTicket_CompanyCode As New GBString
        Public ReloadGroupTicket_Code As New GBString
        Public PaylaterContractOver_CompanyCode As New GBString
        Public PaylaterContractOver_Code As New GBString
        Public PaylaterContractOver_Type As ETicketPaylaterContractType

        Private _links As List(Of GLinkTicket)
        Private _linkIndex As Integer
        Private _moreInfos As List(Of GTicketMoreInfo)
        Private _moreInfoIndex As Integer

        ''' <summary>
        ''' The ticket of a company and code whose units cover usage (any usage when 0).
        ''' </summary>
        Public Function Find(ByVal companyCode As Object, ByVal code As Object, ByVal usage As Object) As Boolean
            Dim units = CShort(Val(Txt(usage)))
            Dim found = AllBy(Of GTicket)("CompanyCode", companyCode, "Code", code).
                FirstOrDefault(Function(t) units = 0 OrElse (units >= t.MinUnit AndAlso units <= t.MaxUnit))
            If found Is Nothing Then Return NotFound("Ticket " & GGBasic.FormatId(Txt(companyCode), Txt(code), units))
            Return FindBy("CompanyCode", companyCode, "Code", code, "MinUnit", found.MinUnit)
        End Function

        ''' <summary>
        ''' True when the ticket may be sold for a validity starting (or ending, by
        ''' SaleValidityRule) at the date.
        ''' </summary>
        Public Function ValidateSale(ByVal [date] As GBDate) As Boolean
            If InRange([date].Value, SaleStartDate, New GBDate(If(SaleEndDate.DateTimeIsNull(), Date.MinValue, SaleEndDate.EndOfDay()))) Then Return True
            GGData.GB.Error.InitWithString("Ticket " & Code.Value & " is not for sale then", GBasic.GDeclaration.EErrorLevel.error, "GTicket", "ValidateSale", [date].ToString())
            Return False
        End Function

        ''' <summary>
        ''' The end of a validity of usage units from start in the price group: an absolute ticket
        ''' ends at its EndValidityDate (the season's end when null); a relative one after its
        ''' duration in the price group (GParamTicket), else after usage validity units. A null
        ''' end date means no end.
        ''' </summary>
        Public Function CalculateStopValidityDateInPG(ByVal priceGroup As GPriceGroup, ByVal start As GBDate, ByVal usage As Short, ByRef [stop] As GBDate) As Boolean
            If [stop] Is Nothing Then [stop] = New GBDate
            If ValidityDateType = EValidityDateMode.ABSOLUTE Then
                [stop].Value = GUnit.StopDate(start.Value, ERefUnit.Period, 1)
                If Not EndValidityDate.DateTimeIsNull() Then [stop].Value = EndValidityDate.EndOfDay()
                Return True
            End If
            Dim param As New GParamTicket
            If priceGroup IsNot Nothing AndAlso param.FindBy("CompanyCode", priceGroup.CompanyCode, "PriceGroup_Code", priceGroup.Code,
                                                               "Ticket_CompanyCode", CompanyCode, "Ticket_Code", Code, "Ticket_MinUnit", MinUnit) Then
                [stop].Value = GUnit.StopDate(start.Value, param.DurationUnit, param.Duration * usage)
                Return True
            End If
            Dim unit As New GUnit
            If Not unit.FindBy("CompanyCode", Unit_CompanyCode, "Code", Unit_Code) Then Return False
            [stop].Value = GUnit.StopDate(start.Value, unit.RefUnit, unit.NumberOfRefUnit.Value * usage)
            Return True
        End Function

#Region "Linked tickets"

        Public Function FindFirstLinkTicket(ByRef ticket As GTicket, ByRef linkType As ELinkTicketType, ByRef sameSupport As GBBoolean, ByRef free As GBBoolean,
                                            ByRef sameValidity As GBBoolean, ByRef quantity As Short, ByRef hasMoreInfo As GBBoolean, ByRef additional As GBBoolean) As Boolean
            _links = Links("")
            _linkIndex = 0
            Return FindNextLinkTicket(ticket, linkType, sameSupport, free, sameValidity, quantity, hasMoreInfo, additional)
        End Function

        ''' <summary>
        ''' The first ticket linked to this one in a price group, with the link's settings.
        ''' </summary>
        Public Function FindFirstLinkTicketInPG(ByVal priceGroup As GPriceGroup, ByRef ticket As GTicket, ByRef linkType As ELinkTicketType, ByRef sameSupport As GBBoolean, ByRef free As GBBoolean,
                                                ByRef sameValidity As GBBoolean, ByRef quantity As Short, ByRef hasMoreInfo As GBBoolean, ByRef additional As GBBoolean) As Boolean
            _links = Links(priceGroup.Code.Value)
            _linkIndex = 0
            Return FindNextLinkTicket(ticket, linkType, sameSupport, free, sameValidity, quantity, hasMoreInfo, additional)
        End Function

        Public Function FindNextLinkTicketInPG(ByRef ticket As GTicket, ByRef linkType As ELinkTicketType, ByRef sameSupport As GBBoolean, ByRef free As GBBoolean,
                                               ByRef sameValidity As GBBoolean, ByRef quantity As Short, ByRef hasMoreInfo As GBBoolean, ByRef additional As GBBoolean) As Boolean
            Return FindNextLinkTicket(ticket, linkType, sameSupport, free, sameValidity, quantity, hasMoreInfo, additional)
        End Function

        Public Function FindNextLinkTicket(ByRef ticket As GTicket, ByRef linkType As ELinkTicketType, ByRef sameSupport As GBBoolean, ByRef free As GBBoolean,
                                           ByRef sameValidity As GBBoolean, ByRef quantity As Short, ByRef hasMoreInfo As GBBoolean, ByRef additional As GBBoolean) As Boolean
            Do While _links IsNot Nothing AndAlso _linkIndex < _links.Count
                Dim link = _links(_linkIndex)
                _linkIndex += 1
                If ticket Is Nothing Then ticket = New GTicket
                If Not ticket.Find(link.Link_CompanyCode, link.Link_Code, link.Link_MinUnit) Then Continue Do
                linkType = link.LinkType
                sameSupport = New GBBoolean(link.SameSupport)
                free = New GBBoolean(link.Free)
                sameValidity = New GBBoolean(link.SameValidity)
                quantity = link.Quantity
                hasMoreInfo = New GBBoolean(link.HasMoreInfo)
                additional = New GBBoolean(link.Additional)
                Return True
            Loop
            _links = Nothing
            Return False
        End Function

        Friend Function Links(ByVal priceGroupCode As String) As List(Of GLinkTicket)
            Return AllBy(Of GLinkTicket)("CompanyCode", CompanyCode, "Ticket_Code", Code, "PriceGroup_Code", priceGroupCode)
        End Function

#End Region

#Region "More-infos"

        Public Function FindFirstLinkMoreInfo(ByRef moreInfo As GMoreInfo, ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                                              ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            _moreInfos = MoreInfoLinks("")
            _moreInfoIndex = 0
            Return FindNextLinkMoreInfo(moreInfo, stored, required, startDate, endDate, minUnit, order, editable)
        End Function

        ''' <summary>
        ''' The first more-info asked with the ticket in a price group, with the link's settings.
        ''' </summary>
        Public Function FindFirstLinkMoreInfoInPG(ByVal priceGroup As GPriceGroup, ByRef moreInfo As GMoreInfo, ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                                                  ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            _moreInfos = MoreInfoLinks(priceGroup.Code.Value)
            _moreInfoIndex = 0
            Return FindNextLinkMoreInfo(moreInfo, stored, required, startDate, endDate, minUnit, order, editable)
        End Function

        Public Function FindNextLinkMoreInfoInPG(ByRef moreInfo As GMoreInfo, ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                                                 ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            Return FindNextLinkMoreInfo(moreInfo, stored, required, startDate, endDate, minUnit, order, editable)
        End Function

        Public Function FindNextLinkMoreInfo(ByRef moreInfo As GMoreInfo, ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                                             ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            Do While _moreInfos IsNot Nothing AndAlso _moreInfoIndex < _moreInfos.Count
                Dim link = _moreInfos(_moreInfoIndex)
                _moreInfoIndex += 1
                If link.Load(moreInfo, stored, required, startDate, endDate, minUnit, order, editable) Then Return True
            Loop
            _moreInfos = Nothing
            Return False
        End Function

        ''' <summary>
        ''' The link of one more-info with the ticket in a price group.
        ''' </summary>
        Public Function FindLinkMoreInfoInPG(ByVal priceGroup As GPriceGroup, ByVal moreInfoCompanyCode As Object, ByVal moreInfoCode As Object, ByRef moreInfo As GMoreInfo,
                                             ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                                             ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            Dim link = MoreInfoLinks(priceGroup.Code.Value).FirstOrDefault(Function(l) l.MoreInfo_CompanyCode.Value = Txt(moreInfoCompanyCode) AndAlso l.MoreInfo_Code.Value = Txt(moreInfoCode))
            If link Is Nothing Then Return NotFound("MoreInfo " & Txt(moreInfoCode) & " of ticket " & Code.Value)
            Return link.Load(moreInfo, stored, required, startDate, endDate, minUnit, order, editable)
        End Function

        Private Function MoreInfoLinks(ByVal priceGroupCode As String) As List(Of GTicketMoreInfo)
            Return AllBy(Of GTicketMoreInfo)("CompanyCode", CompanyCode, "Ticket_Code", Code, "PriceGroup_Code", priceGroupCode).OrderBy(Function(l) l.Position).ToList()
        End Function

#End Region

#Region "Printing"

        ''' <summary>
        ''' The printing format of the ticket on a support and printer type in a price group.
        ''' </summary>
        Public Function FindPrintingFormatInPG(ByVal priceGroup As GPriceGroup, ByVal supportCompanyCode As Object, ByVal supportCode As Object, ByVal printerTypeCode As Object,
                                               ByVal pfType As EPFType, ByRef format As GPrintingFormat) As Boolean
            Return GPrintingFormatLink.FindFormat(supportCompanyCode, supportCode, printerTypeCode, pfType, If(priceGroup Is Nothing, "", priceGroup.Code.Value), Me, format)
        End Function

        ''' <summary>
        ''' The supports the ticket may be issued (or cancelled) on in a price group.
        ''' </summary>
        Public Function FindAllSupportsInPG(ByVal priceGroupCompanyCode As Object, ByVal priceGroupCode As Object, ByVal supportType As ETicketSupportType, ByRef supports As List(Of GSupport)) As Boolean
            If supports Is Nothing Then supports = New List(Of GSupport)
            For Each link In AllBy(Of GTicketSupport)("CompanyCode", CompanyCode, "Ticket_Code", Code, "PriceGroup_CompanyCode", priceGroupCompanyCode, "PriceGroup_Code", priceGroupCode, "SupportType", supportType)
                Dim support As New GSupport
                If support.Find(link.Support_CompanyCode, link.Support_Code) Then supports.Add(support)
            Next
            Return supports.Count > 0
        End Function

        ''' <summary>
        ''' The ticket's label in a language, else its own label.
        ''' </summary>
        Public Shared Function FindBestLabel(ByVal ticket As GTicket, ByVal language As EListLanguage) As GLabel
            Dim result As New GLabel With {.Table = "GTicket", .CompanyCode = ticket.CompanyCode.Value, .Code = ticket.Code.Value, .Language = language}
            result.Label = If(GLabel.Translate(ticket, language), ticket.Label.Value)
            Return result
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A ticket linked to a ticket (PriceGroup_Code empty: in every price group).
    ''' </summary>
    Public Class GLinkTicket
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public PriceGroup_Code As New GBString
        Public Link_CompanyCode As New GBString
        Public Link_Code As New GBString
        Public Link_MinUnit As Short
        Public LinkType As ELinkTicketType
        Public SameSupport As Boolean
        Public Free As Boolean
        Public SameValidity As Boolean
        Public Quantity As Short = 1
        Public HasMoreInfo As Boolean
        Public Additional As Boolean
    End Class

    ''' <summary>
    ''' A more-info asked with a ticket (PriceGroup_Code empty: in every price group), from
    ''' MinUnit units on, between StartDate and EndDate (open when null).
    ''' </summary>
    Public Class GTicketMoreInfo
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public PriceGroup_Code As New GBString
        Public MoreInfo_CompanyCode As New GBString
        Public MoreInfo_Code As New GBString
        Public Stored As Boolean
        Public Required As Boolean
        Public Editable As Boolean
        Public StartDate As New GBDate
        Public EndDate As New GBDate
        Public MinUnit As Short
        Public Position As Short

        Friend Function Load(ByRef moreInfo As GMoreInfo, ByRef stored As GBBoolean, ByRef required As GBBoolean, ByRef startDate As GBDate, ByRef endDate As GBDate,
                             ByRef minUnit As Short, ByRef order As Short, ByRef editable As GBBoolean) As Boolean
            If moreInfo Is Nothing Then moreInfo = New GMoreInfo
            If Not moreInfo.Find(MoreInfo_CompanyCode, MoreInfo_Code) Then Return False
            stored = New GBBoolean(Me.Stored)
            required = New GBBoolean(Me.Required)
            editable = New GBBoolean(Me.Editable)
            startDate = New GBDate(Me.StartDate.Value)
            endDate = New GBDate(Me.EndDate.Value)
            minUnit = Me.MinUnit
            order = Position
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A support a ticket may be issued (SupportType SALE) or cancelled on in a price group.
    ''' </summary>
    Public Class GTicketSupport
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Ticket_Code As New GBString
        Public PriceGroup_CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public SupportType As ETicketSupportType
        Public Support_CompanyCode As New GBString
        Public Support_Code As New GBString
    End Class

    Partial Public Class GGData

        Public Function FindTicket(ByVal companyCode As Object, ByVal code As Object, ByVal usage As Object, ByRef ticket As GTicket) As Boolean
            If ticket Is Nothing Then ticket = New GTicket
            Return ticket.Find(companyCode, code, usage)
        End Function

        ''' <summary>
        ''' The tickets of a company of a product type, customer type and validity unit whose units
        ''' cover usage.
        ''' </summary>
        Public Function FindAllTickets(ByVal companyCode As Object, ByVal productTypeCompanyCode As Object, ByVal productTypeCode As Object,
                                       ByVal customerTypeCompanyCode As Object, ByVal customerTypeCode As Object, ByVal unitCompanyCode As Object,
                                       ByVal unitCode As Object, ByVal usage As Short, ByRef tickets As List(Of GTicket)) As Boolean
            tickets = New GTicket().AllBy(Of GTicket)("CompanyCode", companyCode, "ProductType_CompanyCode", productTypeCompanyCode, "ProductType_Code", productTypeCode,
                                                      "CustomerType_CompanyCode", customerTypeCompanyCode, "CustomerType_Code", customerTypeCode,
                                                      "Unit_CompanyCode", unitCompanyCode, "Unit_Code", unitCode).
                Where(Function(t) usage >= t.MinUnit AndAlso usage <= t.MaxUnit).ToList()
            Return tickets.Count > 0 OrElse GDataRecord.NotFound("Tickets")
        End Function

        Public Function FindUnit(ByVal companyCode As Object, ByVal code As Object, ByRef unit As GUnit) As Boolean
            If unit Is Nothing Then unit = New GUnit
            Return unit.FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function FindParamTicket(ByVal priceGroupCompanyCode As Object, ByVal priceGroupCode As Object, ByVal ticketCompanyCode As Object, ByVal ticketCode As Object,
                                        ByVal minUnit As Object, ByRef param As GParamTicket) As Boolean
            If param Is Nothing Then param = New GParamTicket
            Return param.FindBy("CompanyCode", priceGroupCompanyCode, "PriceGroup_Code", priceGroupCode, "Ticket_CompanyCode", ticketCompanyCode,
                                "Ticket_Code", ticketCode, "Ticket_MinUnit", minUnit)
        End Function

    End Class

End Namespace
