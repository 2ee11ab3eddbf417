' Stand-in for the maker's GBasic library: GeneralModule, the cashier of a user id and the
' cashier rights the callers name through constants (kept with GData, whose cashiers it reads).

Namespace GBasic

    Public Module GeneralModule
        ''' <summary>
        ''' The right to open the cash drawer by hand.
        ''' </summary>
        Public Const SSManualCashDrawer As String = "SSManualCashDrawer"

        ''' <summary>
        ''' The cashier of a user id ("company;code"); Nothing, with the error set, when unknown.
        ''' </summary>
        Public Function GetGCashier(ByVal userId As String) As GData.GCashier
            Return GData.GDataProxy.GetCashier(userId)
        End Function
    End Module

End Namespace
