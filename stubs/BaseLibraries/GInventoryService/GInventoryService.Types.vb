' Stand-in for the maker's GInventoryService library: the types 001 names, before their members are written.

Namespace GInventoryService
    Public Class GAction
    End Class
    Public Class GGInventoryService
    End Class
End Namespace
