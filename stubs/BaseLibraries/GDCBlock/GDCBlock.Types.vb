' Stand-in for the maker's GDCBlock library: the types 001 names, before their members are written.

Namespace GDCBlock
    Public Class GContract
    End Class
End Namespace
