' Stand-in for the maker's GDCRide library: the types 001 names, before their members are written.

Namespace GDCRide
    Public Class GContract
    End Class
End Namespace
