' Stand-in for the maker's GSafe library: the types 001 names, before their members are written.

Namespace GSafe
    Public Class GGSafe
    End Class
    Public Class GSGlobal
    End Class
End Namespace
