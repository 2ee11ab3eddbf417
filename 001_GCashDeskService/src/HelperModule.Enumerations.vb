Imports Microsoft.VisualBasic

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Skidata.CashDeskServices
Imports GBasic
Imports GGCLient
Imports GBCard
Imports Skidata.ConfiguratorServices
Imports GCard
Imports GGCardSystem
Imports GSale
Imports GReport
Imports GData
Imports GBasicCS
Imports GBasic.cDBBase
Imports Skidata.CRMServices

Partial Module HelperModule

#Region "Classe"

#Region "Enumeration"

    ''' <summary>
    ''' Enumeration du mode caisse en cours
    ''' </summary>
    Friend Enum OrderModeEnum
        ''' <summary>
        ''' None is 0, the default of this type, so an OrderModeEnum field never assigned reads as
        ''' None. Capture, Print and BasketFiller follow as 1, 2 and 3.
        ''' </summary>
        None
        Capture
        Print
        BasketFiller
    End Enum

    ''' <summary>
    ''' Enumeration des traductions utilisées pour la création des rapports.
    ''' </summary>
    Friend Enum LocalizationEnum
        ''' <summary>
        ''' Values up to 79 are set explicitly, so moving a line keeps its number. Changing a number
        ''' changes which label that member keys.
        ''' </summary>
        Payment = 0
        Refund = 1
        Cashier = 2
        SaleProfile = 3
        TransactionNumber = 4
        OperationNumber = 5
        OperationDate = 6
        B2BCustomer = 7
        B2CCustomer = 8
        Product = 9
        PaymentType = 10
        PriceCategory = 11
        Quantity = 12
        PrintedQuantity = 13
        FirstTicketNumber = 14
        UnitPrice = 15
        CurrencyAmount = 16
        Amount = 17
        AdditionalProductAmount = 18
        TaxRate = 19
        ''' <summary>
        ''' No member takes 21, so a value of 21 converted to this enum has no name. Deposit follows
        ''' at 22.
        ''' </summary>
        Validity = 20
        ''' <summary>
        ''' Dépot
        ''' </summary>
        ''' <remarks>Non utilisé</remarks>
        Deposit = 22
        ''' <summary>
        ''' Produit secondaire
        ''' </summary>
        ''' <remarks>Non utilisé</remarks>
        AdditionalProducts = 23
        ''' <summary>
        ''' Attributs
        ''' </summary>
        ''' <remarks>Non utilisé</remarks>
        AdditionalAttributes = 24
        ''' <summary>
        ''' Operation de vente
        ''' </summary>
        ''' <remarks>Non utilisé depuis le passage de R14 à R15, traduction sans accent en .rpt</remarks>
        SaleOperation = 25
        ''' <summary>
        ''' Operation de paiement
        ''' </summary> 
        ''' <remarks>Non utilisé depuis le passage de R14 à R15, traduction sans accent en .rpt</remarks>
        PaymentOperation = 26
        Features = 27
        ''' <summary>
        ''' Données supplémentaires
        ''' </summary> 
        ''' <remarks>Non utilisé depuis le passage de R14 à R15, traduction sans accent en .rpt</remarks>
        AdditionalData = 28
        ''' <summary>
        ''' Informations générales
        ''' </summary>
        ''' <remarks>Not yet traduced in .rpt</remarks>
        GeneralData = 29
        ''' <summary>
        ''' Operations
        ''' </summary> 
        Operations = 30
        ''' <summary>
        ''' Imprime
        ''' </summary>
        Printed = 31
        CashDesk = 32
        Identification = 33
        ''' <summary>
        ''' Filtre
        ''' </summary>
        Filter = 34
        ''' <summary>
        ''' Valeur de filtre
        ''' </summary>
        FilterValue = 35
        FirstOperationDate = 36
        LastOperationDate = 37
        TotalAmount = 38
        ''' <summary>
        ''' No member takes 39. Voucher comes after TotalAmount at 40.
        ''' </summary>
        Voucher = 40
        Transaction = 41
        Adjustment = 42
        AccountingDate = 43
        Shift = 44
        Label = 45
        ''' <summary>
        ''' Premier ticket annulé
        ''' </summary>
        CancelledFirstTicketColumn = 46
        GrandTotal = 47
        SaleDate = 48
        Domain = 49
        Code = 50
        SaleCashDesk = 51
        ''' <summary>
        ''' Caisse d'annulation
        ''' </summary>
        CancellationCashDesk = 52
        ''' <summary>
        ''' This key is separate from CancelledFirstTicketColumn at 46, so the two can carry
        ''' different labels.
        ''' </summary>
        CancelledFirstTicket = 53
        AdminUserName = 54
        OperationType = 55
        MainSaleOperation = 56
        LinkedSaleOperation = 57
        PositionNumber = 58
        '#4486 - ajout
        HourColumn = 59
        ProductionColumn = 60 '%woElse% = product
        ProductColumn = 61 '%woElse% = entry category
        PriceCategoryColumn = 62 '%woElse% = reduction category
        B2CCustomerColumn = 63 '%woElse% = invitation

        '#5280 - ajout
        AmountColumn = 64 '%woElse% = product

        '#5515
        OrderCode = 65 '%woElse% = Order Number
        OrderTransactionLabel = 66 '%woElse% = ORDER_SALEON
        OrderPaymentTransactionLabel = 67 '%woElse% = ORDERONLINEPAYREF_SALEON

        '#5421
        NumberOfUnit = 68 '%woElse% = people

        PageTranslation = 69 '%woElse% = Page
        OfTranslation = 70 '%woElse% = of

        '#5478-VALUE TRANSLATION (TRUE,FALSE)
        TrueAttributeValue = 71
        FalseAttributeValue = 72

        '5662 Validationtranslation
        AttributeValidationInvalidCast = 73
        AttributeValidationLenghtGreaterThanMax = 74
        AttributeValidationLengthLowerThanMin = 75
        AttributeValidationValueGreaterThanMax = 76
        AttributeValidationValueLowerThanMin = 77
        AttributeValidationValueNotInList = 78
        AttributeValidationValueNotMatchRegExp = 79

        ''' <summary>
        ''' No member holds 80. From here the values are implicit, each one more than the line
        ''' above: ReducedInvoice is 82, HDate 89 and ExpiryDate 133. Inserting or removing a line
        ''' in this run renumbers every member below it.
        ''' </summary>
        StandardInvoice = 81
        ReducedInvoice
        B2BCustomerInvoice
        OrderInvoice
        Addressee
        Sender
        HDeliveryNote
        HOrder
        HDate
        HB2BCustomer
        HB2CCustomer
        HReference
        HPage
        DReference
        DDesignation
        DTicketNumber
        DStart
        DEnd
        DQuantity
        DUnitPrice
        DUnitPriceWithoutTax
        DTax
        DAmount
        DAmountWithoutTax
        TaxesCalculation
        HTax
        HTotalTaxFree
        HTotalTax
        FTotalTaxFree
        FTotalTax
        FTotalTTC
        FTotal
        PaymentDetail
        HPaymentType
        HAmount
        BankReference
        HOrderInvoice
        Delivery
        HomeDelivery
        CapitalCompany
        SiretCompany
        ActivityCompany
        TaxIdCompany
        MilesDetail
        PreviousMiles
        CreditMiles
        DebitMiles
        NextMiles
        InitCashDesk
        IssuingMedium
        SupervisorColumn
        HQuoteInvoice
        ''' <summary>
        ''' This is the highest value, 133. A member appended after it gets 134 without touching the
        ''' existing numbers.
        ''' </summary>
        ExpiryDate
    End Enum

#End Region

#End Region

#Region "Structure"

#End Region

#Region "Fonctions"

#End Region

#Region "Fonctions Inline"

#End Region

End Module
