' Backs the cash desk's private (B2C) customer features by reading sale operations and the CRM
' customer service. GetTransactionB2CCustomers gathers a deduplicated pick list of clients
' referenced by a transaction's sale operations, using IsExist to skip repeated ids.
' GetB2CCustomer and GetB2CCustomerShortView convert the CRM full view into cash-desk views.
' ValidateB2CCustomer accepts every customer, which GB2BCustomerService relies on as a passing
' step of its own chain.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports CashDeskServices = Skidata.CashDeskServices

Namespace B2CCustomerFeature
    Public Class GB2CCustomerService
        Inherits CashDeskServices.B2CCustomerService

        ''' <summary>
        ''' Message domain for this service's LocalizationEnum texts.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 14

        Private Shared _myInstance As GB2CCustomerService

        Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Sub New()

        End Sub

#Region "Public"

        ''' <summary>
        ''' Lazily created singleton; GB2BCustomerService reaches ValidateB2CCustomer through this
        ''' property.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance As GB2CCustomerService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GB2CCustomerService()
                End If
                Return _myInstance
            End Get
        End Property

        Public Overrides Function GetTransactionB2CCustomers(login As LoginView, shift As ShiftView, transaction As CashDeskServices.TransactionView) As ListAttributeTypeView
            If transaction Is Nothing Then
                Return Nothing
            End If

            Dim result As ListAttributeTypeView
            result = New ListAttributeTypeView()
            ' Setting this False limits the choice to the listed clients.
            result.ValueOutsideListAuthorized = False

            Dim listItemView As List(Of ListItemView)
            listItemView = New List(Of ListItemView)()
            ' Never assigned below, so DefaultValue is always Nothing.
            Dim defaultListItemView As ListItemView = Nothing

            Dim opList As List(Of GSale.GSOperation)
            opList = New List(Of GSale.GSOperation)()

            ' The transaction id must be a numeric string, because Integer.Parse throws otherwise.
            ' If the lookup fails, an empty list is still returned.
            If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), 0, opList) Then
                For Each _operation In opList
                    ' Operations lacking either a company code or a client code are skipped, since
                    ' both are needed to find the client.
                    If Not _operation.ClientCompanyCode Is Nothing AndAlso _operation.ClientCompanyCode.Value.Length > 0 Then
                        If Not _operation.ClientCode Is Nothing AndAlso _operation.ClientCode.Value.Length > 0 Then
                            Dim client As New GGCLient.GClient()
                            If GGlobal.MyGClient.FindClient(_operation.ClientCompanyCode, _operation.ClientCode, client) Then
                                Dim listItemView_ As New ListItemView()
                                listItemView_.Id = GBasic.GGBasic.FormatId(client.CompanyCode, client.Code)
                                listItemView_.StringRepresentation = GGlobal.MyGData.GetLabel(client)

                                ' Several operations can reference the same client, so a repeated
                                ' id is added only once, and the first label seen is kept.
                                If Not IsExist(listItemView, listItemView_) Then
                                    listItemView.Add(listItemView_)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            result.DefaultValue = defaultListItemView
            result.List = listItemView.ToArray()

            Return result
        End Function

        ''' <summary>
        ''' Returns Nothing for a missing login or empty id, and also when the CRM service returns
        ''' no view or a view that is not a CRM B2CCustomerView.
        ''' </summary>
        Public Overrides Function GetB2CCustomer(login As LoginView, b2CCustomerId As String) As CashDeskServices.B2CCustomerView
            If login Is Nothing OrElse String.IsNullOrEmpty(b2CCustomerId) Then
                Return Nothing
            End If

            Dim fullView As BaseView = Skidata.CRMServices.B2CCustomerServiceManager.MyInstance.GetFullView(login.GetServicesLogin(), b2CCustomerId)
            If Not fullView Is Nothing AndAlso TypeOf fullView Is Skidata.CRMServices.B2CCustomerView Then
                Dim fcv = CType(fullView, Skidata.CRMServices.B2CCustomerView)
                ' The B2BCustomerId copied here is what GB2BCustomerService follows to find the
                ' contract customer.
                Return New CashDeskServices.B2CCustomerView(fcv.Id, fcv.StringRepresentation, fcv.B2BCustomerId, fcv.FamilyId)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Same lookup as GetB2CCustomer, but it keeps the CRM InternalReference in the short view.
        ''' </summary>
        Public Overrides Function GetB2CCustomerShortView(login As LoginView, b2CCustomerId As String) As ShortView
            If login Is Nothing OrElse String.IsNullOrEmpty(b2CCustomerId) Then
                Return Nothing
            End If

            Dim fullView As BaseView = Skidata.CRMServices.B2CCustomerServiceManager.MyInstance.GetFullView(login.GetServicesLogin(), b2CCustomerId)
            If Not fullView Is Nothing AndAlso TypeOf fullView Is Skidata.CRMServices.B2CCustomerView Then
                Dim fcv = CType(fullView, Skidata.CRMServices.B2CCustomerView)
                Return New ShortView(fcv.Id, fcv.InternalReference, fcv.StringRepresentation)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Always returns a passing result, whatever the arguments are.
        ''' </summary>
        Public Overrides Function ValidateB2CCustomer(login As LoginView, shift As ShiftView, transaction As CashDeskServices.TransactionView, productOperation As CashDeskServices.ProductOperationView, b2cCustomer As CashDeskServices.B2CCustomerView) As ValidationView
            Return New ValidationView(True)
        End Function

#End Region

        ''' <summary>
        ''' Linear scan by Id using String.CompareTo, which compares with the current culture.
        ''' Building the list therefore costs one scan per added item.
        ''' </summary>
        Private Function IsExist(list As List(Of ListItemView), item As ListItemView) As Boolean
            Dim candidate As Boolean = False
            For Each _item In list
                If _item.Id.CompareTo(item.Id) = 0 Then
                    candidate = True
                    Exit For
                End If
            Next

            Return candidate
        End Function

#Region "Nested type: LocalizationEnum"

        Private Enum LocalizationEnum
            ErrorProductOperationIsNothing
            ErrorPaymentOperationIsNothing
        End Enum

#End Region
    End Class
End Namespace
