' Stand-in for the maker's GDevice library: the types 001 names, before their members are written.

Namespace GDevice
    Public Class GRequest
    End Class
    Public Class GGDevice
    End Class
    Public Class GPrinter
    End Class
    Public Class GRTicketCode
    End Class
    Public Class GDisplayDriver
    End Class
    Public Class GFiscalDeviceParams
    End Class
    Public Class GTskPrinting
        Public Enum StartModeEnum
            AutoPrint
        End Enum
    End Class
    Public Class GDevGlobal
    End Class
    Public Class GDisplay
    End Class
    Public Class GPTLink
    End Class
End Namespace

Namespace GDevice.GDeclaration
    Public Enum ERequestStatus
        UNPROCESSABLE_SUPPORT
        CANCELING
        MEDIA_RETRY
        SUPPORT_ADDED
        CANCELED
        Done
        INITIALIZED
        TEMPORARY_UNPROCESSABLE_SUPPORT
        INVALID_NUMBERING
        START_PRINTING
        STValCancel
        Waiting
        WAITING_FOR_DEVICE_FEEDBACK
        Encoding
        FeederEmpty
        HopperEmpty
        InProcess
        PRINTER_ERROR
        Printing
        rqAcc
        rqSsusp
        StoppedByUser
        SUPPORT_ACTION_REFUSED
        SUPPORT_ACTION_TIMEOUT
        SUPPORT_DISABLED
        TRASHCAN_FULL
        UNKNOWN_CARDS
        WRITE_ERROR
    End Enum
    Public Enum EChipType
        ctRFID
        Unknown
        Rfid
        TAM_IB
        VirtualCard
    End Enum
    Public Enum SupportTypeEnum
        ISSUING
        CANCELLATION
        Card
        Paper
        Ticket
    End Enum
    Public Enum ERequestType
        PRINTING
        POSSESOR_CANCELING
        Recycle
    End Enum
    Public Enum MediaTypeEnum
        None
        MagneticCard
        ChipCard
    End Enum
    Public Enum NotifyNotSecureEnum
        NotifyInformation
        NotifyWarning
    End Enum
    Public Enum EPaperSource
        None
    End Enum
    Public Enum EPrinterType
        DUPLICATE
    End Enum
    Public Enum EReaderType
        ReaderWriter
    End Enum
End Namespace
