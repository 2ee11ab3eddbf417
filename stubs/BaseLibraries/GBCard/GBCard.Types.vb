' Stand-in for the maker's GBCard library: the types 001 names, before their members are written.

Namespace GBCard
    Public Class GSoldProduct
    End Class
    Public Class GDebitParameter
    End Class
    Public Class GCollectionSoldProduct
    End Class
    Public Class GSaleParameterCard
    End Class
    Public Class GCardManagementModel
    End Class
    Public Class GCardCard
    End Class
    Public Class GCreditParameter
    End Class
End Namespace

Namespace GBCard.GDeclaration
    Public Enum ESoldProductType
        NEW_SALE
        PRINTING
    End Enum
End Namespace
