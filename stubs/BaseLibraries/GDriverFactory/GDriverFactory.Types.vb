' Stand-in for the maker's GDriverFactory library: the types 001 names, before their members are written.

Namespace GDriverFactory
    Public Class GDisplayFactory
    End Class
    Public Class GReaderFactory
    End Class
End Namespace
