' Stand-in for the maker's GData library: its enums (GData.GDeclaration). The records keep enum
' values in the store by name; the numbers matter only where noted (flags, message numbers).

Namespace GData.GDeclaration

    ''' <summary>
    ''' The type of a more-info (attribute). Several names the callers use for one type share a
    ''' value.
    ''' </summary>
    Public Enum EMoreInfoType
        [NULL] = 0
        [STRING] = 1
        moreinfo_string = 1
        [INTEGER] = 2
        Int32 = 2
        Int64 = 3
        TIME = 3
        UInt64 = 5
        SERIAL_NUMBER = 5
        [BOOLEAN] = 7
        Bool = 7
        moreinfo_boolean = 7
        DATE_ = 8
        [Date] = 8
        moreinfo_date = 8
        DATETIME = 9
        List = 11
        moreinfo_list = 11
        IL = 11
        InfoList = 11
        InformationList = 11
        PICTURE = 12
        Photo = 12
        File = 13
        Signature = 14
        Period = 15
        PeriodType = 16
        cMITCalendar = 17
        Customer = 18
        PERFORMANCE = 19
        moreinfo_link = 20
        SDTICKET = 21
    End Enum

    ''' <summary>
    ''' Invoice and delivery-note options of a contract customer or of the order configuration:
    ''' flags (the numbers matter). The eDnpShow* names read the flags the preferences set.
    ''' </summary>
    <Flags()>
    Public Enum EDeliveryNoteProperties
        None = 0
        Unknown = 0
        CorporateName = &H1
        eDnpShowCompanyName = &H1
        CompanyLogo = &H2
        eDnpShowReportHeader = &H2
        CompagnyAddress = &H4
        eDnpShowCompanyAddress = &H4
        CompanySIRET = &H8
        eDnpShowIdentifier = &H8
        TaxId = &H10
        eDnpShowTaxeIdentifier = &H10
        Addressee = &H20
        eDnpShowAddressee = &H20
        OverWrittingAddress = &H40
        OverwriteClientAddress = &H40
        KeyCardSerialNumber = &H80
        eDnpShowCardInfo = &H80
        HotelPaymentsDetails = &H100
        Confirmation = &H200
        WithConfirmation = &H200
        NoPrint = &H400
        NoMail = &H800
        NoPortal = &H1000
        StrictAddressing = &H2000
        AskInvoiceAddressee = &H4000
        Destination = &H8000
        PRINT_YES_TICKET = &H10000
        PRINT_YES_INVOICE = &H20000
        SEND_YES_EMAIL = &H40000
        TodayDeliveryNote = &H80000
        eDnpNoPayment = &H100000
        eDnpNoB2CCustomer = &H200000
    End Enum

    ''' <summary>
    ''' Month (6) is the type of the calendars of Period more-infos: a query of the callers names it by
    ''' number.
    ''' </summary>
    Public Enum ECalendarType
        Base = 0
        SEASON = 1
        cCLTPeriod = 2
        PeriodType = 3
        cCLTImmediate = 4
        cCLTMoreInfo = 5
        Month = 6
        [Custom] = 7
        CreditCard = 8
        MI = 9
    End Enum

    Public Enum EContractCUType
        eccutSelfPayer = 0
        eccutCompany = 1
        eccutComm = 2
        eccutBedDay = 3
        eccutBlock = 4
        eccutReservation = 5
        eccutRide = 6
    End Enum

    Public Enum ELinkTicketType
        [Nothing] = 0
        Mandatory = 1
        [Optional] = 2
        Recommended = 3
        TICKET_LINK_SELLING = 4
    End Enum

    Public Enum ECardType
        ctNumericAndLCDTicket = 4
        LoyaltyCard = 1
        HomeMiles = 2
        ctB2CMembership = 3
    End Enum

    ''' <summary>
    ''' The time unit of a validity unit or of a ticket's duration.
    ''' </summary>
    Public Enum ERefUnit
        Day = 0
        Hour = 1
        Minute = 2
        Second = 3
        Week = 4
        Month = 5
        Year = 6
        Period = 7
    End Enum

    Public Enum ETicketPriceMode
        ctpmDirect = 0
        PerTicket = 0
        PerUnit = 1
        PerDay = 2
        ManualPrice = 3
        ManualUnit = 4
        CreditPoint = 5
        UnitPrice_WithMultiplicator_DirectOrder = 6
    End Enum

    Public Enum EValidityDateMode
        RELATIVE = 0
        ABSOLUTE = 1
    End Enum

    Public Enum EMoreInfoProcess
        None = 0
        ENone = 0
        Mandatory = 1
    End Enum

    ''' <summary>
    ''' The kind of print a printing format is for.
    ''' </summary>
    Public Enum EPFType
        SALE = 0
        CANCEL = 1
        DUPLICATE = 2
    End Enum

    Public Enum ETicketSupportType
        SALE = 0
        CANCEL = 1
    End Enum

    Public Enum EPriceGroupType
        Price = 0
        Discount = 1
    End Enum

    Public Enum ERetrainingType
        Cancel = 0
        Exchange = 1
    End Enum

    ''' <summary>
    ''' CurrentPrecision and Commercial round half away from zero; AwayFromZero rounds every
    ''' fraction away from zero.
    ''' </summary>
    Public Enum ERoundMode
        CurrentPrecision = 0
        Commercial = 1
        AwayFromZero = 2
    End Enum

    Public Enum ESaleValidityRule
        srStart = 0
        srEnd = 1
    End Enum

    ''' <summary>
    ''' Message domain and numbers of the texts GData's callers read from their message file.
    ''' </summary>
    Public Enum EDomain
        [TEXT] = 1
    End Enum

    ''' <summary>
    ''' The domains of GData's own texts (MMessage): the language names are numbered as EListLanguage.
    ''' </summary>
    Public Enum LocalizationMsgDomainEnum
        Language = 2
    End Enum

    Public Enum ETextCode
        STR_FILTERS_BY = 1
        STR_VALUE_BY = 2
    End Enum

    ''' <summary>
    ''' What a cash desk may do: flags.
    ''' </summary>
    <Flags()>
    Public Enum ECashDeskAuthorization
        None = 0
        TRANSMISSION_NETWORK = 1
    End Enum

    Public Enum ECashDeskType
        cdtCashDesk = 0
        cdtMaster = 1
    End Enum

    Public Enum EDataType
        eSalePlace = 0
    End Enum

    Public Enum EGroupTypeCode
        cGTSCurrent = 0
    End Enum

    Public Enum ERepresentation
        eLabel = 0
        eNumberLabel = 1
    End Enum

    Public Enum ESortOrder
        eLabel = 0
        eData = 1
    End Enum

    Public Enum ETicketPaylaterContractType
        eCTNone = 0
        eCTContract = 1
    End Enum

    Public Enum ETicketPermissionType
        Unknown = 0
    End Enum

    Public Enum ETransmissionDirection
        tdSend = 0
        tdReceive = 1
    End Enum

    ''' <summary>
    ''' The languages of the labels; the names are ISO codes (a caller parses them by name), the
    ''' numbers are the message numbers of the languages' names.
    ''' </summary>
    Public Enum EListLanguage
        en = 1
        fr = 2
        de = 3
        it = 4
        es = 5
        nl = 6
    End Enum

End Namespace
