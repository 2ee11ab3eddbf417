' Stand-in for the maker's GBasic library: its enums.

Namespace GBasic
    ''' <summary>
    ''' The message domains of the cash-desk service's message texts.
    ''' </summary>
    Public Enum MsgSectionEnum
        Gcashdeskservice = 15
    End Enum

End Namespace

Namespace GBasic.GDeclaration
    Public Enum ERoundDoubleMode
        Rounding
    End Enum
End Namespace
