' Stand-in for the cash-desk host's service contracts: the managers of the cash-desk services. The
' host (and a service that needs another service's answer) calls a manager; the manager hands the
' call to its registered services in registration order (see ServiceManager): checks and actions
' (ValidationView) go to every service until one refuses, lists that services contribute side by
' side are joined, and any other answer is the first one that is not Nothing.
Imports System.Collections.Specialized
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports Skidata.ConfiguratorServices
Imports Skidata.Services

Namespace Skidata.CashDeskServices

    Public Class ActionPadServiceManager
        Inherits ServiceManager(Of ActionPadService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ActionPadServiceManager

        Public Function GetActionInfos(login As Services.LoginView, buttonActionId As String, userTagTable As StringDictionary) As ActionInfoView()
            Return First(Function(s) s.GetActionInfos(login, buttonActionId, userTagTable))
        End Function

        Public Function GetActionPad(login As Services.LoginView, actionPadId As String) As ActionPadView
            Return First(Function(s) s.GetActionPad(login, actionPadId))
        End Function

        Public Function GetMainActionPad(login As Services.LoginView, role As ActionPadRoleEnum) As ActionPadView
            Return First(Function(s) s.GetMainActionPad(login, role))
        End Function
    End Class

    Public Class B2BCustomerServiceManager
        Inherits ServiceManager(Of B2BCustomerService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New B2BCustomerServiceManager

        Public Function GetB2BCustomer(login As LoginView, b2bCustomerId As String) As B2BCustomerView
            Return First(Function(s) s.GetB2BCustomer(login, b2bCustomerId))
        End Function

        Public Function GetB2BCustomerRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As B2BCustomerFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetB2BCustomerRight(login, shift, transaction, [function]))
        End Function

        Public Function GetB2BCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView()
            Return First(Function(s) s.GetB2BCustomers(login, shift, transaction, productOperation))
        End Function

        Public Function GetPreferredB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView
            Return First(Function(s) s.GetPreferredB2BCustomer(login, shift, transaction, productOperation))
        End Function

        Public Function GetTransactionB2BCustomerModificationAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToModify As TransactionView) As AttributeTypeView()
            Return First(Function(s) s.GetTransactionB2BCustomerModificationAttributeTypes(login, shift, transaction, transactionToModify))
        End Function

        Public Function GetTransactionPriceCategoryModificationRight(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.GetTransactionPriceCategoryModificationRight(login, shift, transaction))
        End Function

        Public Function ModifyTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView) As TransactionView
            Return First(Function(s) s.ModifyTransactionB2BCustomer(login, shift, transaction, b2bCustomer))
        End Function

        Public Function ModifyTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView, priceCategory As PriceCategoryView, voucher As String) As TransactionView
            Return First(Function(s) s.ModifyTransactionB2BCustomer(login, shift, transaction, b2bCustomer, priceCategory, voucher))
        End Function

        Public Function SetTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Validate(Function(s) s.SetTransactionB2BCustomer(login, shift, transaction, productOperation, b2bCustomer))
        End Function

        Public Function SetTransactionB2BCustomerModificationAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToModify As TransactionView, attribute As AttributeView) As AttributeTypeView()
            Return First(Function(s) s.SetTransactionB2BCustomerModificationAttribute(login, shift, transaction, transactionToModify, attribute))
        End Function

        Public Function ValidateB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Validate(Function(s) s.ValidateB2BCustomer(login, shift, transaction, productOperation, b2bCustomer))
        End Function

        Public Function ValidateTransactionB2BCustomerModification(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Validate(Function(s) s.ValidateTransactionB2BCustomerModification(login, shift, transaction, b2bCustomer))
        End Function

        Public Function ValidateTransactionB2BCustomerModification(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView, priceCategory As PriceCategoryView, voucher As String) As ValidationView
            Return Validate(Function(s) s.ValidateTransactionB2BCustomerModification(login, shift, transaction, b2bCustomer, priceCategory, voucher))
        End Function
    End Class

    Public Class CashDrawerServiceManager
        Inherits ServiceManager(Of CashDrawerService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New CashDrawerServiceManager

        Public Function GetCashDrawerRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As CashDrawerFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetCashDrawerRight(login, shift, transaction, [function]))
        End Function

        Public Function OpenCashDrawer(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.OpenCashDrawer(login, shift, transaction))
        End Function
    End Class

    Public Class CurrencyServiceManager
        Inherits ServiceManager(Of CurrencyService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New CurrencyServiceManager

        Public Function Convert(amount As Decimal, currencyFrom As CurrencyView, currencyTo As CurrencyView) As Decimal
            Return First(Function(s) s.Convert(amount, currencyFrom, currencyTo))
        End Function

        Public Function Format(amount As Decimal, currency As CurrencyView) As String
            Return First(Function(s) s.Format(amount, currency))
        End Function

        Public Function GetCurrency(login As LoginView, currencyId As String) As CurrencyView
            Return First(Function(s) s.GetCurrency(login, currencyId))
        End Function

        Public Function GetMainCurrency(login As LoginView) As CurrencyView
            Return First(Function(s) s.GetMainCurrency(login))
        End Function
    End Class

    Public Class DataCarrierServiceManager
        Inherits ServiceManager(Of DataCarrierService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New DataCarrierServiceManager

        Public Function GetApplicationActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView) As AttributeTypeView()
            Return First(Function(s) s.GetApplicationActionAttributeTypes(login, shift, transaction, productOperation, dataCarrier, application, action))
        End Function

        Public Function GetApplicationActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView) As DataCarrierActionView()
            Return Join(Function(s) s.GetApplicationActions(login, shift, transaction, productOperation, dataCarrier, application))
        End Function

        Public Function GetApplications(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As DataCarrierApplicationView()
            Return Join(Function(s) s.GetApplications(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function GetDataCarrierActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView) As AttributeTypeView()
            Return First(Function(s) s.GetDataCarrierActionAttributeTypes(login, shift, transaction, productOperation, dataCarrier, action))
        End Function

        Public Function GetDataCarrierActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As DataCarrierActionView()
            Return Join(Function(s) s.GetDataCarrierActions(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function GetDataCarrierReportDocument(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, report As ReportView) As ReportDocument
            Return First(Function(s) s.GetDataCarrierReportDocument(login, shift, transaction, productOperation, dataCarrier, report))
        End Function

        Public Function GetDataCarrierReports(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ReportView()
            Return Join(Function(s) s.GetDataCarrierReports(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function GetDataCarrierRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As DataCarrierFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetDataCarrierRight(login, shift, transaction, [function]))
        End Function

        Public Function GetPermissionActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView) As AttributeTypeView()
            Return First(Function(s) s.GetPermissionActionAttributeTypes(login, shift, transaction, productOperation, dataCarrier, application, permission, action))
        End Function

        Public Function GetPermissionActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView) As DataCarrierActionView()
            Return Join(Function(s) s.GetPermissionActions(login, shift, transaction, productOperation, dataCarrier, application, permission))
        End Function

        Public Function GetPermissionReportDocument(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, report As ReportView) As ReportDocument
            Return First(Function(s) s.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report))
        End Function

        Public Function GetPermissionReports(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView) As ReportView()
            Return Join(Function(s) s.GetPermissionReports(login, shift, transaction, productOperation, dataCarrier, application, permission))
        End Function

        Public Function GetPermissions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView) As DataCarrierPermissionView()
            Return Join(Function(s) s.GetPermissions(login, shift, transaction, productOperation, dataCarrier, application))
        End Function

        Public Function GetProductOperationsFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ProductOperationView()
            Return First(Function(s) s.GetProductOperationsFromDataCarrier(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function GetProductOperationsFromPermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As ProductOperationView()
            Return First(Function(s) s.GetProductOperationsFromPermissionAction(login, shift, transaction, productOperation, dataCarrier, application, permission, action, attributes))
        End Function

        Public Function GetPropertySheetControl(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As PropertySheetView
            Return First(Function(s) s.GetPropertySheetControl(login, shift, transaction, productOperation, dataCarrier, application, permission, action, attributes))
        End Function

        Public Function GetReadingMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return First(Function(s) s.GetReadingMedia(login, shift, transaction, productOperation))
        End Function

        Public Function GetRecyclingMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return First(Function(s) s.GetRecyclingMedia(login, shift, transaction, productOperation))
        End Function

        Public Function PerformApplicationAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Validate(Function(s) s.PerformApplicationAction(login, shift, transaction, productOperation, dataCarrier, application, action, attributes))
        End Function

        Public Function PerformDataCarrierAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Validate(Function(s) s.PerformDataCarrierAction(login, shift, transaction, productOperation, dataCarrier, action, attributes))
        End Function

        Public Function PerformPermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Validate(Function(s) s.PerformPermissionAction(login, shift, transaction, productOperation, dataCarrier, application, permission, action, attributes))
        End Function

        Public Function ReadDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ReadDataCarrierExView
            Return First(Function(s) s.ReadDataCarrier(login, shift, transaction, productOperation, medium))
        End Function

        Public Function RecycleDataCarriers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ValidationView
            Return Validate(Function(s) s.RecycleDataCarriers(login, shift, transaction, productOperation, medium))
        End Function

        Public Function SetPermissionActionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attribute As AttributeView) As AttributeTypeView()
            Return First(Function(s) s.SetPermissionActionAttribute(login, shift, transaction, productOperation, dataCarrier, application, permission, action, attribute))
        End Function

        Public Function TranslateDataCarrierId(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, id As String) As String
            Return First(Function(s) s.TranslateDataCarrierId(login, shift, transaction, productOperation, id))
        End Function

        Public Function UpdateProductOperationFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ValidationView
            Return Validate(Function(s) s.UpdateProductOperationFromDataCarrier(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function UpdateTransactionFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ValidationView
            Return Validate(Function(s) s.UpdateTransactionFromDataCarrier(login, shift, transaction, productOperation, dataCarrier))
        End Function

        Public Function ValidateApplicationAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView) As ValidationView
            Return Validate(Function(s) s.ValidateApplicationAction(login, shift, transaction, productOperation, dataCarrier, application, action))
        End Function

        Public Function ValidateDataCarrierAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView) As ValidationView
            Return Validate(Function(s) s.ValidateDataCarrierAction(login, shift, transaction, productOperation, dataCarrier, action))
        End Function

        Public Function ValidateDataCarrierId(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, id As String) As ValidationView
            Return Validate(Function(s) s.ValidateDataCarrierId(login, shift, transaction, productOperation, id))
        End Function

        Public Function ValidatePermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView) As ValidationView
            Return Validate(Function(s) s.ValidatePermissionAction(login, shift, transaction, productOperation, dataCarrier, application, permission, action))
        End Function
    End Class

    Public Class ElectronicPaymentServiceManager
        Inherits ServiceManager(Of ElectronicPaymentService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ElectronicPaymentServiceManager

        Public Function CancelPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, electronicPayment As ElectronicPaymentView) As ValidationView
            Return Validate(Function(s) s.CancelPayment(login, shift, transaction, electronicPayment))
        End Function

        Public Function CheckPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, electronicPayment As ElectronicPaymentView) As ElectronicPaymentView
            Return First(Function(s) s.CheckPayment(login, shift, transaction, paymentOperation, electronicPayment))
        End Function

        Public Function InitPaymentTerminal(login As LoginView) As ValidationView
            Return Validate(Function(s) s.InitPaymentTerminal(login))
        End Function

        Public Function StartPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ElectronicPaymentView
            Return First(Function(s) s.StartPayment(login, shift, transaction, paymentOperation))
        End Function
    End Class

    Public Class FamilyServiceManager
        Inherits ServiceManager(Of FamilyService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New FamilyServiceManager

        Public Function GetFamily(login As LoginView, familyId As String) As FamilyView
            Return First(Function(s) s.GetFamily(login, familyId))
        End Function
    End Class

    Public Class IssuingServiceManager
        Inherits ServiceManager(Of IssuingService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New IssuingServiceManager

        Public Function ClearIssuingWaitingQueue(login As LoginView, shift As ShiftView, transaction As TransactionView, message As String) As ValidationView
            Return Validate(Function(s) s.ClearIssuingWaitingQueue(login, shift, transaction, message))
        End Function

        Public Function ContinueIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, issuing As IssuingView, mode As IssuingStatusManagementModeEnum, message As String) As ValidationView
            Return Validate(Function(s) s.ContinueIssuing(login, shift, transaction, issuing, mode, message))
        End Function

        Public Function GetDuplicateTicketAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return First(Function(s) s.GetDuplicateTicketAttributeTypes(login, shift, transaction, productOperation))
        End Function

        Public Function GetIssuingPreference(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingPreferenceView
            Return First(Function(s) s.GetIssuingPreference(login, shift, transaction))
        End Function

        Public Function GetIssuingRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As IssuingFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetIssuingRight(login, shift, transaction, [function]))
        End Function

        Public Function GetProductOperationIssuingStatus(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationIssuingStatusView
            Return First(Function(s) s.GetProductOperationIssuingStatus(login, shift, transaction, productOperation))
        End Function

        Public Function PauseIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.PauseIssuing(login, shift, transaction))
        End Function

        Public Function RestartIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.RestartIssuing(login, shift, transaction))
        End Function

        Public Function StartBatchTicketsIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView()) As IssuingView()
            Return Join(Function(s) s.StartBatchTicketsIssuing(login, shift, transaction, productOperations))
        End Function

        Public Function StartDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, attributes As AttributeView()) As IssuingView()
            Return Join(Function(s) s.StartDuplicateTicketIssuing(login, shift, transaction, productOperation, attributes))
        End Function

        Public Function StartReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingView
            Return First(Function(s) s.StartReceiptIssuing(login, shift, transaction))
        End Function

        Public Function StartTicketsIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As IssuingView
            Return First(Function(s) s.StartTicketsIssuing(login, shift, transaction, productOperation))
        End Function

        Public Sub UpdateIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, issuing As IssuingView)
            ForAll(Sub(s) s.UpdateIssuing(login, shift, transaction, issuing))
        End Sub

        Public Function ValidateDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.ValidateDuplicateTicketIssuing(login, shift, transaction, productOperation))
        End Function

        Public Function ValidateReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.ValidateReceiptIssuing(login, shift, transaction))
        End Function
    End Class

    Public Class LoginServiceManager
        Inherits ServiceManager(Of LoginService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New LoginServiceManager

        Public Function GetAutoLogon() As LoginView
            Return First(Function(s) s.GetAutoLogon())
        End Function

        Public Function GetCompanies(login As LoginView) As CompanyView()
            Return First(Function(s) s.GetCompanies(login))
        End Function

        Public Function GetCompany(login As LoginView, companyId As String) As CompanyView
            Return First(Function(s) s.GetCompany(login, companyId))
        End Function

        Public Function GetCulture(login As LoginView, cultureId As String) As CultureView
            Return First(Function(s) s.GetCulture(login, cultureId))
        End Function

        Public Function GetCultures(login As LoginView) As CultureView()
            Return First(Function(s) s.GetCultures(login))
        End Function

        Public Function GetLoginAttributeTypes(login As LoginView) As AttributeTypeView()
            Return First(Function(s) s.GetLoginAttributeTypes(login))
        End Function

        Public Function GetLoginRight(login As LoginView, [function] As LoginFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetLoginRight(login, [function]))
        End Function

        Public Function GetSaleProfile(login As LoginView, saleProfileId As String) As SaleProfileView
            Return First(Function(s) s.GetSaleProfile(login, saleProfileId))
        End Function

        Public Function GetSeasonName(login As LoginView) As String
            Return First(Function(s) s.GetSeasonName(login))
        End Function

        Public Function GetUser(login As LoginView, userId As String) As UserView
            Return First(Function(s) s.GetUser(login, userId))
        End Function

        Public Function SetAutoLogon(autoLogon As LoginView) As ValidationView
            Return Validate(Function(s) s.SetAutoLogon(autoLogon))
        End Function

        Public Function SetLogin(login As LoginView) As ValidationView
            Return Validate(Function(s) s.SetLogin(login))
        End Function

        Public Function SetLoginAttribute(login As LoginView, attribute As AttributeView) As AttributeTypeView()
            Return First(Function(s) s.SetLoginAttribute(login, attribute))
        End Function

        Public Function UpdateLoginFromAttributes(login As LoginView) As LoginView
            Return First(Function(s) s.UpdateLoginFromAttributes(login))
        End Function

        Public Function ValidateLogin(login As LoginView) As LoginValidationView
            Return Validate(Function(s) s.ValidateLogin(login))
        End Function
    End Class

    Public Class LogoutServiceManager
        Inherits ServiceManager(Of LogoutService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New LogoutServiceManager

        Public Function ValidateLogout(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.ValidateLogout(login, shift, transaction))
        End Function
    End Class

    Public Class OnLineServiceManager
        Inherits ServiceManager(Of OnLineService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New OnLineServiceManager

        Public Function GetCounters(login As LoginView) As OnLineServiceShortView()
            Return Join(Function(s) s.GetCounters(login))
        End Function

        Public Function GetServers(login As LoginView) As OnLineServiceShortView()
            Return Join(Function(s) s.GetServers(login))
        End Function

        Public Function ReconnectServerOffLine(login As LoginView) As ValidationView
            Return Validate(Function(s) s.ReconnectServerOffLine(login))
        End Function
    End Class

    Public Class OrderServiceManager
        Inherits ServiceManager(Of OrderService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New OrderServiceManager

        Public Function GetOrder(login As LoginView, orderId As String) As OrderView
            Return First(Function(s) s.GetOrder(login, orderId))
        End Function

        Public Function GetOrderPayment(login As LoginView, orderPaymentId As String) As OrderPaymentView
            Return First(Function(s) s.GetOrderPayment(login, orderPaymentId))
        End Function

        Public Function GetOrderPaymentShortView(login As LoginView, orderPaymentId As String) As ShortView
            Return First(Function(s) s.GetOrderPaymentShortView(login, orderPaymentId))
        End Function

        Public Function GetOrderShortView(login As LoginView, orderId As String) As ShortView
            Return First(Function(s) s.GetOrderShortView(login, orderId))
        End Function

        Public Function IsQuote(login As LoginView, order As OrderView) As ValidationView
            Return Validate(Function(s) s.IsQuote(login, order))
        End Function

        Public Function UpdateOrderFromShift(login As LoginView, shift As ShiftView, transaction As TransactionView, order As OrderView) As ValidationView
            Return Validate(Function(s) s.UpdateOrderFromShift(login, shift, transaction, order))
        End Function

        Public Function UpdateShiftFromOrder(login As LoginView, shift As ShiftView, transaction As TransactionView, order As OrderView) As ValidationView
            Return Validate(Function(s) s.UpdateShiftFromOrder(login, shift, transaction, order))
        End Function

        Public Function UpdateShiftFromOrderPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, orderPayment As OrderPaymentView) As ValidationView
            Return Validate(Function(s) s.UpdateShiftFromOrderPayment(login, shift, transaction, orderPayment))
        End Function
    End Class

    Public Class PaymentAdditionalDataServiceManager
        Inherits ServiceManager(Of PaymentAdditionalDataService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New PaymentAdditionalDataServiceManager

        Public Function AddPaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.AddPaymentAttribute(login, shift, transaction, paymentOperation, attribute))
        End Function

        Public Function GetPaymentAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return First(Function(s) s.GetPaymentAttributeType(login, attributeTypeId))
        End Function

        Public Function GetPaymentAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As AttributeTypeView()
            Return First(Function(s) s.GetPaymentAttributeTypes(login, shift, transaction, paymentOperation))
        End Function

        Public Function GetPaymentAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As AttributeView()
            Return First(Function(s) s.GetPaymentAttributes(login, shift, transaction, paymentOperation))
        End Function

        Public Function RemovePaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.RemovePaymentAttribute(login, shift, transaction, paymentOperation, attribute))
        End Function

        Public Function ValidatePaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.ValidatePaymentAttribute(login, shift, transaction, paymentOperation, attribute))
        End Function
    End Class

    Public Class PaymentOperationServiceManager
        Inherits ServiceManager(Of PaymentOperationService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New PaymentOperationServiceManager

        Public Function ApplyPaymentOperationRoundingRules(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, remainingAmountInMainCurrency As Decimal) As ValidationView
            Return Validate(Function(s) s.ApplyPaymentOperationRoundingRules(login, shift, transaction, paymentOperation, remainingAmountInMainCurrency))
        End Function

        Public Function GetMandatoryPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()
            Return First(Function(s) s.GetMandatoryPaymentOperations(login, shift, transaction))
        End Function

        Public Function GetPaymentOperation(paymentOperationId As String) As PaymentOperationView
            Return First(Function(s) s.GetPaymentOperation(paymentOperationId))
        End Function

        Public Function GetPaymentReport(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ReportDocument
            Return First(Function(s) s.GetPaymentReport(login, shift, transaction, paymentOperation))
        End Function

        Public Function GetPaymentType(login As LoginView, paymentTypeId As String) As PaymentTypeView
            Return First(Function(s) s.GetPaymentType(login, paymentTypeId))
        End Function

        Public Function GetPaymentTypeForCash(login As LoginView, shift As ShiftView, transaction As TransactionView, additionnalReferenceId As String) As PaymentTypeView
            Return First(Function(s) s.GetPaymentTypeForCash(login, shift, transaction, additionnalReferenceId))
        End Function

        Public Function GetPaymentTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentTypeView()
            Return First(Function(s) s.GetPaymentTypes(login, shift, transaction))
        End Function

        Public Function GetPreferredPaymentType(login As LoginView, shift As ShiftView, transaction As TransactionView, additionnalReferenceId As String) As PaymentTypeView
            Return First(Function(s) s.GetPreferredPaymentType(login, shift, transaction, additionnalReferenceId))
        End Function

        Public Function GetRefundPreference(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As RefundPreferenceView
            Return First(Function(s) s.GetRefundPreference(login, shift, transaction, paymentOperation))
        End Function

        Public Function ValidatePaymentType(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentType As PaymentTypeView) As ValidationView
            Return Validate(Function(s) s.ValidatePaymentType(login, shift, transaction, paymentType))
        End Function
    End Class

    Public Class ProductAdditionalDataServiceManager
        Inherits ServiceManager(Of ProductAdditionalDataService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ProductAdditionalDataServiceManager

        Public Function AddProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.AddProductAttribute(login, shift, transaction, productOperation, productIndex, attribute))
        End Function

        Public Function AddProductOperationTypeAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.AddProductOperationTypeAttribute(login, shift, transaction, productOperation, attribute))
        End Function

        Public Function GetMandatoryAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return First(Function(s) s.GetMandatoryAdditionalProducts(login, shift, transaction, productOperation, withPricesInitialization))
        End Function

        Public Function GetOptionalAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return First(Function(s) s.GetOptionalAdditionalProducts(login, shift, transaction, productOperation, withPricesInitialization))
        End Function

        Public Function GetProductAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return First(Function(s) s.GetProductAttributeType(login, attributeTypeId))
        End Function

        Public Function GetProductAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return First(Function(s) s.GetProductAttributeTypes(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer) As AttributeView()
            Return First(Function(s) s.GetProductAttributes(login, shift, transaction, productOperation, productIndex))
        End Function

        Public Function GetProductMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return First(Function(s) s.GetProductMedia(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductMedium(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeView
            Return First(Function(s) s.GetProductMedium(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductMediumMandatoryAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ProductOperationView()
            Return First(Function(s) s.GetProductMediumMandatoryAdditionalProducts(login, shift, transaction, productOperation, medium))
        End Function

        Public Function GetProductOperationTypeAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return First(Function(s) s.GetProductOperationTypeAttributeTypes(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductUnitPriceVariationType(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As NumericAttributeTypeView
            Return First(Function(s) s.GetProductUnitPriceVariationType(login, shift, transaction, productOperation))
        End Function

        Public Function GetRecommendedAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return First(Function(s) s.GetRecommendedAdditionalProducts(login, shift, transaction, productOperation, withPricesInitialization))
        End Function

        Public Function GetSaleAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView()) As AttributeTypeView()
            Return First(Function(s) s.GetSaleAttributeTypes(login, shift, transaction, productOperations))
        End Function

        Public Function RemoveProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.RemoveProductAttribute(login, shift, transaction, productOperation, productIndex, attribute))
        End Function

        Public Function ResetSaleAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView(), attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.ResetSaleAttribute(login, shift, transaction, productOperations, attribute))
        End Function

        Public Function SetProductMedium(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ValidationView
            Return Validate(Function(s) s.SetProductMedium(login, shift, transaction, productOperation, medium))
        End Function

        Public Function SetProductUnitPriceVariation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, unitPriceVariation As AttributeView) As ValidationView
            Return Validate(Function(s) s.SetProductUnitPriceVariation(login, shift, transaction, productOperation, unitPriceVariation))
        End Function

        Public Function SetSaleAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView(), attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.SetSaleAttribute(login, shift, transaction, productOperations, attribute))
        End Function

        Public Function StartProductAttributesEdition(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As AttributeEditionModeEnum) As ValidationView
            Return Validate(Function(s) s.StartProductAttributesEdition(login, shift, transaction, productOperation, mode))
        End Function

        Public Function StopProductAttributesEdition(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As AttributeEditionModeEnum) As ValidationView
            Return Validate(Function(s) s.StopProductAttributesEdition(login, shift, transaction, productOperation, mode))
        End Function

        Public Function ValidateProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.ValidateProductAttribute(login, shift, transaction, productOperation, productIndex, attribute))
        End Function
    End Class

    Public Class ProductOperationServiceManager
        Inherits ServiceManager(Of ProductOperationService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ProductOperationServiceManager

        Public Function GetConsumerCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView()
            Return First(Function(s) s.GetConsumerCategories(login, shift, transaction, productOperation))
        End Function

        Public Function GetConsumerCategory(login As LoginView, consumerCategoryId As String) As ConsumerCategoryView
            Return First(Function(s) s.GetConsumerCategory(login, consumerCategoryId))
        End Function

        Public Function GetPreferredConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView
            Return First(Function(s) s.GetPreferredConsumerCategory(login, shift, transaction, productOperation))
        End Function

        Public Function GetPreferredPriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView
            Return First(Function(s) s.GetPreferredPriceCategory(login, shift, transaction, productOperation))
        End Function

        Public Function GetPreferredProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView
            Return First(Function(s) s.GetPreferredProduct(login, shift, transaction, productOperation))
        End Function

        Public Function GetPreferredProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView
            Return First(Function(s) s.GetPreferredProductCategory(login, shift, transaction, productOperation))
        End Function

        Public Function GetPreferredValidityCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityCategoryView
            Return First(Function(s) s.GetPreferredValidityCategory(login, shift, transaction, productOperation))
        End Function

        Public Function GetPriceCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView()
            Return First(Function(s) s.GetPriceCategories(login, shift, transaction, productOperation))
        End Function

        Public Function GetPriceCategory(login As LoginView, priceCategoryId As String) As PriceCategoryView
            Return First(Function(s) s.GetPriceCategory(login, priceCategoryId))
        End Function

        Public Function GetProduct(login As LoginView, productId As String) As ProductView
            Return First(Function(s) s.GetProduct(login, productId))
        End Function

        Public Function GetProductCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView()
            Return First(Function(s) s.GetProductCategories(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductCategory(login As LoginView, productCategoryId As String) As ProductCategoryView
            Return First(Function(s) s.GetProductCategory(login, productCategoryId))
        End Function

        Public Function GetProductOperation(login As LoginView, productOperationId As String) As ProductOperationView
            Return First(Function(s) s.GetProductOperation(login, productOperationId))
        End Function

        Public Function GetProductReport(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ReportDocument
            Return First(Function(s) s.GetProductReport(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductRight(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, [function] As ProductFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetProductRight(login, shift, transaction, productOperation, [function]))
        End Function

        Public Function GetProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView()
            Return First(Function(s) s.GetProducts(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductsFromCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, typesFilter As ProductTypeFilterEnum) As ProductView()
            Return First(Function(s) s.GetProductsFromCategories(login, shift, transaction, productOperation, typesFilter))
        End Function

        Public Function GetQuantityFilter(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As NumericAttributeTypeView
            Return First(Function(s) s.GetQuantityFilter(login, shift, transaction, productOperation))
        End Function

        Public Function GetQuantityThreshold(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Integer
            Return First(Function(s) s.GetQuantityThreshold(login, shift, transaction, productOperation))
        End Function

        Public Function GetValidityCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityCategoryView()
            Return First(Function(s) s.GetValidityCategories(login, shift, transaction, productOperation))
        End Function

        Public Function GetValidityCategory(login As LoginView, validityCategoryId As String) As ValidityCategoryView
            Return First(Function(s) s.GetValidityCategory(login, validityCategoryId))
        End Function

        Public Function GetValidityStartDateFilter(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As DateAttributeTypeView
            Return First(Function(s) s.GetValidityStartDateFilter(login, shift, transaction, productOperation))
        End Function

        Public Function GetValidityStartDatePreference(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityStartDatePreferenceView
            Return First(Function(s) s.GetValidityStartDatePreference(login, shift, transaction, productOperation))
        End Function

        Public Function SetProductUnitPrice(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.SetProductUnitPrice(login, shift, transaction, productOperation))
        End Function

        Public Function SetProductValidityEndDate(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.SetProductValidityEndDate(login, shift, transaction, productOperation))
        End Function

        Public Function ValidateConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, consumerCategory As ConsumerCategoryView) As ValidationView
            Return Validate(Function(s) s.ValidateConsumerCategory(login, shift, transaction, productOperation, consumerCategory))
        End Function

        Public Function ValidateDeposit(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.ValidateDeposit(login, shift, transaction, productOperation))
        End Function

        Public Function ValidatePriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, priceCategory As PriceCategoryView) As ValidationView
            Return Validate(Function(s) s.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory))
        End Function

        Public Function ValidateProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, product As ProductView) As ValidationView
            Return Validate(Function(s) s.ValidateProduct(login, shift, transaction, productOperation, product))
        End Function

        Public Function ValidateProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productCategory As ProductCategoryView) As ValidationView
            Return Validate(Function(s) s.ValidateProductCategory(login, shift, transaction, productOperation, productCategory))
        End Function

        Public Function ValidateValidityCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, validityCategory As ValidityCategoryView) As ValidationView
            Return Validate(Function(s) s.ValidateValidityCategory(login, shift, transaction, productOperation, validityCategory))
        End Function
    End Class

    Public Class ReportServiceManager
        Inherits ServiceManager(Of ReportService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ReportServiceManager

        Public Function GetReportAttributeTypes(login As LoginView, shift As ShiftView, report As ReportView) As AttributeTypeView()
            Return First(Function(s) s.GetReportAttributeTypes(login, shift, report))
        End Function

        Public Function GetReportDocument(login As LoginView, shift As ShiftView, report As ReportView, attributes As AttributeView(), addressee As AttributeView()) As ReportDocument
            Return First(Function(s) s.GetReportDocument(login, shift, report, attributes, addressee))
        End Function

        Public Function GetReportEMail(login As LoginView, shift As ShiftView, report As ReportView, attributes As AttributeView(), addressee As AttributeView()) As EMailView
            Return First(Function(s) s.GetReportEMail(login, shift, report, attributes, addressee))
        End Function

        Public Function GetReports(login As LoginView, shift As ShiftView, reportType As ReportTypeEnum) As ReportView()
            Return Join(Function(s) s.GetReports(login, shift, reportType))
        End Function
    End Class

    Public Class ShiftServiceManager
        Inherits ServiceManager(Of ShiftService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ShiftServiceManager

        Public Function CancelTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToCancel As TransactionView, mode As TransactionCancellationModeEnum) As ProductOperationView()
            Return Join(Function(s) s.CancelTransaction(login, shift, transaction, transactionToCancel, mode))
        End Function

        Public Function CloseShift(login As LoginView, shift As ShiftView, skipTransmission As Boolean) As ValidationView
            Return Validate(Function(s) s.CloseShift(login, shift, skipTransmission))
        End Function

        Public Function CreateShift(login As LoginView) As ShiftView
            Return First(Function(s) s.CreateShift(login))
        End Function

        Public Function GetAccountingDateFilter(login As LoginView, shift As ShiftView) As DateAttributeTypeView
            Return First(Function(s) s.GetAccountingDateFilter(login, shift))
        End Function

        Public Function GetAccountingDates(login As LoginView) As Date()
            Return First(Function(s) s.GetAccountingDates(login))
        End Function

        Public Function GetClosedShifts(login As LoginView, accountingDate As Date) As ShiftView()
            Return First(Function(s) s.GetClosedShifts(login, accountingDate))
        End Function

        Public Function GetCurrentShift(login As LoginView) As ShiftView
            Return First(Function(s) s.GetCurrentShift(login))
        End Function

        Public Function GetFinishedTransactionCount(login As LoginView, shift As ShiftView) As Integer
            Return First(Function(s) s.GetFinishedTransactionCount(login, shift))
        End Function

        Public Function GetShift(login As LoginView, shiftId As String) As ShiftView
            Return First(Function(s) s.GetShift(login, shiftId))
        End Function

        Public Function GetShiftFilter(login As LoginView, filterId As String) As FilterView
            Return First(Function(s) s.GetShiftFilter(login, filterId))
        End Function

        Public Function GetShiftFilterAttributeTypes(login As LoginView, shift As ShiftView, filter As FilterView) As AttributeTypeView()
            Return First(Function(s) s.GetShiftFilterAttributeTypes(login, shift, filter))
        End Function

        Public Function GetShiftFilters(login As LoginView, shift As ShiftView) As FilterView()
            Return Join(Function(s) s.GetShiftFilters(login, shift))
        End Function

        Public Function GetShiftHistory(login As LoginView, shift As ShiftView, filter As FilterView, attributes As AttributeView(), objectTable As DataTable) As Integer
            Return First(Function(s) s.GetShiftHistory(login, shift, filter, attributes, objectTable))
        End Function

        Public Function GetShiftPreference(login As LoginView, shift As ShiftView) As ShiftPreferenceView
            Return First(Function(s) s.GetShiftPreference(login, shift))
        End Function

        Public Function GetShiftRight(login As LoginView, shift As ShiftView, [function] As ShiftFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetShiftRight(login, shift, [function]))
        End Function

        Public Function GetShiftTurnoverInMainCurrency(login As LoginView, shift As ShiftView) As Decimal
            Return First(Function(s) s.GetShiftTurnoverInMainCurrency(login, shift))
        End Function

        Public Function OpenShift(login As LoginView, shift As ShiftView) As ValidationView
            Return Validate(Function(s) s.OpenShift(login, shift))
        End Function

        Public Function RemoveAdjustments(login As LoginView, shift As ShiftView) As ValidationView
            Return Validate(Function(s) s.RemoveAdjustments(login, shift))
        End Function

        Public Function SetShiftAccountingDate(login As LoginView, shift As ShiftView, accountingDate As Date) As ValidationView
            Return Validate(Function(s) s.SetShiftAccountingDate(login, shift, accountingDate))
        End Function

        Public Function SetShiftFilterAttribute(login As LoginView, shift As ShiftView, filter As FilterView, attribute As AttributeView) As AttributeTypeView()
            Return First(Function(s) s.SetShiftFilterAttribute(login, shift, filter, attribute))
        End Function

        Public Function ValidateCancelTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToCancel As TransactionView) As ValidationView
            Return Validate(Function(s) s.ValidateCancelTransaction(login, shift, transaction, transactionToCancel))
        End Function

        Public Function ValidateCloseShift(login As LoginView, shift As ShiftView) As ValidationView
            Return Validate(Function(s) s.ValidateCloseShift(login, shift))
        End Function

        Public Function ValidateCurrentShift(login As LoginView) As ValidationView
            Return Validate(Function(s) s.ValidateCurrentShift(login))
        End Function

        Public Function VerifyShiftSignature(login As LoginView, shift As ShiftView) As ValidationView
            Return Validate(Function(s) s.VerifyShiftSignature(login, shift))
        End Function
    End Class

    Public Class TransactionAdditionalDataServiceManager
        Inherits ServiceManager(Of TransactionAdditionalDataService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New TransactionAdditionalDataServiceManager

        Public Function AddTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.AddTransactionAttribute(login, shift, transaction, attribute))
        End Function

        Public Function GetTransactionAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return First(Function(s) s.GetTransactionAttributeType(login, attributeTypeId))
        End Function

        Public Function GetTransactionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeTypeView()
            Return First(Function(s) s.GetTransactionAttributeTypes(login, shift, transaction))
        End Function

        Public Function GetTransactionAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeView()
            Return First(Function(s) s.GetTransactionAttributes(login, shift, transaction))
        End Function

        Public Function RemoveTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.RemoveTransactionAttribute(login, shift, transaction, attribute))
        End Function

        Public Function ValidateTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Validate(Function(s) s.ValidateTransactionAttribute(login, shift, transaction, attribute))
        End Function
    End Class

    Public Class TransactionServiceManager
        Inherits ServiceManager(Of TransactionService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New TransactionServiceManager

        Public Function AddPaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView
            Return Validate(Function(s) s.AddPaymentOperation(login, shift, transaction, paymentOperation))
        End Function

        Public Function AddProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.AddProductOperation(login, shift, transaction, productOperation))
        End Function

        Public Function BeginPersistence(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.BeginPersistence(login, shift, transaction))
        End Function

        Public Function CancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ProductOperationView()
            Return Join(Function(s) s.CancelProductOperation(login, shift, transaction, productOperation, mode))
        End Function

        Public Function CloseTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.CloseTransaction(login, shift, transaction))
        End Function

        Public Function CreateTransaction(login As LoginView, shift As ShiftView) As TransactionView
            Return First(Function(s) s.CreateTransaction(login, shift))
        End Function

        Public Function EndPersistence(commit As Boolean) As ValidationView
            Return Validate(Function(s) s.EndPersistence(commit))
        End Function

        Public Function ExportInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ValidationView
            Return Validate(Function(s) s.ExportInvoiceReport(login, shift, transaction, attributes, invoiceReport))
        End Function

        Public Function GetFilteredPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView, filter As FilterView, attributes As AttributeView()) As PaymentOperationView()
            Return First(Function(s) s.GetFilteredPaymentOperations(login, shift, transaction, filter, attributes))
        End Function

        Public Function GetInvoiceAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As AttributeTypeView()
            Return First(Function(s) s.GetInvoiceAttributeTypes(login, shift, transaction, addresseeId, invoiceReport))
        End Function

        Public Function GetInvoiceEMail(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As EMailView
            Return First(Function(s) s.GetInvoiceEMail(login, shift, transaction, addresseeId, invoiceReport))
        End Function

        Public Function GetInvoiceEMailAttributeType(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As ListAttributeTypeView
            Return First(Function(s) s.GetInvoiceEMailAttributeType(login, shift, transaction, addresseeId, invoiceReport))
        End Function

        Public Function GetInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ReportDocument
            Return First(Function(s) s.GetInvoiceReport(login, shift, transaction, attributes, invoiceReport))
        End Function

        Public Function GetInvoiceReportsForEndTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Join(Function(s) s.GetInvoiceReportsForEndTransaction(login, shift, transaction))
        End Function

        Public Function GetInvoiceReportsOnDemandWithReducedFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Join(Function(s) s.GetInvoiceReportsOnDemandWithReducedFormat(login, shift, transaction))
        End Function

        Public Function GetInvoiceReportsOnDemandWithStandardFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Join(Function(s) s.GetInvoiceReportsOnDemandWithStandardFormat(login, shift, transaction))
        End Function

        Public Function GetPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()
            Return First(Function(s) s.GetPaymentOperations(login, shift, transaction))
        End Function

        Public Function GetProductOperationDeletionMode(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationDeletionModeEnum?
            Return First(Function(s) s.GetProductOperationDeletionMode(login, shift, transaction, productOperation))
        End Function

        Public Function GetProductOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As ProductOperationView()
            Return First(Function(s) s.GetProductOperations(login, shift, transaction))
        End Function

        Public Function GetTransaction(login As LoginView, transactionId As String) As TransactionView
            Return First(Function(s) s.GetTransaction(login, transactionId))
        End Function

        Public Function GetTransactionDiscountProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationView
            Return First(Function(s) s.GetTransactionDiscountProductOperation(login, shift, transaction, productOperation))
        End Function

        Public Function GetTransactionLogo(login As LoginView, shift As ShiftView, transaction As TransactionView) As Image
            Return First(Function(s) s.GetTransactionLogo(login, shift, transaction))
        End Function

        Public Function GetTransactionReport(login As LoginView, shift As ShiftView, transaction As TransactionView) As ReportDocument
            Return First(Function(s) s.GetTransactionReport(login, shift, transaction))
        End Function

        Public Function GetTransactionRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As TransactionFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetTransactionRight(login, shift, transaction, [function]))
        End Function

        Public Function IsBasketFiller(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.IsBasketFiller(login, shift, transaction))
        End Function

        Public Function PrintInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ValidationView
            Return Validate(Function(s) s.PrintInvoiceReport(login, shift, transaction, attributes, invoiceReport))
        End Function

        Public Function RemovePaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView
            Return Validate(Function(s) s.RemovePaymentOperation(login, shift, transaction, paymentOperation))
        End Function

        Public Function RemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.RemoveProductOperation(login, shift, transaction, productOperation))
        End Function

        Public Function SendInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView, emailAddress As String) As ValidationView
            Return Validate(Function(s) s.SendInvoiceReport(login, shift, transaction, attributes, invoiceReport, emailAddress))
        End Function

        Public Function UpdateShiftFromOrderVoucher(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Validate(Function(s) s.UpdateShiftFromOrderVoucher(login, shift, transaction))
        End Function

        Public Function ValidateCancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ValidationView
            Return Validate(Function(s) s.ValidateCancelProductOperation(login, shift, transaction, productOperation, mode))
        End Function

        Public Function ValidateInvoiceAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, addressee As String, InvoiceReport As InvoiceReportView) As ValidationView
            Return Validate(Function(s) s.ValidateInvoiceAttribute(login, shift, transaction, addressee, InvoiceReport))
        End Function

        Public Function ValidateProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.ValidateProductOperation(login, shift, transaction, productOperation))
        End Function

        Public Function ValidateRemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Validate(Function(s) s.ValidateRemoveProductOperation(login, shift, transaction, productOperation))
        End Function
    End Class

    Public Class B2BCustomerAdditionalDataServiceManager
        Inherits ServiceManager(Of B2BCustomerAdditionalDataService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New B2BCustomerAdditionalDataServiceManager
    End Class

    ''' <summary>
    ''' The manager whose name the CRM namespace also declares (see CashDeskB2CCustomerViews).
    ''' </summary>
    <HideModuleName>
    Public Module CashDeskB2CCustomerManager
        Public Class B2CCustomerServiceManager
            Inherits ServiceManager(Of B2CCustomerService)

            Private Sub New()
            End Sub

            Public Shared ReadOnly Property MyInstance As New B2CCustomerServiceManager

            Public Function GetB2CCustomer(login As LoginView, b2CCustomerId As String) As B2CCustomerView
                Return First(Function(s) s.GetB2CCustomer(login, b2CCustomerId))
            End Function

            Public Function GetB2CCustomerShortView(login As LoginView, b2CCustomerId As String) As ShortView
                Return First(Function(s) s.GetB2CCustomerShortView(login, b2CCustomerId))
            End Function

            Public Function GetB2CCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2CCustomerView()
                Return First(Function(s) s.GetB2CCustomers(login, shift, transaction, productOperation))
            End Function

            Public Function GetPreferredB2CCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2CCustomerView
                Return First(Function(s) s.GetPreferredB2CCustomer(login, shift, transaction, productOperation))
            End Function

            Public Function GetTransactionB2CCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView) As ListAttributeTypeView
                Return First(Function(s) s.GetTransactionB2CCustomers(login, shift, transaction))
            End Function

            Public Function ValidateB2CCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2cCustomer As B2CCustomerView) As ValidationView
                Return Validate(Function(s) s.ValidateB2CCustomer(login, shift, transaction, productOperation, b2cCustomer))
            End Function
        End Class
    End Module

End Namespace
