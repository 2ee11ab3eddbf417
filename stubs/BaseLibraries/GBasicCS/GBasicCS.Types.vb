' Stand-in for the maker's GBasicCS library: the types 001 names, before their members are written.

Namespace GBasicCS
    Public Class TraceLevel
    End Class
    Public Class GTrace
    End Class
    Public Enum TraceSourceEnum
        FP
        GCashDeskService
    End Enum
    Public Class GG7
    End Class
    Public Class Tool
    End Class
End Namespace
