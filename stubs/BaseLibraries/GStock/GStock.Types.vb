' Stand-in for the maker's GStock library: the types 001 names, before their members are written.

Namespace GStock
    Public Class GCapacity
    End Class
    Public Class GFlow
    End Class
    Public Class GContingent
    End Class
    Public Class GGStock
    End Class
    Public Class GStock
    End Class
    Public Class GCollectionGStock
    End Class
    Public Class GArticleTicket
    End Class
    Public Class GOwner
    End Class
End Namespace

Namespace GStock.GDeclaration
    Public Enum EFlowType
        cStockFLow_Sale
        OUT
    End Enum
End Namespace
