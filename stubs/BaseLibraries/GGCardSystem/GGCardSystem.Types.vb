' Stand-in for the maker's GGCardSystem library: the types 001 names, before their members are written.

Namespace GGCardSystem
    Public Class GGGCardSystem
    End Class
    Public Class GCSGlobal
    End Class
    Public Class GDeclaration
        Public Enum ECardSystem
            HomeMiles
        End Enum
    End Class
End Namespace
