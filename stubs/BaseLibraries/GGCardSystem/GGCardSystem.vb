' Stand-in for the maker's GGCardSystem library: the card systems the cash desk works with
' (the miles of the CRM) and the cashier right of the manual cash drawer.
Namespace GGCardSystem

    Public Class GCSGlobal
        Private Shared ReadOnly _ggcs As New GGGCardSystem

        Public ReadOnly Property GGCS As GGGCardSystem
            Get
                Return _ggcs
            End Get
        End Property
    End Class

    Public Class GGGCardSystem
        Public Function Init() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Nothing depends on the cashier here.
        ''' </summary>
        Public Sub InitAfterConnect(ByVal cashier As GData.GCashier)
        End Sub
    End Class

    Public Module GCardSystemModule
    End Module

End Namespace

Namespace GGCardSystem.GDeclaration

    ''' <summary>
    ''' The card system of a badge (GGCLient.GBadgeHisto.CardSystemCode).
    ''' </summary>
    Public Enum ECardSystem
        None = 0
        HomeMiles = 1
    End Enum

End Namespace
