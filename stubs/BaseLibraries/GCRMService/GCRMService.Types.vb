' Stand-in for the maker's GCRMService library: the types 001 names, before their members are written.

Namespace GCRMService
    Public Class GGCRMService
    End Class
End Namespace
