' Stand-in for the maker's GDCComm library: the types 001 names, before their members are written.

Namespace GDCComm
    Public Class GContract
    End Class
End Namespace
