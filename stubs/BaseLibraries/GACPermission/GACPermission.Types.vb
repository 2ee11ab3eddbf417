' Stand-in for the maker's GACPermission library: the types 001 names, before their members are written.

Namespace GACPermission
    Public Class GGACPermission
    End Class
End Namespace
