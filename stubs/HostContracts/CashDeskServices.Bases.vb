' Stand-in for the cash-desk host's service contracts: the base classes of the cash-desk services.
' A plug-in's service inherits one and overrides what it answers; every member here answers
' Nothing ("not my business"), so that the manager hands the call on to the next registered
' service, or does nothing.
Imports System.Collections.Specialized
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports Skidata.ConfiguratorServices
Imports Skidata.Services

Namespace Skidata.CashDeskServices

    Public MustInherit Class ActionPadService
        Protected Sub New()
        End Sub

        Public Overridable Function GetActionInfos(login As Services.LoginView, buttonActionId As String, userTagTable As StringDictionary) As ActionInfoView()
            Return Nothing
        End Function

        Public Overridable Function GetActionPad(login As Services.LoginView, actionPadId As String) As ActionPadView
            Return Nothing
        End Function

        Public Overridable Function GetMainActionPad(login As Services.LoginView, role As ActionPadRoleEnum) As ActionPadView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class B2BCustomerService
        Protected Sub New()
        End Sub

        Public Overridable Function GetB2BCustomer(login As LoginView, b2bCustomerId As String) As B2BCustomerView
            Return Nothing
        End Function

        Public Overridable Function GetB2BCustomerRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As B2BCustomerFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetB2BCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView()
            Return Nothing
        End Function

        Public Overridable Function GetPreferredB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2BCustomerView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionB2BCustomerModificationAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToModify As TransactionView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetTransactionPriceCategoryModificationRight(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ModifyTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView) As TransactionView
            Return Nothing
        End Function

        Public Overridable Function ModifyTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView, priceCategory As PriceCategoryView, voucher As String) As TransactionView
            Return Nothing
        End Function

        Public Overridable Function SetTransactionB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetTransactionB2BCustomerModificationAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToModify As TransactionView, attribute As AttributeView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function ValidateB2BCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateTransactionB2BCustomerModification(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateTransactionB2BCustomerModification(login As LoginView, shift As ShiftView, transaction As TransactionView, b2bCustomer As B2BCustomerView, priceCategory As PriceCategoryView, voucher As String) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class B2CCustomerService
        Protected Sub New()
        End Sub

        Public Overridable Function GetB2CCustomer(login As LoginView, b2CCustomerId As String) As B2CCustomerView
            Return Nothing
        End Function

        Public Overridable Function GetB2CCustomerShortView(login As LoginView, b2CCustomerId As String) As ShortView
            Return Nothing
        End Function

        Public Overridable Function GetB2CCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2CCustomerView()
            Return Nothing
        End Function

        Public Overridable Function GetPreferredB2CCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As B2CCustomerView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionB2CCustomers(login As LoginView, shift As ShiftView, transaction As TransactionView) As ListAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function ValidateB2CCustomer(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, b2cCustomer As B2CCustomerView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class CashDrawerService
        Protected Sub New()
        End Sub

        Public Overridable Function GetCashDrawerRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As CashDrawerFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function OpenCashDrawer(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class CurrencyService
        Protected Sub New()
        End Sub

        Public Overridable Function Convert(amount As Decimal, currencyFrom As CurrencyView, currencyTo As CurrencyView) As Decimal
            Return Nothing
        End Function

        Public Overridable Function Format(amount As Decimal, currency As CurrencyView) As String
            Return Nothing
        End Function

        Public Overridable Function GetCurrency(login As LoginView, currencyId As String) As CurrencyView
            Return Nothing
        End Function

        Public Overridable Function GetMainCurrency(login As LoginView) As CurrencyView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class DataCarrierService
        Protected Sub New()
        End Sub

        Public Overridable Function GetApplicationActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetApplicationActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView) As DataCarrierActionView()
            Return Nothing
        End Function

        Public Overridable Function GetApplications(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As DataCarrierApplicationView()
            Return Nothing
        End Function

        Public Overridable Function GetDataCarrierActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetDataCarrierActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As DataCarrierActionView()
            Return Nothing
        End Function

        Public Overridable Function GetDataCarrierReportDocument(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, report As ReportView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetDataCarrierReports(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ReportView()
            Return Nothing
        End Function

        Public Overridable Function GetDataCarrierRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As DataCarrierFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetPermissionActionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetPermissionActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView) As DataCarrierActionView()
            Return Nothing
        End Function

        Public Overridable Function GetPermissionReportDocument(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, report As ReportView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetPermissionReports(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView) As ReportView()
            Return Nothing
        End Function

        Public Overridable Function GetPermissions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView) As DataCarrierPermissionView()
            Return Nothing
        End Function

        Public Overridable Function GetProductOperationsFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetProductOperationsFromPermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetPropertySheetControl(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As PropertySheetView
            Return Nothing
        End Function

        Public Overridable Function GetReadingMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetRecyclingMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function PerformApplicationAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function PerformDataCarrierAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function PerformPermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attributes As AttributeView()) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ReadDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ReadDataCarrierExView
            Return Nothing
        End Function

        Public Overridable Function RecycleDataCarriers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetPermissionActionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView, attribute As AttributeView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function TranslateDataCarrierId(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, id As String) As String
            Return Nothing
        End Function

        Public Overridable Function UpdateProductOperationFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function UpdateTransactionFromDataCarrier(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateApplicationAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, action As DataCarrierActionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateDataCarrierAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, action As DataCarrierActionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateDataCarrierId(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, id As String) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidatePermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class ElectronicPaymentService
        Protected Sub New()
        End Sub

        Public Overridable Function CancelPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, electronicPayment As ElectronicPaymentView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function CheckPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, electronicPayment As ElectronicPaymentView) As ElectronicPaymentView
            Return Nothing
        End Function

        Public Overridable Function InitPaymentTerminal(login As LoginView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function StartPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ElectronicPaymentView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class FamilyService
        Protected Sub New()
        End Sub

        Public Overridable Function GetFamily(login As LoginView, familyId As String) As FamilyView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class IssuingService
        Protected Sub New()
        End Sub

        Public Overridable Function ClearIssuingWaitingQueue(login As LoginView, shift As ShiftView, transaction As TransactionView, message As String) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ContinueIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, issuing As IssuingView, mode As IssuingStatusManagementModeEnum, message As String) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetDuplicateTicketAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetIssuingPreference(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingPreferenceView
            Return Nothing
        End Function

        Public Overridable Function GetIssuingRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As IssuingFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetProductOperationIssuingStatus(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationIssuingStatusView
            Return Nothing
        End Function

        Public Overridable Function PauseIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function RestartIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function StartBatchTicketsIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView()) As IssuingView()
            Return Nothing
        End Function

        Public Overridable Function StartDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, attributes As AttributeView()) As IssuingView()
            Return Nothing
        End Function

        Public Overridable Function StartReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As IssuingView
            Return Nothing
        End Function

        Public Overridable Function StartTicketsIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As IssuingView
            Return Nothing
        End Function

        Public Overridable Sub UpdateIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, issuing As IssuingView)
        End Sub

        Public Overridable Function ValidateDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class LoginService
        Protected Sub New()
        End Sub

        Public Overridable Function GetAutoLogon() As LoginView
            Return Nothing
        End Function

        Public Overridable Function GetCompanies(login As LoginView) As CompanyView()
            Return Nothing
        End Function

        Public Overridable Function GetCompany(login As LoginView, companyId As String) As CompanyView
            Return Nothing
        End Function

        Public Overridable Function GetCulture(login As LoginView, cultureId As String) As CultureView
            Return Nothing
        End Function

        Public Overridable Function GetCultures(login As LoginView) As CultureView()
            Return Nothing
        End Function

        Public Overridable Function GetLoginAttributeTypes(login As LoginView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetLoginRight(login As LoginView, [function] As LoginFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetSaleProfile(login As LoginView, saleProfileId As String) As SaleProfileView
            Return Nothing
        End Function

        Public Overridable Function GetSeasonName(login As LoginView) As String
            Return Nothing
        End Function

        Public Overridable Function GetUser(login As LoginView, userId As String) As UserView
            Return Nothing
        End Function

        Public Overridable Function SetAutoLogon(autoLogon As LoginView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetLogin(login As LoginView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetLoginAttribute(login As LoginView, attribute As AttributeView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function UpdateLoginFromAttributes(login As LoginView) As LoginView
            Return Nothing
        End Function

        Public Overridable Function ValidateLogin(login As LoginView) As LoginValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class LogoutService
        Protected Sub New()
        End Sub

        Public Overridable Function ValidateLogout(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class OnLineService
        Protected Sub New()
        End Sub

        Public Overridable Function GetCounters(login As LoginView) As OnLineServiceShortView()
            Return Nothing
        End Function

        Public Overridable Function GetServers(login As LoginView) As OnLineServiceShortView()
            Return Nothing
        End Function

        Public Overridable Function ReconnectServerOffLine(login As LoginView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class OrderService
        Protected Sub New()
        End Sub

        Public Overridable Function GetOrder(login As LoginView, orderId As String) As OrderView
            Return Nothing
        End Function

        Public Overridable Function GetOrderPayment(login As LoginView, orderPaymentId As String) As OrderPaymentView
            Return Nothing
        End Function

        Public Overridable Function GetOrderPaymentShortView(login As LoginView, orderPaymentId As String) As ShortView
            Return Nothing
        End Function

        Public Overridable Function GetOrderShortView(login As LoginView, orderId As String) As ShortView
            Return Nothing
        End Function

        Public Overridable Function IsQuote(login As LoginView, order As OrderView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function UpdateOrderFromShift(login As LoginView, shift As ShiftView, transaction As TransactionView, order As OrderView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function UpdateShiftFromOrder(login As LoginView, shift As ShiftView, transaction As TransactionView, order As OrderView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function UpdateShiftFromOrderPayment(login As LoginView, shift As ShiftView, transaction As TransactionView, orderPayment As OrderPaymentView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class PaymentAdditionalDataService
        Protected Sub New()
        End Sub

        Public Overridable Function AddPaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetPaymentAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetPaymentAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetPaymentAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As AttributeView()
            Return Nothing
        End Function

        Public Overridable Function RemovePaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidatePaymentAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class PaymentOperationService
        Protected Sub New()
        End Sub

        Public Overridable Function ApplyPaymentOperationRoundingRules(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView, remainingAmountInMainCurrency As Decimal) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetMandatoryPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetPaymentOperation(paymentOperationId As String) As PaymentOperationView
            Return Nothing
        End Function

        Public Overridable Function GetPaymentReport(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetPaymentType(login As LoginView, paymentTypeId As String) As PaymentTypeView
            Return Nothing
        End Function

        Public Overridable Function GetPaymentTypeForCash(login As LoginView, shift As ShiftView, transaction As TransactionView, additionnalReferenceId As String) As PaymentTypeView
            Return Nothing
        End Function

        Public Overridable Function GetPaymentTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetPreferredPaymentType(login As LoginView, shift As ShiftView, transaction As TransactionView, additionnalReferenceId As String) As PaymentTypeView
            Return Nothing
        End Function

        Public Overridable Function GetRefundPreference(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As RefundPreferenceView
            Return Nothing
        End Function

        Public Overridable Function ValidatePaymentType(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentType As PaymentTypeView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class ProductAdditionalDataService
        Protected Sub New()
        End Sub

        Public Overridable Function AddProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function AddProductOperationTypeAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetMandatoryAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetOptionalAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetProductAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetProductAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetProductAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer) As AttributeView()
            Return Nothing
        End Function

        Public Overridable Function GetProductMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetProductMedium(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeView
            Return Nothing
        End Function

        Public Overridable Function GetProductMediumMandatoryAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetProductOperationTypeAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetProductUnitPriceVariationType(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As NumericAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetRecommendedAdditionalProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, withPricesInitialization As Boolean) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetSaleAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView()) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function RemoveProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ResetSaleAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView(), attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetProductMedium(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetProductUnitPriceVariation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, unitPriceVariation As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetSaleAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperations As ProductOperationView(), attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function StartProductAttributesEdition(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As AttributeEditionModeEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function StopProductAttributesEdition(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As AttributeEditionModeEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateProductAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productIndex As Integer, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class ProductOperationService
        Protected Sub New()
        End Sub

        Public Overridable Function GetConsumerCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView()
            Return Nothing
        End Function

        Public Overridable Function GetConsumerCategory(login As LoginView, consumerCategoryId As String) As ConsumerCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetPreferredConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetPreferredPriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetPreferredProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView
            Return Nothing
        End Function

        Public Overridable Function GetPreferredProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetPreferredValidityCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetPriceCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView()
            Return Nothing
        End Function

        Public Overridable Function GetPriceCategory(login As LoginView, priceCategoryId As String) As PriceCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetProduct(login As LoginView, productId As String) As ProductView
            Return Nothing
        End Function

        Public Overridable Function GetProductCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView()
            Return Nothing
        End Function

        Public Overridable Function GetProductCategory(login As LoginView, productCategoryId As String) As ProductCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetProductOperation(login As LoginView, productOperationId As String) As ProductOperationView
            Return Nothing
        End Function

        Public Overridable Function GetProductReport(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetProductRight(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, [function] As ProductFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView()
            Return Nothing
        End Function

        Public Overridable Function GetProductsFromCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, typesFilter As ProductTypeFilterEnum) As ProductView()
            Return Nothing
        End Function

        Public Overridable Function GetQuantityFilter(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As NumericAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetQuantityThreshold(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Integer
            Return Nothing
        End Function

        Public Overridable Function GetValidityCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityCategoryView()
            Return Nothing
        End Function

        Public Overridable Function GetValidityCategory(login As LoginView, validityCategoryId As String) As ValidityCategoryView
            Return Nothing
        End Function

        Public Overridable Function GetValidityStartDateFilter(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As DateAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetValidityStartDatePreference(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidityStartDatePreferenceView
            Return Nothing
        End Function

        Public Overridable Function SetProductUnitPrice(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetProductValidityEndDate(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, consumerCategory As ConsumerCategoryView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateDeposit(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidatePriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, priceCategory As PriceCategoryView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, product As ProductView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productCategory As ProductCategoryView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateValidityCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, validityCategory As ValidityCategoryView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class ReportService
        Protected Sub New()
        End Sub

        Public Overridable Function GetReportAttributeTypes(login As LoginView, shift As ShiftView, report As ReportView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetReportDocument(login As LoginView, shift As ShiftView, report As ReportView, attributes As AttributeView(), addressee As AttributeView()) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetReportEMail(login As LoginView, shift As ShiftView, report As ReportView, attributes As AttributeView(), addressee As AttributeView()) As EMailView
            Return Nothing
        End Function

        Public Overridable Function GetReports(login As LoginView, shift As ShiftView, reportType As ReportTypeEnum) As ReportView()
            Return Nothing
        End Function
    End Class

    Public MustInherit Class ShiftService
        Protected Sub New()
        End Sub

        Public Overridable Function CancelTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToCancel As TransactionView, mode As TransactionCancellationModeEnum) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function CloseShift(login As LoginView, shift As ShiftView, skipTransmission As Boolean) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function CreateShift(login As LoginView) As ShiftView
            Return Nothing
        End Function

        Public Overridable Function GetAccountingDateFilter(login As LoginView, shift As ShiftView) As DateAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetAccountingDates(login As LoginView) As Date()
            Return Nothing
        End Function

        Public Overridable Function GetClosedShifts(login As LoginView, accountingDate As Date) As ShiftView()
            Return Nothing
        End Function

        Public Overridable Function GetCurrentShift(login As LoginView) As ShiftView
            Return Nothing
        End Function

        Public Overridable Function GetFinishedTransactionCount(login As LoginView, shift As ShiftView) As Integer
            Return Nothing
        End Function

        Public Overridable Function GetShift(login As LoginView, shiftId As String) As ShiftView
            Return Nothing
        End Function

        Public Overridable Function GetShiftFilter(login As LoginView, filterId As String) As FilterView
            Return Nothing
        End Function

        Public Overridable Function GetShiftFilterAttributeTypes(login As LoginView, shift As ShiftView, filter As FilterView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetShiftFilters(login As LoginView, shift As ShiftView) As FilterView()
            Return Nothing
        End Function

        Public Overridable Function GetShiftHistory(login As LoginView, shift As ShiftView, filter As FilterView, attributes As AttributeView(), objectTable As DataTable) As Integer
            Return Nothing
        End Function

        Public Overridable Function GetShiftPreference(login As LoginView, shift As ShiftView) As ShiftPreferenceView
            Return Nothing
        End Function

        Public Overridable Function GetShiftRight(login As LoginView, shift As ShiftView, [function] As ShiftFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetShiftTurnoverInMainCurrency(login As LoginView, shift As ShiftView) As Decimal
            Return Nothing
        End Function

        Public Overridable Function OpenShift(login As LoginView, shift As ShiftView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function RemoveAdjustments(login As LoginView, shift As ShiftView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetShiftAccountingDate(login As LoginView, shift As ShiftView, accountingDate As Date) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SetShiftFilterAttribute(login As LoginView, shift As ShiftView, filter As FilterView, attribute As AttributeView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function ValidateCancelTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToCancel As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateCloseShift(login As LoginView, shift As ShiftView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateCurrentShift(login As LoginView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function VerifyShiftSignature(login As LoginView, shift As ShiftView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class TransactionAdditionalDataService
        Protected Sub New()
        End Sub

        Public Overridable Function AddTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetTransactionAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeView()
            Return Nothing
        End Function

        Public Overridable Function RemoveTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class TransactionService
        Protected Sub New()
        End Sub

        Public Overridable Function AddPaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function AddProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function BeginPersistence(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function CancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function CloseTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function CreateTransaction(login As LoginView, shift As ShiftView) As TransactionView
            Return Nothing
        End Function

        Public Overridable Function EndPersistence(commit As Boolean) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ExportInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetFilteredPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView, filter As FilterView, attributes As AttributeView()) As PaymentOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As AttributeTypeView()
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceEMail(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As EMailView
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceEMailAttributeType(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As ListAttributeTypeView
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceReportsForEndTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceReportsOnDemandWithReducedFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Nothing
        End Function

        Public Overridable Function GetInvoiceReportsOnDemandWithStandardFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
            Return Nothing
        End Function

        Public Overridable Function GetPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetProductOperationDeletionMode(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationDeletionModeEnum?
            Return Nothing
        End Function

        Public Overridable Function GetProductOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As ProductOperationView()
            Return Nothing
        End Function

        Public Overridable Function GetTransaction(login As LoginView, transactionId As String) As TransactionView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionDiscountProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationView
            Return Nothing
        End Function

        Public Overridable Function GetTransactionLogo(login As LoginView, shift As ShiftView, transaction As TransactionView) As Image
            Return Nothing
        End Function

        Public Overridable Function GetTransactionReport(login As LoginView, shift As ShiftView, transaction As TransactionView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetTransactionRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As TransactionFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function IsBasketFiller(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function PrintInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function RemovePaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function RemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function SendInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView, emailAddress As String) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function UpdateShiftFromOrderVoucher(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateCancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateInvoiceAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, addressee As String, InvoiceReport As InvoiceReportView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function ValidateRemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView
            Return Nothing
        End Function
    End Class

    Public MustInherit Class B2BCustomerAdditionalDataService
        Protected Sub New()
        End Sub
    End Class

End Namespace
