Imports GCRMService
Imports GInventoryService
Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports Skidata.CRMServices
Imports Skidata.Internationalization
Imports Skidata.Resources
Imports Skidata.Services
Imports Skidata.Windows.Forms

''' <summary>
''' Customization of the payment operation methods for G Installation
''' </summary>
Public Class GPaymentOperationService
    Inherits PaymentOperationService

    Private Const _cLocalizationDomain As Integer = 17

    Private _availablePaymentTypes As New Dictionary(Of String, PaymentTypeView)()
    Private _preferredPaymentType As PaymentTypeView
    Private _cashPaymentType As PaymentTypeView

    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

#Region " Singleton "

    Private Sub New()
        'Intentionally Empty
    End Sub

    Private Shared _myInstance As GPaymentOperationService = Nothing

    ''' <summary>
    ''' There is one shared instance, so the payment type cache and the report objects below are
    ''' shared by every caller.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GPaymentOperationService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GPaymentOperationService()
            End If
            Return _myInstance
        End Get
    End Property

#End Region

    Public Overrides Function GetRefundPreference(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView) As RefundPreferenceView
        If (paymentOperation Is Nothing) Then
            Return Nothing
        End If

        ' Refunds always propose the configured cash payment type, so without a configured cash
        ' code there is no refund preference.
        If (String.IsNullOrEmpty(MyGData.GDConfig.CashPayment_Code.Value)) Then
            'The config. has no cash payment
            Return Nothing
        End If

        Dim gPaymentType As GData.GPaymentType = GetGPaymentType(MyGBasic.FormatId(MyGData.GDConfig.CashPayment_CompanyCode, MyGData.GDConfig.CashPayment_Code))
        If (gPaymentType Is Nothing) Then
            Return Nothing
        End If
        Dim gCurrency As GData.GCurrency = Nothing
        ' A cash type marked as principal currency always refunds in the main currency, even if it
        ' has a default currency.
        If (Not gPaymentType.PrincipalCurrency.Value AndAlso Not String.IsNullOrEmpty(gPaymentType.DefaultCurrency.Value)) Then
            gCurrency = GetGCurrency(MyGBasic.FormatId(gPaymentType.DefaultCurrency_CompanyCode, gPaymentType.DefaultCurrency))
        End If
        If (gCurrency Is Nothing) Then
            gCurrency = MyGData.MainCurrency
        End If

        Dim autoRefundByCash As Boolean = False
        Dim pref As PreferenceView = GetCurrentPreference(login)
        If pref IsNot Nothing AndAlso pref.AutoRefundByCash Then
            ' We look at the preference as the cashier as asked to automatically refund the cash.
            ' So we need to check it is possible.
            ' If not, we must use the default.
            ' It is the same processing as CRMAction of type Return
            Dim gsOp As New GSale.GSOperation()
            ' Auto refund by cash is honoured only when the last sale operation was a refund. In
            ' every other case it is turned off.
            If MyGSale.FindLastOperation(gsOp) Then
                autoRefundByCash = (gsOp.OperationType = GSale.GDeclaration.EOperation.aRefund)
            End If
        End If

        Return New RefundPreferenceView(autoRefundByCash, New PaymentTypeView(MyGBasic.FormatId(gPaymentType.CompanyCode _
                                                                        , gPaymentType.Code _
                                                                        , gCurrency.CompanyCode _
                                                                        , gCurrency.Code) _
                                             , MyGData.GetLabel(gPaymentType) _
                                             , MyGBasic.FormatId(gCurrency.CompanyCode _
                                                                 , gCurrency.Code) _
                                             , gPaymentType.UseCashDrawer.Value))
    End Function

    ''' <summary>
    ''' Retrieve All Payment Type for the given login
    ''' </summary>
    ''' <param name="login"></param>
    ''' <remarks></remarks>
    Friend Sub InitPaymentTypes(ByVal login As LoginView)
        _availablePaymentTypes.Clear()
        _preferredPaymentType = Nothing
        _cashPaymentType = Nothing

        If login Is Nothing Then
            Exit Sub
        End If

        Dim gCompany As GData.GCompany = GetGCompany(login.CompanyId)
        If gCompany Is Nothing Then
            Exit Sub
        End If

        Dim preferenceRef As String = Nothing
        Dim pref As PreferenceView = GetCurrentPreference(login)
        If (pref IsNot Nothing) Then
            preferenceRef = pref.PaymentId
        End If

        Dim firstPaymentType As PaymentTypeView = Nothing

        Dim gpayment As New GData.GPaymentType
        Dim ret As Boolean = MyGData.FindFirstPaymentTypeToSale(gCompany, True, True, gpayment)
        While (ret)
            If gpayment.SelectCurrency.Value Then
                Dim paymentTypes As PaymentTypeView() = GetForeignCurrenciesPaymentTypeViews(login, gpayment)
                If (paymentTypes IsNot Nothing) AndAlso (paymentTypes.Length > 0) Then
                    ' A payment type that lets the cashier pick a currency gives one view per
                    ' currency. For the configured cash type, the first of those views is taken as
                    ' the cash payment type.
                    If gpayment.Code.Value = MyGData.GDConfig.CashPayment_Code.Value _
                         AndAlso gpayment.CompanyCode.Value = MyGData.GDConfig.CashPayment_CompanyCode.Value Then
                        _cashPaymentType = paymentTypes(0)
                    End If
                    For Each paymentType As PaymentTypeView In paymentTypes
                        ' Views are keyed by Id, so a repeated Id replaces the earlier view. The
                        ' first type seen stays the fallback.
                        _availablePaymentTypes(paymentType.Id) = paymentType
                        If (firstPaymentType Is Nothing) Then
                            firstPaymentType = paymentType
                        End If
                    Next
                End If
            Else
                ' An empty or unknown default currency falls back to the main currency.
                Dim gcurrency As GData.GCurrency = GetGCurrency(MyGBasic.FormatId(gpayment.DefaultCurrency_CompanyCode _
                                                                                           , gpayment.DefaultCurrency))
                If (gcurrency Is Nothing) Then
                    gcurrency = MyGData.MainCurrency
                End If
                Dim paymentType As New PaymentTypeView(MyGBasic.FormatId(gpayment.CompanyCode _
                                                                         , gpayment.Code _
                                                                         , gcurrency.CompanyCode _
                                                                         , gcurrency.Code) _
                                                      , MyGData.GetLabel(gpayment) _
                                                      , MyGBasic.FormatId(gcurrency.CompanyCode _
                                                                          , gcurrency.Code) _
                                                      , gpayment.UseCashDrawer.Value)
                _availablePaymentTypes(paymentType.Id) = paymentType

                If (firstPaymentType Is Nothing) Then
                    firstPaymentType = paymentType
                End If
                If gpayment.Code.Value = MyGData.GDConfig.CashPayment_Code.Value _
                AndAlso gpayment.CompanyCode.Value = MyGData.GDConfig.CashPayment_CompanyCode.Value Then
                    _cashPaymentType = paymentType
                End If
                ' The cashier's preferred payment is matched only against single-currency types,
                ' so a preference naming a currency-selecting type falls back to the first listed
                ' type.
                If (MyGBasic.FormatId(gpayment.CompanyCode, gpayment.Code) = preferenceRef) Then
                    _preferredPaymentType = paymentType
                End If
            End If
            ret = MyGData.FindNextPaymentTypeToSale(gpayment)
        End While

        ' When the preference or the cash type is not found, the first listed type is used. If no
        ' type is listed, both stay Nothing.
        If (_preferredPaymentType Is Nothing) Then
            _preferredPaymentType = firstPaymentType
        End If

        If (_cashPaymentType Is Nothing) Then
            _cashPaymentType = firstPaymentType
        End If

    End Sub

    ''' <summary>
    ''' The list of available payment types depends on the login
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="shift"></param>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPaymentTypes(ByVal login As LoginView, _
                                              ByVal shift As ShiftView, _
                                              ByVal transaction As TransactionView) As PaymentTypeView()
        If login Is Nothing Then
            Return Nothing
        End If

        ' The cache is filled only when empty. A later call with another login gets the list built
        ' for the first one until InitPaymentTypes runs again.
        If (_availablePaymentTypes.Count = 0) Then
            InitPaymentTypes(login)
        End If

        If _availablePaymentTypes.Count > 0 Then
            ' VB array bounds are inclusive, so Count - 1 gives exactly Count slots.
            Dim paymentTypes(_availablePaymentTypes.Values.Count - 1) As PaymentTypeView
            _availablePaymentTypes.Values.CopyTo(paymentTypes, 0)
            Return paymentTypes
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Return the payment type that should be used for refund instead of cash.
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="shift"></param>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPaymentTypeForCash(ByVal login As LoginView, _
                                                    ByVal shift As ShiftView, _
                                                    ByVal transaction As TransactionView, _
                                                    ByVal additionnalReferenceId As String) As PaymentTypeView
        If login Is Nothing Then
            Return Nothing
        End If

        If (_availablePaymentTypes.Count = 0) Then
            InitPaymentTypes(login)
        End If

        Return _cashPaymentType
    End Function

    ''' <summary>
    ''' Return the payment type that have to be pre-selected in the view.
    ''' The default G implementation do not depend on parameters
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="shift"></param>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPreferredPaymentType(ByVal login As LoginView, _
                                                      ByVal shift As ShiftView, _
                                                      ByVal transaction As TransactionView, _
                                                      ByVal additionnalReferenceId As String) As PaymentTypeView
        If login Is Nothing Then
            Return Nothing
        End If

        If (_availablePaymentTypes.Count = 0) Then
            InitPaymentTypes(login)
        End If

        Return _preferredPaymentType
    End Function

    Public Overrides Function GetPaymentType(ByVal login As LoginView, ByVal paymentTypeId As String) As PaymentTypeView
        ' Nota: the login cannot be null if user is logged in. But since this method could be also call when user is logged out (which is however required to have user being logged in), the test can not be done in a centralized way by the GTransactionService, but shall be done individually for each operation

        ' Get the gData PaymentType
        If String.IsNullOrEmpty(paymentTypeId) Then
            Return Nothing
        End If

        ' A payment type Id is made of a parent part, the payment type, and a child part, the
        ' currency, as built by the four-part FormatId below.
        Dim gDataPaymentType As GData.GPaymentType = GetGPaymentType(MyGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(paymentTypeId), GBasic.GGBasic.GetParentCodeFromId(paymentTypeId)))
        If gDataPaymentType Is Nothing Then
            Return Nothing
        End If

        ' Get the gData Currency
        Dim gDataCurrency As GData.GCurrency = Nothing
        ' The currency comes from the Id only for currency-selecting types. Otherwise the type's
        ' own default currency is used, and the currency part of the Id is ignored.
        If gDataPaymentType.SelectCurrency.Value Then
            gDataCurrency = GetGCurrency(MyGBasic.FormatId(GBasic.GGBasic.GetChildCompanyCodeFromId(paymentTypeId), GBasic.GGBasic.GetChildCodeFromId(paymentTypeId)))
        Else
            If gDataPaymentType.DefaultCurrency IsNot Nothing AndAlso Not String.IsNullOrEmpty(gDataPaymentType.DefaultCurrency.Value) Then
                gDataCurrency = GetGCurrency(MyGBasic.FormatId(gDataPaymentType.DefaultCurrency_CompanyCode, gDataPaymentType.DefaultCurrency))
            End If
        End If

        ' Use main currency by default
        If gDataCurrency Is Nothing Then
            gDataCurrency = MyGData.MainCurrency
        End If

        Dim label As String = Nothing
        If gDataPaymentType.SelectCurrency.Value Then
            ' Currency-selecting types get the currency in their label so the per-currency entries
            ' can be told apart.
            label = MyGData.GetLabel(gDataPaymentType, New Object() {gDataCurrency})
        Else
            label = MyGData.GetLabel(gDataPaymentType)
        End If

        Return New PaymentTypeView(MyGBasic.FormatId(gDataPaymentType.CompanyCode, gDataPaymentType.Code, gDataCurrency.CompanyCode, gDataCurrency.Code), label, MyGBasic.FormatId(gDataCurrency.CompanyCode, gDataCurrency.Code), gDataPaymentType.UseCashDrawer.Value)
    End Function

    ''' <summary>
    ''' Validate the payment type against the current Login, Shift and Transaction.
    ''' </summary>
    ''' <param name="paymentType"></param>
    ''' <remarks></remarks>
    Public Overrides Function ValidatePaymentType(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentType As PaymentTypeView) As ValidationView
        'The list of available payment types depends on the login
        If (paymentType Is Nothing) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentType))
        End If

        'Test if the gData PaymentType has the attribute SaleValue
        Dim gDataPaymentType As GData.GPaymentType = GetGPaymentType(MyGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(paymentType.Id), GBasic.GGBasic.GetParentCodeFromId(paymentType.Id)))
        ' An Id that matches no payment type is reported with the current exception text, not with
        ' a localized message.
        If gDataPaymentType Is Nothing Then
            Return New ValidationView(False, GetExceptionString())
        End If

        If _availablePaymentTypes.Count = 0 Then
            InitPaymentTypes(login)
        End If

        ' A type is valid only if it is flagged for sale and is in the list built for the login. A
        ' type loaded from data but not offered to this login is rejected.
        If gDataPaymentType.Sale.Value AndAlso _availablePaymentTypes.ContainsKey(paymentType.Id) Then
            Return New ValidationView(True)
        Else
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentTypeSaleValue))
        End If
    End Function

    Private Enum LocalizationEnum
        ErrorPaymentType
        ErrorPaymentTypeSaleValue
        PaymentReportTitle
    End Enum

    Private _paymentOperationDataSet As CashDeskDataSet = Nothing
    Private _additionalPaymentDataSet As CashDeskDataSet = Nothing
    Private _paymentOperationReport As ViewOperation = Nothing

    Public Overrides Function GetPaymentReport(ByVal login As LoginView, _
               ByVal shift As ShiftView, _
               ByVal transaction As TransactionView, _
               ByVal paymentOperation As PaymentOperationView _
               ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        If paymentOperation Is Nothing Then
            Return Nothing
        End If
        Dim gsOp As GSale.GSOperation = New GSale.GSOperation()
        gsOp = GetGSOperationFrom(login, transaction, paymentOperation)
        If gsOp Is Nothing Then
            Return Nothing
        End If

        ' The report and its datasets are kept in fields so the returned document stays usable
        ' after this call. Each new call closes and disposes the previous ones, so an earlier
        ' returned report must not be used after the next call.
        If _paymentOperationReport IsNot Nothing Then
            _paymentOperationReport.Close()
            _paymentOperationReport.Dispose()
        End If
        If _paymentOperationDataSet IsNot Nothing Then
            _paymentOperationDataSet.Dispose()
        End If

        _paymentOperationDataSet = New CashDeskDataSet()
        _paymentOperationReport = New ViewOperation()
        _paymentOperationReport.SetDataSource(_paymentOperationDataSet)

        If _additionalPaymentDataSet IsNot Nothing Then
            _additionalPaymentDataSet.Dispose()
        End If
        _additionalPaymentDataSet = New CashDeskDataSet()
        ' The ViewOperation report must contain a subreport named PaymentAttribute. The payment
        ' attribute rows go there, not into the main dataset.
        _paymentOperationReport.Subreports("PaymentAttribute").SetDataSource(_additionalPaymentDataSet)

        Dim ownerId As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.Payment", FindMessage(LocalizationEnum.PaymentReportTitle), _paymentOperationReport, _paymentOperationDataSet, ownerId, True)
        InitializeReportShiftInfo(login, MyGSale.SCashState, _paymentOperationReport)

        ' The transaction is used without a null check here, so it must not be null once a payment
        ' operation is given.
        If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
            Dim contract As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)
            If contract IsNot Nothing Then
                CType(_paymentOperationReport.ReportDefinition.ReportObjects("B2BCustomerName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = MyGData.GetLabel(contract) & " (" & contract.Code.Value & ")"
            Else
                CType(_paymentOperationReport.ReportDefinition.ReportObjects("B2BCustomerName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GBasic.GGBasic.GetCodeFromId(transaction.B2BCustomerId).Value
            End If
        End If

        If paymentOperation.B2CCustomerId IsNot Nothing AndAlso paymentOperation.B2CCustomerId.Length > 0 Then
            Dim client As New GGCLient.GClient()
            Dim found As Boolean = MyGClient.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(paymentOperation.B2CCustomerId), GBasic.GGBasic.GetCodeFromId(paymentOperation.B2CCustomerId), client)
            If found Then
                ' A client that is found but returned as Nothing leaves the name field empty. A
                ' client that is not found shows the code taken from the Id.
                If client IsNot Nothing Then
                    CType(_paymentOperationReport.ReportDefinition.ReportObjects("B2CCustomerName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = MyGData.GetLabel(client) & " (" & client.Code.Value & ")"
                End If
            Else
                CType(_paymentOperationReport.ReportDefinition.ReportObjects("B2CCustomerName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GBasic.GGBasic.GetCodeFromId(paymentOperation.B2CCustomerId).Value
            End If
        End If

        ' The OleDb parameter is matched by position to the ?, not by name. Owner_Id is embedded
        ' as a SQL literal through VBtoSQL.
        ' Without the journal's database provider the query fails: the report goes on without
        ' the payment's row.
        Try
            Dim paymentAdapter As New System.Data.OleDb.OleDbDataAdapter("SELECT *," & (New GBasic.GBString(ownerId)).VBtoSQL() & " AS Owner_Id FROM [SOperation] WHERE InternalRef=?", GetDatabaseConnectionString())
            ' The payment operation Id must be numeric, or Integer.Parse throws.
            paymentAdapter.SelectCommand.Parameters.AddWithValue("InternalRef", Integer.Parse(paymentOperation.Id))
            paymentAdapter.Fill(_paymentOperationDataSet, "SOperation")
        Catch ex As Exception
        End Try

        Dim listSPayment As New Dictionary(Of String, GSale.GSPaymentMoreInfo)()
        Dim listSP As New Generic.List(Of GSale.GSPaymentMoreInfo)()
        gsOp.FindAllSPaymentMoreInfos(listSP)

        For Each spayment As GSale.GSPaymentMoreInfo In listSP
            ' The same payment can appear more than once. Keying by InternalRef makes its
            ' attributes go into the subreport only once.
            If Not listSPayment.ContainsKey(spayment.InternalRef.ToString) Then
                listSPayment.Add(spayment.InternalRef.ToString, spayment)
                FillPaymentAttributeDataSet(login, spayment, _additionalPaymentDataSet)
            End If
        Next

        ' The Crystal formula needs a quoted string literal, hence the surrounding double quotes.
        _paymentOperationReport.Subreports("PaymentAttribute").DataDefinition.FormulaFields("FColon").Text = """" & GGlobal.MyGBasic.VBtoCR2(LocalizedText.Colon) & """"
        ViewOperationLabel(_paymentOperationReport, gsOp.OperationType, False)
        _paymentOperationReport.SetParameterValue("PAmountWithLinkProduct", 0)
        GetPaymentReport = _paymentOperationReport

    End Function

    Public Overrides Function GetPaymentOperation(ByVal paymentOperationId As String) As PaymentOperationView
        If String.IsNullOrEmpty(paymentOperationId) Then
            Return Nothing
        End If

        Dim gsOperation As New GSale.GSOperation()
        ' A non-numeric Id throws instead of returning Nothing. Only an empty Id returns Nothing.
        If Not MyGSale.FindSOperation(Integer.Parse(paymentOperationId), gsOperation) Then
            Return Nothing
        End If

        Return GetPaymentOperationViewFrom(gsOperation)
    End Function

    ''' <summary>
    ''' Apply the G model rules for rounding concerning the PaymentOperation :
    ''' * the Amount and the AmountInMainCurrency are rounded
    ''' * if the remaining amount is only a conversion delta, it becomes the AmountDifferenceInMainCurrency
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="shift"></param>
    ''' <param name="transaction"></param>
    ''' <param name="paymentOperation"></param>
    ''' <param name="remainingAmountInMainCurrency"></param>
    ''' <returns></returns>
    Public Overrides Function ApplyPaymentOperationRoundingRules(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView, ByVal remainingAmountInMainCurrency As Decimal) As ValidationView
        If (paymentOperation Is Nothing) Then
            ' A null payment is left to the base class rules.
            Return MyBase.ApplyPaymentOperationRoundingRules(login, shift, transaction, paymentOperation, remainingAmountInMainCurrency)
        End If

        ' We locally memorize the payment total before any transformation
        Dim rawTotalPaymentAmount As Decimal = paymentOperation.Amount

        ' Get the paymentTypeCurrency
        Dim gDataCurrency As GData.GCurrency = GetGCurrency(MyGBasic.FormatId(GBasic.GGBasic.GetChildCompanyCodeFromId(paymentOperation.PaymentTypeId), GBasic.GGBasic.GetChildCodeFromId(paymentOperation.PaymentTypeId)))

        ' Use main currency by default
        If gDataCurrency Is Nothing Then
            gDataCurrency = MyGData.MainCurrency
        End If

        ' variable which said if the business currency is the system currency or not
        Dim isSystemCurrencyBusinessCurrency As Boolean = (MyGBasic.FormatId(gDataCurrency.CompanyCode, gDataCurrency.Code) = MyGBasic.FormatId(MyGData.MainCurrency.CompanyCode, MyGData.MainCurrency.Code))
        ' retrieve current transaction payement
        Dim paymentOperations As PaymentOperationView() = GTransactionService.MyInstance.GetPaymentOperations(login, shift, transaction)

        ' Away-from-zero rounding is used only when this is the first payment of the transaction
        ' and it is negative, which means it opens a refund. Every other case rounds at the
        ' currency's current precision.
        Dim roundMode As GData.GDeclaration.ERoundMode = GData.GDeclaration.ERoundMode.CurrentPrecision
        If paymentOperations Is Nothing OrElse paymentOperations.Length = 0 Then
            ' it's the first payment operation declared
            If paymentOperation.Amount < 0 Then
                roundMode = GData.GDeclaration.ERoundMode.AwayFromZero
            End If
        End If
        If isSystemCurrencyBusinessCurrency Then
            paymentOperation.Amount = CDec(gDataCurrency.RoundCurrencyPrecision(paymentOperation.Amount))
        Else
            paymentOperation.Amount = CDec(gDataCurrency.CalculateBusinessAmount(paymentOperation.Amount, roundMode))
        End If

        ' Round cash if payment type is cash
        Dim gDataPaymentType As GData.GPaymentType = GetGPaymentType(MyGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(paymentOperation.PaymentTypeId), GBasic.GGBasic.GetParentCodeFromId(paymentOperation.PaymentTypeId)))
        If gDataPaymentType Is Nothing Then
            Return New ValidationView(False, GetExceptionString())
        End If
        ' Cash rounding comes after the currency rounding, so a cash amount must meet both
        ' precisions.
        If gDataPaymentType.Cash.Value Then
            ' In G, the Amount and the Change are rounded individually in coherence with the fact that the total declared will be the same of the daily counting in case of sell on several times (which is the 
            ' case in G if operationRefResume is not used to link the payment/sell/tip by the customer)
            paymentOperation.Amount = CDec(gDataCurrency.RoundCashPrecision(paymentOperation.Amount, roundMode))
        End If

        ' calculate amount in main currency and apply round rules
        If isSystemCurrencyBusinessCurrency Then
            paymentOperation.AmountInMainCurrency = paymentOperation.Amount
        Else
            Dim tmpAmountInMainCurrency As Double
            ' A failed conversion leaves the main-currency amount at 0 rather than stopping the
            ' validation.
            If Not gDataCurrency.Convert(CDbl(paymentOperation.Amount), MyGData.MainCurrency, tmpAmountInMainCurrency) Then
                tmpAmountInMainCurrency = 0
            End If
            paymentOperation.AmountInMainCurrency = CDec(tmpAmountInMainCurrency)
        End If
        ' The main-currency amount is always rounded to the main currency's precision, whichever
        ' path filled it.
        paymentOperation.AmountInMainCurrency = CDec(MyGData.MainCurrency.RoundCurrencyPrecision(paymentOperation.AmountInMainCurrency))

        ' calculate the amount difference
        Dim amountDiff As Decimal

        ' In the main currency the difference is just what rounding removed. Example: if cash
        ' rounding turns 10.02 into 10.00, the difference is 0.02.
        If isSystemCurrencyBusinessCurrency Then
            amountDiff = rawTotalPaymentAmount - paymentOperation.AmountInMainCurrency
        Else
            Dim tmpAmountDifferenceInMainCurrency As Double
            If Not gDataCurrency.Convert(CDbl(rawTotalPaymentAmount), MyGData.MainCurrency, tmpAmountDifferenceInMainCurrency) Then
                tmpAmountDifferenceInMainCurrency = 0
            End If
            ' In a foreign currency both sides are in main-currency terms: the unrounded amount
            ' converted, minus the rounded amount converted.
            amountDiff = CDec(tmpAmountDifferenceInMainCurrency) - paymentOperation.AmountInMainCurrency
        End If
        amountDiff = CDec(MyGData.MainCurrency.RoundCurrencyPrecision(amountDiff))
        paymentOperation.AmountDifferenceInMainCurrency = amountDiff

        ' if the transaction is not totally paid yet and the delta occurs while converting the amount. Then, adjust the amount and the delta
        ' only if the transaction is not in credit
        ' only if the delta < remaining amount declared (that is to say ensure that we don't create a credit, don't do the rounding). An amount exact given by the customer is a rounding to 0 ... We can't call it 'diff'
        Dim remainingAmountDeclared As Decimal = remainingAmountInMainCurrency - paymentOperation.AmountInMainCurrency
        Dim convertRemainingAmount As Double = 0
        ' For a foreign-currency payment, the part of the total still due after this payment is
        ' converted back into the payment currency and rounded the same way the payment was. If it
        ' comes to 0, that remainder counts as a conversion delta and becomes the difference.
        ' Otherwise the difference is reset to 0, because the customer still owes money. Example:
        ' 50.00 due, and this payment is worth 49.99. The 0.01 left converts to 0 in the payment
        ' currency, so 0.01 is booked as the difference instead of staying due.
        If Not isSystemCurrencyBusinessCurrency AndAlso MyGData.MainCurrency.Convert(CDbl(remainingAmountDeclared), gDataCurrency, convertRemainingAmount) Then
            convertRemainingAmount = CDec(gDataCurrency.CalculateBusinessAmount(convertRemainingAmount))
            If gDataPaymentType.Cash.Value Then
                ' In G, the Amount and the Change are rounded individually in coherence with the fact that the total declared will be the same of the daily counting in case of sell on several times (which is the 
                ' case in G if operationRefResume is not used to link the payment/sell/tip by the customer)
                convertRemainingAmount = CDec(gDataCurrency.RoundCashPrecision(convertRemainingAmount))
            End If
            ' Compared after rounding, so any remainder smaller than the payment currency's
            ' smallest unit counts as 0.
            If convertRemainingAmount = 0 Then
                paymentOperation.AmountDifferenceInMainCurrency = remainingAmountDeclared
            Else
                paymentOperation.AmountDifferenceInMainCurrency = 0
            End If
        End If

        Return New ValidationView(True)
    End Function

End Class
