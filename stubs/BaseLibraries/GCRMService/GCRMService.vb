' Stand-in for the maker's GCRMService library: the CRM service layer of a cash desk, over the
' customer server of GGCLient. Before login it needs the customer library started; after login (at
' a central cash desk) it opens the CRM session of the cashier, which needs the server linked.
Imports GBasic

Namespace GCRMService

    Public Class GGCRMService
        Private _initBeforeLogin As Boolean

        ''' <summary>
        ''' The company and user of the open CRM session; "" before InitAfterLogin.
        ''' </summary>
        Public Property CompanyId As String = ""
        Public Property UserId As String = ""

        Public Function InitBeforeLogin_ForCashDeskUsing() As Boolean
            _initBeforeLogin = True
            Return True
        End Function

        Public Function InitAfterLogin_ForCashDeskUsing(ByVal companyId As String, ByVal userId As String, ByVal userPassword As String) As Boolean
            Dim gb = New GBGlobal().GB
            If Not _initBeforeLogin OrElse String.IsNullOrEmpty(companyId) OrElse String.IsNullOrEmpty(userId) Then
                gb.Error.InitWithString("CRM service: no login", GBasic.GDeclaration.EErrorLevel.error, "GGCRMService", "InitAfterLogin_ForCashDeskUsing", userId)
                Return False
            End If
            If Not New GGCLient.GGCGlobal().GGC.Reconnect() Then Return False
            Me.CompanyId = companyId
            Me.UserId = userId
            Return True
        End Function
    End Class

End Namespace
