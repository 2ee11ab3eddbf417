' Stand-in for the cash-desk host's service contracts: the enums of the cash-desk services.
Namespace Skidata.CashDeskServices

    Public Enum LoginModeEnum
        LoginUI
        LoginEmployee
        LoginSupervisor
        CancelOnly
        Reporting
        B2BInitLogin
        B2CInitLogin
        StockInventoryInitLogin
        BeforePermute
        BeforeSale
        AfterSale
        ClosingSaleProfile
        LoginLogout
        CashDeskMode
        ManagerMode
        SingleScreenCashDesk
        CASHIER
        ONLINE_CALL
        SALE
        CashDesk
        Supervisor
        User
        shiftOperation
        reconciliation
        AnonymousLogin
        SaleProfileLogin
        UserLogin
        Kiosk
        Attendant
    End Enum

    Public Enum LoginFunctionEnum
        GetLoginRight
        GetAutoLogon
        GetSaleProfiles
        GetPreferences
        GetSupervisors
    End Enum

    Public Enum LoginValidationValueEnum
        Accepted
        SaleProfileIsNotValid
        SaleProfilePasswordIsNotValid
        DateOutOfSeason
        CompanyIsNotValid
        UserIsNotValid
        UserPasswordIsNotValid
    End Enum

    Public Enum ShiftFunctionEnum
        SAdjDeleteDate
        SAdjAddDate
        SAdjUpdateDate
        SAdjUpdatePayment
    End Enum

    Public Enum TransactionFunctionEnum
        Cancel = 1
        ModifyComponent
        Discount
        FinishTransactionQuote
    End Enum

    Public Enum TransactionCancellationModeEnum
        NOPRINT_WITHOPERATION
        NOPRINT_WITHPERMISSION
        PRINT_WITHPERMISSION
    End Enum

    <Flags>
    Public Enum ProductCancellationModeEnum
        Financial = 1
        Issuing = 2
        ReplaceAllTickets = 4
        Quantity = 8
        PERMISSION_NUMBER = 16
    End Enum

    Public Enum ProductOperationTypeEnum
        Sale = 0
        Sales = 0
        Product = 0
        Add = 0
        AddedProduct = 0
        Cancellation = 1
        DeletedProduct = 1
        Cancel = 1
        Reloading = 2
        Refund = 3
        BasketRefund = 4
    End Enum

    Public Enum ProductOperationDeletionModeEnum
        None
        NotAuthorized
        PhysicalOrLogical
    End Enum

    Public Enum ProductFunctionEnum
        DepositProduct
        PriceCategory
        ProductQuantity
        PriceAmount
        ValidityEndDate
    End Enum

    Public Enum ProductTypeFilterEnum
        AllProductTypes
    End Enum

    Public Enum B2BCustomerFunctionEnum
        SaleToContractCustomer
        AdjustContractCustomer
        ReservationToSell
        ReservationToBook
        SelectB2BCustomer
        Indefinite
        TermList
        TermBook
    End Enum

    Public Enum DataCarrierActionTypeEnum
        Normal
        Immediate
        eDCASync
        eDCATransaction
    End Enum

    Public Enum DataCarrierFunctionEnum
        Recycle
    End Enum

    Public Enum IssuingFunctionEnum
        Issuing
        DuplicateOnDemand
        Report
        Indefinite
        [Next]
    End Enum

    Public Enum IssuingStatusEnum
        None
        NotStarted
        Issuing
        Issued
        InError
        NotNeeded
    End Enum

    <Flags>
    Public Enum IssuingStatusManagementModeEnum
        None = 0
        ToBeManaged = 1
        Retry = 2
        MediaRetry = 4
        Ignore = 8
        Cancel = 16
    End Enum

    Public Enum IssuingAutomaticModeEnum
        None
        Automatic
        Indefinite
    End Enum

    Public Enum InvoiceProductionModeEnum
        None = 0
        Off = 0
        TICKET = 1
        INVOICE = 2
        EMAIL = 3
        INVOICE_EMAIL = 4
        TICKET_EMAIL = 5
        TICKET_INVOICE = 6
        ALL = 7
    End Enum

    Public Enum CashDrawerFunctionEnum
        OpenCashDrawer
    End Enum

    Public Enum ElectronicPaymentStatusEnum
        NotRequired
        Required
        Busy
        Ready
        [Error]
        ErrorWithRecovery
    End Enum

    Public Enum ActionPadRoleEnum
        CashDeskPad
        ShiftHistoryPad
        PaymentPad
        FavoritePad
        DataCarrierPage
        BigPage
        BigPageWithoutHeader
        BigPageWithoutHeaderNeutral
        BigPageWithoutHeaderParent
        BigPageWithoutHeaderParentNeutral
        BigPageWithoutNeutral
        BigPageWithoutParent
        BigPageWithoutParentNeutral
        MediumPage
        MediumPageWithoutHeader
        MediumPageWithoutHeaderNeutral
        MediumPageWithoutHeaderParent
        MediumPageWithoutHeaderParentNeutral
        MediumPageWithoutNeutral
        MediumPageWithoutParent
        MediumPageWithoutParentNeutral
        SmallPage
        SmallPageWithoutHeader
        SmallPageWithoutHeaderNeutral
        SmallPageWithoutHeaderParent
        SmallPageWithoutHeaderParentNeutral
        SmallPageWithoutNeutral
        SmallPageWithoutParent
        SmallPageWithoutParentNeutral
        SmallPageWithNP
        SmallPageWNPH
        SmallPageWNPHN
        SmallPageWNPHP
        SmallPageWNPHPN
        SmallPageWNPN
        SmallPageWNPP
        SmallPageWNPPN
    End Enum

    Public Enum ActionPadActionEnum
        CashDeskPadObjectMove
        CashDeskPadObjectResize
        PaymentPadObjectMove
        PaymentPadObjectResize
        ReturnPadObjectMove
        ReturnPadObjectResize
        ShiftHistoryPadObjectMove
        ShiftHistoryPadObjectResize
        [Key]
        ChangeToTicketList
        ExitIfOneTicketList
        AddTicketList
        ChangeToCustomer
        User
        Member
    End Enum

    Public Enum XmlMediumEnum
        XMLMEDIUMHGC
    End Enum

    Public Enum PreferenceAutologonModeEnum
        None
        CashDeskOnly
        Both
    End Enum

    Public Enum OnlineServiceStatusEnum
        NoPermitted
    End Enum

End Namespace
