' Resolves the end (B2C) customer of an order-based transaction by overriding the base B2C
' customer service. In Capture mode it uses the order, and in Print mode it uses the stored sale
' operation and that operation's client. Any other mode, or a failed lookup in Print mode, gives
' Nothing. One shared instance is served through MyInstance.
Imports Skidata.CashDeskServices

Imports GGCLient
Imports GSale

Namespace OrderFeature
    Public Class GB2CCustomerService
        Inherits Skidata.CashDeskServices.B2CCustomerService

#Region "Variables"

#End Region 'Variables


#Region "Properties"
        ''' <summary>
        ''' Built lazily on first access and reused afterwards, while the private constructor
        ''' prevents other instances.
        ''' </summary>
        Private Shared _myInstance As GB2CCustomerService
        Public Shared ReadOnly Property MyInstance() As GB2CCustomerService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GB2CCustomerService()
                End If
                Return _myInstance
            End Get
        End Property

#End Region 'Properties


#Region "Methods"

#End Region 'Methods


#Region "Service functions"

        Private Sub New()
        End Sub

#Region "B2C Customer"
        'Base on transaction, get the customer associated to order
        Public Overrides Function GetPreferredB2CCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As Skidata.CashDeskServices.B2CCustomerView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
            If aMode = HelperModule.OrderModeEnum.Capture Then

                ' A missing order yields Nothing; otherwise the order's B2CCustomerId goes to the
                ' manager as it is, even when it is Nothing.
                Dim aOrder As Skidata.CashDeskServices.OrderView = Skidata.CashDeskServices.OrderServiceManager.MyInstance.GetOrder(login, transaction.OrderId)
                If aOrder Is Nothing Then
                    Return Nothing
                End If
                Dim aCustomer As Skidata.CashDeskServices.B2CCustomerView = Skidata.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, aOrder.B2CCustomerId)
                Return aCustomer

            ElseIf aMode = HelperModule.OrderModeEnum.Print Then
                Dim aSOperation As New GSOperation()
                Dim aClient As New GClient()
                ' AndAlso makes the client lookup run only after the sale operation was found, and
                ' both lookups must succeed. The customer id is formed by FormatId from the
                ' client's company code and code.
                If GGlobal.MyGSale.FindSOperationTransaction(CInt(transaction.Id), aSOperation) AndAlso GGlobal.MyGClient.FindClient(aSOperation.ClientCompanyCode, aSOperation.ClientCode, aClient) Then
                    Return Skidata.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, GBasic.GGBasic.FormatId(aClient.CompanyCode, aClient.Code))
                End If

            End If
            Return Nothing
        End Function

#End Region 'B2C Customer
#End Region

    End Class
End Namespace
