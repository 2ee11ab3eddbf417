' Stand-in for the maker's GSafe library: the holder and the Init that 001 calls at start.

Namespace GSafe

    Public Class GSGlobal
        Private Shared ReadOnly _gsa As New GGSafe

        Public ReadOnly Property GSA As GGSafe
            Get
                Return _gsa
            End Get
        End Property
    End Class

    Public Class GGSafe
        Public Function Init() As Boolean
            Return True
        End Function
    End Class

End Namespace
