' Stand-in for the maker's GDCBedDay library: the types 001 names, before their members are written.

Namespace GDCBedDay
    Public Class GContract
    End Class
End Namespace
