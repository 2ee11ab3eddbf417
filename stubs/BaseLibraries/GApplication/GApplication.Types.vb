' Stand-in for the maker's GApplication library: the types 001 names, before their members are written.

Namespace GApplication
    Public Class GCashDrawer
    End Class
End Namespace
