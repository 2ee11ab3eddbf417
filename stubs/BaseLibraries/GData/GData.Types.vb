' Stand-in for the maker's GData library: the types 001 names, before their members are written.

Namespace GData
    Public Class GGData
    End Class
    Public Class GTicket
    End Class
    Public Class GCompany
    End Class
    Public Class GContractCustomer
    End Class
    Public Class GMoreInfo
        Public Enum EMIValidationStatus
            ErrorOnCast
            ErrorStringLenghtGreaterThanMaxLen
            ErrorStringLenghtSmallerThanMinLen
            ErrorValueGreaterThanMaxVal
            ErrorValueSmallerThanMinVal
            Valid
            ValueNotInList
            ValueNotMatchingRegExp
        End Enum
    End Class
    Public Class GPriceGroup
    End Class
    Public Class GDataProxy
    End Class
    Public Class GCurrency
    End Class
    Public Class GPaymentType
    End Class
    Public Class GCashDesk
    End Class
    Public Class GCollectionGRTicketCode
    End Class
    Public Class GSupport
    End Class
    Public Class GCashDeskModel
    End Class
    Public Class GCashier
    End Class
    Public Class GPeriodType
    End Class
    Public Class GPrintSupport
    End Class
    Public Class GViewSupport
    End Class
    Public Class GActionPad
    End Class
    Public Class GCalendar
    End Class
    Public Class GUnit
    End Class
    Public Class GCollectionGTicket
    End Class
    Public Class GDataPresentation
    End Class
    Public Class GInfoListItem
    End Class
    Public Class GMDBResultSet
    End Class
    Public Class GCollectionGContractCustomer
    End Class
    Public Class GCollectionGPriceGroup
    End Class
    Public Class GCustomerType
    End Class
    Public Class GInfoList
    End Class
    Public Class GPrintingFormat
    End Class
    Public Class GProductType
    End Class
    Public Class GAbstractGContract
    End Class
    Public Class GAbstractGDCComponent
    End Class
    Public Class GCollectionGCustomerType
    End Class
    Public Class GCollectionGProductType
    End Class
    Public Class GCollectionGUnit
    End Class
    Public Class GDGlobal
    End Class
    Public Class GGroup
    End Class
    Public Class GParamTicket
    End Class
    Public Class GPeriod
    End Class
    Public Class GPrice
    End Class
    Public Class GTax
    End Class
    Public Class GContract
    End Class
End Namespace

Namespace GData.GDeclaration
    Public Enum EMoreInfoType
        Photo
        [NULL]
        DATETIME
        moreinfo_string
        Period
        [STRING]
        Bool
        Customer
        [Date]
        File
        InfoList
        Int32
        Int64
        List
        PERFORMANCE
        UInt64
        [BOOLEAN]
        cMITCalendar
        [DATE_]
        IL
        InformationList
        [INTEGER]
        moreinfo_boolean
        moreinfo_date
        moreinfo_link
        moreinfo_list
        PeriodType
        PICTURE
        SERIAL_NUMBER
        Signature
        TIME
    End Enum
    Public Enum EDeliveryNoteProperties
        eDnpNoPayment
        PRINT_YES_INVOICE
        PRINT_YES_TICKET
        SEND_YES_EMAIL
        None
        StrictAddressing
        AskInvoiceAddressee
        OverwriteClientAddress
        eDnpNoB2CCustomer
        eDnpShowAddressee
        eDnpShowCardInfo
        eDnpShowCompanyAddress
        eDnpShowCompanyName
        eDnpShowIdentifier
        eDnpShowReportHeader
        eDnpShowTaxeIdentifier
        TodayDeliveryNote
        Unknown
    End Enum
    Public Enum ECalendarType
        cCLTPeriod
        MI
        Base
        cCLTImmediate
        cCLTMoreInfo
        CreditCard
        [Custom]
        Month
        PeriodType
        SEASON
    End Enum
    Public Enum EContractCUType
        eccutComm
        eccutBedDay
        eccutBlock
        eccutCompany
        eccutReservation
        eccutRide
        eccutSelfPayer
    End Enum
    Public Enum ELinkTicketType
        Mandatory
        [Nothing]
        [Optional]
        Recommended
        TICKET_LINK_SELLING
    End Enum
    Public Enum ECardType
        ctNumericAndLCDTicket
        HomeMiles
        LoyaltyCard
        ctB2CMembership
    End Enum
    Public Enum ERefUnit
        Hour
        Minute
        Second
        Period
    End Enum
    Public Enum ETicketPriceMode
        ManualPrice
        CreditPoint
        ctpmDirect
        ManualUnit
    End Enum
    Public Enum EMoreInfoProcess
        ENone
        None
    End Enum
    Public Enum EPFType
        SALE
        CANCEL
    End Enum
    Public Enum EPriceGroupType
        Discount
        Price
    End Enum
    Public Enum ERetrainingType
        Exchange
        Cancel
    End Enum
    Public Enum ERoundMode
        AwayFromZero
        CurrentPrecision
    End Enum
    Public Enum ESaleValidityRule
        srEnd
        srStart
    End Enum
    Public Enum ETextCode
        STR_FILTERS_BY
        STR_VALUE_BY
    End Enum
    Public Enum ECashDeskAuthorization
        TRANSMISSION_NETWORK
    End Enum
    Public Enum ECashDeskType
        cdtCashDesk
    End Enum
    Public Enum EDataType
        eSalePlace
    End Enum
    Public Enum EDomain
        [TEXT]
    End Enum
    Public Enum EGroupTypeCode
        cGTSCurrent
    End Enum
    Public Enum ERepresentation
        eNumberLabel
    End Enum
    Public Enum ESortOrder
        eData
    End Enum
    Public Enum ETicketPaylaterContractType
        eCTNone
    End Enum
    Public Enum ETicketPermissionType
        Unknown
    End Enum
    Public Enum ETransmissionDirection
        tdReceive
    End Enum
    Public Enum EListLanguage
        None
    End Enum
    Public Enum ETicketSupportType
        None
    End Enum
End Namespace

Namespace GBasic
    Public Class GeneralModule
    End Class
End Namespace
