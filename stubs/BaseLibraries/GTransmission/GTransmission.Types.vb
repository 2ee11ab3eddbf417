' Stand-in for the maker's GTransmission library: the types 001 names, before their members are written.

Namespace GTransmission
    Public Class GTransmissionModel
        Public Enum CheckReceiveStatus
            [Error]
            HasData
        End Enum
    End Class
    Public Class GGTransmission
    End Class
    Public Class GTransmissionConfig
    End Class
    Public Class GTGlobal
    End Class
    Public Class GDeclaration
        Public Enum ECurrentTransmission
            cnNetwork
        End Enum
    End Class
End Namespace
