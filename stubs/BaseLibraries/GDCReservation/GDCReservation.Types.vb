' Stand-in for the maker's GDCReservation library: the types 001 names, before their members are written.

Namespace GDCReservation
    Public Class GContract
    End Class
End Namespace
