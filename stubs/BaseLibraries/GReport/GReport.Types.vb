' Stand-in for the maker's GReport library: the types 001 names, before their members are written.

Namespace GReport
    Public Class GRSTermBook
    End Class
    Public Class GGReport
    End Class
    Public Class GRSFreeBook
    End Class
    Public Class GRSSaleBook
    End Class
    Public Class GRSListTerm
    End Class
    Public Class GRCashState
    End Class
    Public Class GRSListPayment
    End Class
    Public Class GRSRecycledKeycard
    End Class
    Public Class GRGlobal
    End Class
    Public Class GReportCashState
    End Class
    Public Class GReportSFreeBook
    End Class
    Public Class GReportSListPayment
    End Class
    Public Class GReportSListTerm
    End Class
    Public Class GReportSRecycledKeycard
    End Class
    Public Class GReportSSaleBook
    End Class
    Public Class GReportSTermBook
    End Class
End Namespace
