' Stand-in for the maker's GGGUISale library: the types 001 names, before their members are written.

Namespace GGGUISale
    Public Class GSCashStateControl
    End Class
    Public Class GGGGUISale
    End Class
    Public Class GSCashdesk
    End Class
    Public Class GUISaleGlobal
    End Class
End Namespace
