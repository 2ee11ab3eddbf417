' Stand-in for the maker's GPLApplication library: the types 001 names, before their members are written.

Namespace GPLApplication
    Public Class GGPLApplication
    End Class
    Public Enum ApplicationEnum
        CSharpLibraryTest
    End Enum
End Namespace
