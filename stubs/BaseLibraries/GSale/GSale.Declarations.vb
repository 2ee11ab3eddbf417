' Stand-in for the maker's GSale library: its enums. The numbers of EOperation are stored in the
' journal and read by the cash desk's own SQL (cancellations are 4 and 10); the names that stand
' for the same kind of operation share one number.

Namespace GSale.GDeclaration

    Public Enum EOperation
        ''' <summary>The header of a transaction; while it is the last operation the transaction is empty.</summary>
        Transaction = 1
        MTRANSACT = 1
        BeginTrans = 1
        Login = 1
        OP_HEADER_COMMAND = 1
        ShOrderWithoutPayment = 1
        MoveToCaddy = 1
        ''' <summary>The header while it is the last one: the transaction's voucher is asked there.</summary>
        eotaa_Voucher = 1
        ''' <summary>A main sale line.</summary>
        TicketSales = 2
        Sale = 2
        ''' <summary>A line that spends miles is a sale line; Refundment is its refund.</summary>
        Debit = 2
        ''' <summary>A line sold with a main line (MainInternalRef).</summary>
        LinkSales = 3
        PartialSale = 3
        TICKET_LINK = 3
        ''' <summary>A cancellation with refund; the cancellations report reads 4 and 10.</summary>
        CANCEL_WITH_REFUND = 4
        CANCEL_SALE = 4
        Annulation = 4
        ''' <summary>A refunded line (basket refund) and its links.</summary>
        Basket = 5
        aRefund = 5
        Refundment = 5
        LinkRefund = 6
        ''' <summary>Order vouchers: sale, link, refund, link refund.</summary>
        Order = 7
        DepositFridge = 8
        FridgeClear = 9
        CANCEL_WITHOUT_REFUND = 10
        CANCEL_CREDIT = 10
        DepositFridgeClose = 11
        ''' <summary>Payments; a refund is a payment of a negative amount.</summary>
        Payment = 12
        ShClosePayment = 12
        OP_CUSTOMERAMOUNT = 12
        eoPAIDIN = 12
        ''' <summary>A payment the order feature books for an order.</summary>
        CreditCard = 12
        Refund = 13
        ShClosePaymentAY = 13
        OP_SELLERAMOUNT = 13
        Reversal = 13
        eoINVOICE = 15
        CashMovement = 16
        DEBIT_SALE = 17
        SERVICE_SALE = 18
        GOODS_SALE = 19
        RENEWAL = 20
        OP_CAUTION = 21
        OP_CAUTIONRETURN = 22
        cCiDeposit = 23
        cCoDeposit = 24
        cCiRent = 25
        cCoRent = 26
        cCiSaleRent = 27
        cCoSaleRent = 28
        cRentAndCash = 29
        cSaleRentAndCash = 30
        cCoSaleFreeProduct = 31
        cSaleFreeProductAndCash = 32
        ''' <summary>Ticket replacement: a cancellation, a replacement, the ticket after it.</summary>
        cTKSCancelATicket = 44
        cTKSReplaceTicket = 33
        cTKSTicketAfterReplace = 34
        TicketAfterCancel = 35
        DEPOSED = 36
        BOOKED = 37
        USED = 38
        MODIFIED = 39
        ''' <summary>Journal notes that are not sold: an issuing error, an information.</summary>
        Feedback = 40
        Info = 41
        PRICE = 42
        STOCK_INITIALISATION = 43
    End Enum

    ''' <summary>
    ''' Which operations of a transaction a search returns.
    ''' </summary>
    Public Enum FindFirstSOperationFromTransactionModeEnum
        ''' <summary>Every operation, header and payments included, in journal order.</summary>
        All = 0
        eAll = 0
        ffsofro_All = 0
        AllOperations = 0
        modeLastAccessed = 0
        CenterCashStateOrLockKeyOrTransactionNumberRotationOrTerminalCashStateChangeNumberOrTransactionCode = 0
        ''' <summary>Every operation, last first.</summary>
        Descending = 1
        ''' <summary>The product lines only (no header, payment or note), inserted lines included.</summary>
        OnlySOperations = 2
        IncludeAllInsertOperation = 2
        SOTM_Normal = 2
        ONLY_PRINTING = 2
        ''' <summary>Cancellations and the lines that carry errors.</summary>
        Cancelled_sales_including_error_sales = 3
        ''' <summary>Every operation but the cancellations: the header, the lines and the payments.</summary>
        Other_sales = 4
    End Enum

    ''' <summary>
    ''' The state of a shift: a set of bits. A new, open shift has none.
    ''' </summary>
    <Flags()>
    Public Enum ECashStateStatus
        [NEW] = 0
        eCSSOpen = 0
        CLOSED_COMPLETE = 1
        ISSUE_DONE = 2
        ZDISSUE_DONE = 4
        SHIFT_ADJUSTED = 8
        ShiftMovAY = 16
        ''' <summary>Not read yet; no shift carries it.</summary>
        esUndefined = 128
    End Enum

    <Flags()>
    Public Enum CancelSOperationOptionsEnum
        NoOptions = 0
        CopyNumFirstTicket = 1
        ComputeNewNumFirst = 2
        CopyCashDeskValidityDate = 4
    End Enum

    <Flags()>
    Public Enum CancelTransactionOptionsEnum
        NO_COMMIT_TRANSACTION = 1
        PRINT_NOPRINT_TICKET = 2
        ENTER_PERMISSION = 4
        B2B_MODIFICATION = 8
    End Enum

    Public Enum CancelSOperationModeEnum
        ''' <summary>A cancellation line and a new copy of the original line.</summary>
        ReplaceBothOriginalAndCancellation = 0
        ''' <summary>A cancellation line only.</summary>
        ReplaceOnlyCancellation = 1
        ''' <summary>No cancellation: a note records that the line's issuing errors are cancelled.</summary>
        AddOnlyError = 2
    End Enum

    ''' <summary>
    ''' The login an auto-logon string asks for; the encryptor and the decryptor name the same
    ''' numbers differently.
    ''' </summary>
    Public Enum AutoLogonModeEnum
        Unused = 0
        GuestLogin = 1
        SaleProfileLogin = 2
        ProfileOnly = 2
        UserLogin = 3
        ProfileAndUser = 3
    End Enum

End Namespace
