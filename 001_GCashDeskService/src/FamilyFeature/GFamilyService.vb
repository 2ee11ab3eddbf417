' Turns a family Id into the cash-desk family view. It loads the full family view through
' FamilyServiceManager with the login converted by GetServicesLogin, then copies its Id and Name.
' It returns Nothing for a Nothing login, a Nothing or empty Id, or any loaded view that is not a
' CRMServices FamilyView.
Imports Skidata.CashDeskServices
Imports Skidata.CRMServices
Imports Skidata.Services

Namespace FamilyFeature

    Public Class GFamilyService
        Inherits FamilyService

        Private Sub New()
            MyBase.New()
        End Sub

        Private Shared _myInstance As GFamilyService
        Public Shared ReadOnly Property MyInstance() As GFamilyService
            Get
                If (_myInstance Is Nothing) Then
                    _myInstance = New GFamilyService
                End If
                Return _myInstance
            End Get
        End Property

        Public Overrides Function GetFamily(login As LoginView, familyId As String) As Skidata.CashDeskServices.FamilyView
            If login Is Nothing OrElse String.IsNullOrEmpty(familyId) Then
                Return Nothing
            End If

            Dim baseView As BaseView = Skidata.CRMServices.FamilyServiceManager.MyInstance.GetFullView(login.GetServicesLogin(), familyId)

            ' TypeOf is False for Nothing, so this check alone guards the DirectCast below.
            If Not baseView Is Nothing AndAlso TypeOf baseView Is Skidata.CRMServices.FamilyView Then
                With DirectCast(baseView, Skidata.CRMServices.FamilyView)
                    Return New Skidata.CashDeskServices.FamilyView(.Id, DirectCast(baseView, Skidata.CRMServices.FamilyView).Name)
                End With
            End If

            Return Nothing
        End Function

    End Class

End Namespace
