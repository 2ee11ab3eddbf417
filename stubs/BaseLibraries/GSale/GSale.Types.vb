' Stand-in for the maker's GSale library: the types 001 names, before their members are written.

Namespace GSale
    Public Class GSOperation
    End Class
    Public Class GGSale
    End Class
    Public Class GSCashState
    End Class
    Public Class GSError
        Public Enum SErrorSource
            Cancel
            ssrSale
            Abort
            FROM_OPERATION
        End Enum
    End Class
    Public Class GSSaleSupport
    End Class
    Public Class GSSaleMoreInfo
    End Class
    Public Class GAutoLogonDecryptor
    End Class
    Public Class GAutoLogonEncryptor
    End Class
    Public Class GSPaymentMoreInfo
    End Class
    Public Class GSRecycledKeycard
    End Class
    Public Class GCollectionGSOperation
    End Class
    Public Class GSLGlobal
    End Class
End Namespace

Namespace GSale.GDeclaration
    Public Enum EOperation
        Transaction
        OP_HEADER_COMMAND
        Payment
        Sale
        Refund
        CANCEL_WITH_REFUND
        CreditCard
        eotaa_Voucher
        MTRANSACT
        OP_CUSTOMERAMOUNT
        OP_SELLERAMOUNT
        Refundment
        BOOKED
        DEPOSED
        Login
        MODIFIED
        USED
        Annulation
        aRefund
        Basket
        BeginTrans
        CANCEL_CREDIT
        CANCEL_SALE
        CANCEL_WITHOUT_REFUND
        CashMovement
        cCiDeposit
        cCiRent
        cCiSaleRent
        cCoDeposit
        cCoRent
        cCoSaleFreeProduct
        cCoSaleRent
        cRentAndCash
        cSaleFreeProductAndCash
        cSaleRentAndCash
        cTKSCancelATicket
        cTKSReplaceTicket
        cTKSTicketAfterReplace
        Debit
        DEBIT_SALE
        DepositFridge
        DepositFridgeClose
        eoINVOICE
        eoPAIDIN
        Feedback
        FridgeClear
        GOODS_SALE
        Info
        LinkRefund
        LinkSales
        MoveToCaddy
        OP_CAUTION
        OP_CAUTIONRETURN
        Order
        PartialSale
        PRICE
        RENEWAL
        Reversal
        SERVICE_SALE
        ShClosePayment
        ShClosePaymentAY
        ShOrderWithoutPayment
        STOCK_INITIALISATION
        TICKET_LINK
        TicketAfterCancel
        TicketSales
    End Enum
    Public Enum FindFirstSOperationFromTransactionModeEnum
        All
        OnlySOperations
        Descending
        modeLastAccessed
        ONLY_PRINTING
        Cancelled_sales_including_error_sales
        IncludeAllInsertOperation
        Other_sales
        AllOperations
        CenterCashStateOrLockKeyOrTransactionNumberRotationOrTerminalCashStateChangeNumberOrTransactionCode
        eAll
        SOTM_Normal
    End Enum
    Public Enum ECashStateStatus
        CLOSED_COMPLETE
        ShiftMovAY
        SHIFT_ADJUSTED
        ISSUE_DONE
        ZDISSUE_DONE
        eCSSOpen
        esUndefined
        [NEW]
    End Enum
    Public Enum CancelSOperationOptionsEnum
        ComputeNewNumFirst
        CopyCashDeskValidityDate
        CopyNumFirstTicket
        NoOptions
    End Enum
    Public Enum CancelTransactionOptionsEnum
        B2B_MODIFICATION
        ENTER_PERMISSION
        NO_COMMIT_TRANSACTION
        PRINT_NOPRINT_TICKET
    End Enum
    Public Enum AutoLogonModeEnum
        GuestLogin
        SaleProfileLogin
        UserLogin
    End Enum
    Public Enum CancelSOperationModeEnum
        AddOnlyError
        ReplaceBothOriginalAndCancellation
        ReplaceOnlyCancellation
    End Enum
End Namespace

Namespace GSale.GPaymentDeclaration
    Public Class GPT
    End Class
End Namespace
