' Resolves which business (B2B) customer belongs to a product operation through the operation's
' private (B2C) customer. Each of the three overrides follows the same chain: B2C customer id,
' then the B2C customer view from the manager, then its B2BCustomerId, then the contract customer
' from HelperModule, then a B2C validation from GB2CCustomerService. At the end of the chain, the
' customer view is fetched, or a given B2B customer is checked against it. Any broken link makes
' the method return Nothing.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace B2CCustomerFeature
    Public Class GB2BCustomerService
        Inherits B2BCustomerService

        ''' <summary>
        ''' Message domain used by FindMessage for this service's error texts.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 26

        Private Shared _myInstance As GB2BCustomerService

        Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Sub New()

        End Sub

#Region "Public"

        ''' <summary>
        ''' Lazily built singleton, since the constructor is private.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance As GB2BCustomerService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GB2BCustomerService()
                End If
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Returns a one-element array holding the B2B customer whose id is rebuilt from the
        ''' contract customer's company code and code, or Nothing when any step of the chain fails.
        ''' </summary>
        Public Overrides Function GetB2BCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView()
            Dim myClient As New GGCLient.GClient()
            If (Not productOperation Is Nothing) AndAlso (Not String.IsNullOrEmpty(productOperation.B2CCustomerId)) Then
                Dim b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, productOperation.B2CCustomerId)
                If Not b2cCustomer Is Nothing Then
                    Dim b2bCustomerId = b2cCustomer.B2BCustomerId
                    If (Not String.IsNullOrEmpty(b2bCustomerId)) Then
                        Dim contractCustomer = HelperModule.GetGContractCustomer(b2bCustomerId)
                        If (Not contractCustomer Is Nothing) Then
                            Dim validation = GB2CCustomerService.MyInstance.ValidateB2CCustomer(login, shift, transaction, productOperation, b2cCustomer)
                            ' A Nothing validation counts as a pass, just like a True value.
                            If (validation Is Nothing) OrElse (validation.Value) Then
                                Return New B2BCustomerView() {B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(contractCustomer.CompanyCode, contractCustomer.Code))}
                            End If
                        End If
                    End If
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Follows the same chain as GetB2BCustomers but returns the single view itself, so the
        ''' preferred customer is the only one offered.
        ''' </summary>
        Public Overrides Function GetPreferredB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView
            Dim myClient As New GGCLient.GClient()
            If (Not productOperation Is Nothing) AndAlso (Not String.IsNullOrEmpty(productOperation.B2CCustomerId)) Then
                Dim b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, productOperation.B2CCustomerId)
                If Not b2cCustomer Is Nothing Then
                    Dim b2bCustomerId = b2cCustomer.B2BCustomerId
                    If (Not String.IsNullOrEmpty(b2bCustomerId)) Then
                        Dim contractCustomer = HelperModule.GetGContractCustomer(b2bCustomerId)
                        If (Not contractCustomer Is Nothing) Then
                            Dim validation = GB2CCustomerService.MyInstance.ValidateB2CCustomer(login, shift, transaction, productOperation, b2cCustomer)
                            If (validation Is Nothing) OrElse (validation.Value) Then
                                Return B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(contractCustomer.CompanyCode, contractCustomer.Code))
                            End If
                        End If
                    End If
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns True only when the id built from the contract customer equals b2bCustomer.Id
        ''' exactly. A different id gives False with the localized ErrorB2BCustomer text. A broken
        ''' chain gives Nothing rather than a failed validation.
        ''' </summary>
        Public Overrides Function ValidateB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2bCustomer As B2BCustomerView) As ValidationView
            Dim myClient As New GGCLient.GClient()
            If Not productOperation Is Nothing AndAlso Not String.IsNullOrEmpty(productOperation.B2CCustomerId) Then
                Dim b2cCustomer = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, productOperation.B2CCustomerId)
                If Not b2cCustomer Is Nothing Then
                    Dim b2bCustomerId = b2cCustomer.B2BCustomerId
                    If Not String.IsNullOrEmpty(b2bCustomerId) Then
                        Dim contractCustomer = HelperModule.GetGContractCustomer(b2bCustomerId)
                        If Not contractCustomer Is Nothing Then
                            Dim validation = GB2CCustomerService.MyInstance.ValidateB2CCustomer(login, shift, transaction, productOperation, b2cCustomer)
                            If validation Is Nothing OrElse validation.Value Then
                                If GBasic.GGBasic.FormatId(contractCustomer.CompanyCode, contractCustomer.Code) = b2bCustomer.Id Then
                                    Return New ValidationView(True)
                                Else
                                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorB2BCustomer))
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return Nothing
        End Function

#End Region

#Region "Nested type: LocalizationEnum"

        ''' <summary>
        ''' ErrorB2BCustomer has value 0 and is looked up in domain 26.
        ''' </summary>
        Private Enum LocalizationEnum
            ErrorB2BCustomer
        End Enum

#End Region
    End Class
End Namespace
