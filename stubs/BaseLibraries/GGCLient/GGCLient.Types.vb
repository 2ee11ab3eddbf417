' Stand-in for the maker's GGCLient library: the types 001 names, before their members are written.

Namespace GGCLient
    Public Class GSOOrder
    End Class
    Public Class GClient
    End Class
    Public Class GOrder
    End Class
    Public Class GGGCLient
    End Class
    Public Class GMileHisto
    End Class
    Public Class GPaymentOrder
    End Class
    Public Class GBadgeHisto
    End Class
    Public Class GSMIOrder
    End Class
    Public Class GGCGlobal
    End Class
    Public Class GMOrder
        Public Enum StatusEnum
            Pending
            Produced
            InProgress
            Validated
        End Enum
        Public Enum TypeEnum
            Payment
            [Return]
            Sale
        End Enum
    End Class
End Namespace

Namespace GGCLient.GDeclaration
    Public Enum EOrderWorkTable
        Order
        Production
        Basket
        InProgress
        Validated
        WashBasket
    End Enum
    Public Enum EInfoClient
        Photo
        DateNaissance
        Notransfert
    End Enum
    Public Enum EPaymentOrderWorkTable
        InProgress
        Production
        Validated
    End Enum
    Public Enum EMileOperationType
        Purchases
    End Enum
End Namespace
