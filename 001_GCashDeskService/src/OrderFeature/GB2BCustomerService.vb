' Supplies order-specific B2B (contract) customer behaviour for the cash desk by overriding the
' base B2B customer service. It acts only when the transaction's order mode is Capture or Print;
' for any other mode its overrides return Nothing. Rights come from the logged-in cashier's named
' permissions, and a sale-profile lock can grant the Indefinite function on its own. The preferred
' customer is resolved from the order in Capture mode or from the stored sale operation in Print
' mode. GetB2BCustomers asks the B2B customer service manager for the preferred customer and wraps
' the result in an array of zero or one entries. One shared instance is handed out through
' MyInstance.
Imports Skidata.Services
Imports Skidata.Globals
Imports Skidata.ValueObjects
Imports Skidata.CashDeskServices

Imports GSale
Imports GData

Namespace OrderFeature
    Public Class GB2BCustomerService
        Inherits Skidata.CashDeskServices.B2BCustomerService


#Region "Const"
        'Order Domain
        Private Const _cLocalizationDomain As Int32 = 29

        'Localization numbers of messages used by GB2BCustomerService
        Private Enum LocalizationEnum As Integer
            ''' <summary>
            ''' FunctionNotAllowed has the implicit value 0 because enum members are numbered from 0
            ''' in declaration order, so inserting a member before it would change which message of
            ''' domain 29 is fetched.
            ''' </summary>
            FunctionNotAllowed
        End Enum
#End Region 'Const


#Region "Methods to use Gx Messages"
        ''' <summary>
        ''' Looks up a localized text by the fixed domain 29 and the numeric value of the enum
        ''' member.
        ''' </summary>
        Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function
#End Region 'Methods to use Gx Messages


#Region "Variables"

#End Region 'Variables


#Region "Properties"
        ''' <summary>
        ''' Created lazily on the first read of MyInstance and reused afterwards, while the private
        ''' constructor keeps other code from creating further instances.
        ''' </summary>
        Private Shared _myInstance As GB2BCustomerService
        Public Shared ReadOnly Property MyInstance() As GB2BCustomerService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GB2BCustomerService()
                End If
                Return _myInstance
            End Get
        End Property

#End Region 'Properties


#Region "Methods"

        ''' <summary>
        ''' Maps a B2B function to a named cashier permission and asks the cashier whether it is
        ''' allowed. A missing login, a user id with no matching cashier, Indefinite, or any
        ''' unlisted function all yield False, so unknown functions are denied by default.
        ''' </summary>
        Private Function GetRight(ByVal login As LoginView, ByVal f As B2BCustomerFunctionEnum) As Boolean
            If login Is Nothing Then
                Return False
            End If

            Dim aCashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
            If aCashier Is Nothing Then
                Return False
            End If

            Select Case f
                Case B2BCustomerFunctionEnum.Indefinite
                    Return False

                Case B2BCustomerFunctionEnum.AdjustContractCustomer
                    Return aCashier.Allow("SSAdjustContractCustomer")

                Case B2BCustomerFunctionEnum.TermList
                    Return aCashier.Allow("SSRTermList")

                Case B2BCustomerFunctionEnum.TermBook
                    Return aCashier.Allow("SSRTermBook")

                Case Else
                    Return False

            End Select
        End Function
#End Region 'Methods


#Region "Service functions"

        Private Sub New()
        End Sub


#Region "Right management"

        ''' <summary>
        ''' Decides B2B function rights for Capture and Print orders only, and returns Nothing for
        ''' other modes. Indefinite is granted outright when a sale profile exists and its
        ''' LockContractCustomer is set; otherwise the cashier permission decides. A denial carries
        ''' the localized text followed by the function name, so for TermBook the message ends in "
        ''' TermBook".
        ''' </summary>
        Public Overrides Function GetB2BCustomerRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal [function] As B2BCustomerFunctionEnum) As Skidata.Services.ValidationView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)

            'Capture or Print Orders
            If aMode = HelperModule.OrderModeEnum.Capture OrElse aMode = HelperModule.OrderModeEnum.Print Then

                ' AndAlso short-circuits, so LockContractCustomer is read only after SaleProfile
                ' has been found to be non-Nothing.
                If [function] = B2BCustomerFunctionEnum.Indefinite AndAlso Not GGCashDeskService.MyInstance.SaleProfile Is Nothing AndAlso GGCashDeskService.MyInstance.SaleProfile.LockContractCustomer.Value Then
                    Return New Skidata.Services.ValidationView(True)
                ElseIf GetRight(login, [function]) Then
                    Return New Skidata.Services.ValidationView(True)
                Else
                    Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.FunctionNotAllowed) & " " & [function].ToString())
                End If
            End If

            Return Nothing
        End Function
#End Region 'Right management

#Region "B2B Customer"

        'Base on transaction.orderid, get the customer list (0,1) added to order
        Public Overrides Function GetB2BCustomers(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As Skidata.CashDeskServices.B2BCustomerView()

            ' Only Capture mode produces an array here; Print and all other modes return Nothing,
            ' even though GetPreferredB2BCustomer also handles Print.
            If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then

                Dim aCustomer As Skidata.CashDeskServices.B2BCustomerView = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetPreferredB2BCustomer(login, shift, transaction, productOperation)

                If Not aCustomer Is Nothing Then
                    ' A found customer becomes a one-element array, while no customer gives an
                    ' empty array rather than Nothing.
                    Return (New Skidata.CashDeskServices.B2BCustomerView() {aCustomer})
                Else
                    Return (New Skidata.CashDeskServices.B2BCustomerView() {})
                End If
            End If
            Return Nothing
        End Function

        Public Overrides Function GetPreferredB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As Skidata.CashDeskServices.B2BCustomerView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
            If aMode = HelperModule.OrderModeEnum.Capture Then
                Dim aOrder As Skidata.CashDeskServices.OrderView = Skidata.CashDeskServices.OrderServiceManager.MyInstance.GetOrder(login, transaction.OrderId)

                ' An order without a B2C customer id yields Nothing, even if the order carries its
                ' own B2B id.
                If aOrder Is Nothing OrElse aOrder.B2CCustomerId Is Nothing Then
                    Return Nothing
                End If
                Dim aB2BCustomerId As String = Nothing

                ' The order's own B2B customer id takes precedence. Only when it is null or empty
                ' is the B2B id of the order's B2C customer used, and if that customer is not
                ' found the id stays Nothing.
                If Not String.IsNullOrEmpty(aOrder.B2BCustomerId) Then
                    aB2BCustomerId = aOrder.B2BCustomerId
                ElseIf String.IsNullOrEmpty(aB2BCustomerId) Then
                    Dim aB2CCustomer As Skidata.CashDeskServices.B2CCustomerView = Skidata.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, aOrder.B2CCustomerId)
                    If Not aB2CCustomer Is Nothing Then
                        aB2BCustomerId = aB2CCustomer.B2BCustomerId
                    End If
                End If
                Dim aB2BCustomer As Skidata.CashDeskServices.B2BCustomerView = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, aB2BCustomerId)
                If Not aB2BCustomer Is Nothing Then
                    Return aB2BCustomer
                Else
                    ' A failed lookup returns an empty view (Id and StringRepresentation Nothing,
                    ' no order voucher) instead of Nothing, so Capture mode always returns an
                    ' object.
                    Dim aNullB2BCustomer As New Skidata.CashDeskServices.B2BCustomerView()
                    aNullB2BCustomer.Id = Nothing
                    aNullB2BCustomer.StringRepresentation = Nothing
                    aNullB2BCustomer.MustUseOrderVoucher = False
                    Return aNullB2BCustomer
                End If


            ElseIf aMode = HelperModule.OrderModeEnum.Print Then
                Dim aSOperation As New GSOperation()
                ' transaction.Id must convert to an Int32, because CInt throws otherwise. The
                ' customer id is built by GBasic.GGBasic.FormatId from the operation's company
                ' code and contract customer code.
                If GGlobal.MyGSale.FindSOperationTransaction(CInt(transaction.Id), aSOperation) Then
                    Return Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(aSOperation.CompanyCode, aSOperation.ContractCustomerCode))
                Else
                    ' The same empty placeholder as in Capture mode is returned when no sale
                    ' operation matches the transaction.
                    Dim aNullB2BCustomer As New Skidata.CashDeskServices.B2BCustomerView()
                    aNullB2BCustomer.Id = Nothing
                    aNullB2BCustomer.StringRepresentation = Nothing
                    aNullB2BCustomer.MustUseOrderVoucher = False
                    Return aNullB2BCustomer
                End If
            End If

            ' Reached for every order mode other than Capture and Print.
            Return Nothing
        End Function
#End Region 'B2B Customer


#End Region
    End Class
End Namespace
