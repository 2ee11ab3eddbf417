' Stand-in for the maker's DAO library: the types 001 names, before their members are written.

Namespace DAO
    Public Class Recordset
    End Class
End Namespace
