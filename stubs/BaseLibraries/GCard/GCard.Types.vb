' Stand-in for the maker's GCard library: the types 001 names, before their members are written.

Namespace GCard
    Public Class GGCard
    End Class
    Public Class GCGlobal
    End Class
End Namespace
