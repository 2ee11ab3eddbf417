' Stand-in for the maker's GBasic library: its enums.

Namespace GBasic
    Public Enum MsgSectionEnum
        Gcashdeskservice
    End Enum
End Namespace

Namespace GBasic.GDeclaration
    Public Enum ERoundDoubleMode
        Rounding
    End Enum
End Namespace
