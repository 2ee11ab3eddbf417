' Supplies payment types, payment-type validation and mandatory payment operations for
' transactions that carry a B2B customer id, and hands every other case to the inherited service.
' GetPaymentTypes builds one view per payment type, and per currency, from the login company's
' sale payment types. ValidatePaymentType recovers the payment type from the view id that
' GetPaymentTypes composed. GetMandatoryPaymentOperations proposes helper-built operations only
' while the transaction has no payment operation yet. All callers share the single instance
' exposed by MyInstance.
Imports Skidata.CashDeskServices
Imports Skidata.Services


Namespace B2BCustomerFeature
  Public Class GPaymentOperationService
    Inherits PaymentOperationService

    ''' <summary>
    ''' Message domain for this service's texts; index 0 of it is the rejection text returned by
    ''' ValidatePaymentType.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 12

    Private Const _cErrorPaymentType As Integer = 0

    Private Sub New()

    End Sub

    '@ PUBLIC PROPERTIES *******************************************************

    Private Shared _myInstance As GPaymentOperationService
    ''' <summary>
    ''' The constructor is private, so this property is the only way to get an instance; it is
    ''' created on first read and reused afterwards.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GPaymentOperationService

      Get
        If _myInstance Is Nothing Then
          _myInstance = New GPaymentOperationService
        End If
        Return _myInstance
      End Get

    End Property

    Public Overrides Function GetPaymentTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentTypeView()

      ' Without a login, a transaction or a B2B customer id there is nothing customer-specific to
      ' offer, so the inherited list is used.
      If (login Is Nothing) OrElse (transaction Is Nothing) OrElse (String.IsNullOrEmpty(transaction.B2BCustomerId)) Then
        Return MyBase.GetPaymentTypes(login, shift, transaction)
      End If

      ' The payment types are read per company, so an unknown login company also falls back to the
      ' inherited list.
      Dim gCompany = HelperModule.GetGCompany(login.CompanyId)
      If (gCompany Is Nothing) Then
        Return MyBase.GetPaymentTypes(login, shift, transaction)
      End If

      Dim gContractCustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)

      ' current payment
      Dim gSOperation As New GSale.GSOperation
      If gContractCustomer IsNot Nothing AndAlso GGlobal.MyGSale.FindLastOperation(gSOperation) Then
        If gContractCustomer.CashDeskPayment.Value = False Then
          If gSOperation.OperationType <> GSale.GDeclaration.EOperation.eoPAIDIN AndAlso
            gSOperation.OperationType <> GSale.GDeclaration.EOperation.eoINVOICE Then
            Dim termeCode As String = GGlobal.MyGData.GDConfig.TermPayment_Code.Value
          Else
            If gSOperation.PaymentTypeCode.Value = GGlobal.MyGData.GDConfig.TermPayment_Code.Value Then
              Dim cashCode As String = GGlobal.MyGData.GDConfig.CashPayment_Code.Value
            Else
              Dim paymentCode As String = gSOperation.PaymentTypeCode.Value
            End If
          End If
        Else
          Dim paymentCode As String = gSOperation.PaymentTypeCode.Value
        End If
      End If

      Dim gPaymentType As New GData.GPaymentType
      Dim paymentTypeViewList As New List(Of PaymentTypeView)
      ' FindFirstPaymentTypeToSale and FindNextPaymentTypeToSale work as a cursor that refills the
      ' same gPaymentType object on each step; the loop ends when FindNext returns False.
      If (GGlobal.MyGData.FindFirstPaymentTypeToSale(gCompany, True, False, gPaymentType) = True) Then

        Do
          ' A payment type that lets the cashier select a currency expands to one view per foreign
          ' currency instead of a single view.
          If gPaymentType.SelectCurrency.Value Then
            paymentTypeViewList.AddRange(GetForeignCurrenciesPaymentTypeViews(login, gPaymentType))
          Else
            ' The default currency is looked up by its company and code; if it is not found, the
            ' main currency is used, so gCurrency is never Nothing below.
            Dim gCurrency As GData.GCurrency = GetGCurrency(GBasic.GGBasic.FormatId(gPaymentType.DefaultCurrency_CompanyCode, gPaymentType.DefaultCurrency))
            If gCurrency Is Nothing Then
              gCurrency = GGlobal.MyGData.MainCurrency
            End If

            ' The view id joins the payment type's company and code with the currency's company
            ' and code; ValidatePaymentType later takes back only the parent (payment type) part.
            Dim paymentTypeView As New PaymentTypeView(GBasic.GGBasic.FormatId(gPaymentType.CompanyCode, gPaymentType.Code, gCurrency.CompanyCode, gCurrency.Code), GGlobal.MyGData.GetLabel(gPaymentType), GBasic.GGBasic.FormatId(gCurrency.CompanyCode, gCurrency.Code), gPaymentType.UseCashDrawer.Value)
            paymentTypeViewList.Add(paymentTypeView)
          End If
          If GGlobal.MyGData.FindNextPaymentTypeToSale(gPaymentType) = False Then
            Exit Do
          End If
        Loop

        ' When no view was produced, or the first lookup fails, Nothing is returned rather than
        ' the inherited list.
        If paymentTypeViewList.Count > 0 Then
          Return paymentTypeViewList.ToArray()
        End If
      End If

      Return Nothing

    End Function

    Public Overrides Function ValidatePaymentType(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentType As PaymentTypeView) As ValidationView

      If (transaction Is Nothing) OrElse (String.IsNullOrEmpty(transaction.B2BCustomerId)) OrElse (paymentType Is Nothing) Then
        Return MyBase.ValidatePaymentType(login, shift, transaction, paymentType)
      End If

      ' Only the parent company and code are taken from the view id, so the currency suffix added
      ' in GetPaymentTypes plays no part in the lookup.
      Dim gPaymentType As GData.GPaymentType = HelperModule.GetGPaymentType(GBasic.GGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(paymentType.Id), GBasic.GGBasic.GetParentCodeFromId(paymentType.Id)))
      If gPaymentType Is Nothing Then
        ' A payment type that cannot be resolved is rejected with the generic exception text.
        Return New ValidationView(False, GetExceptionString)
      End If

      ' The payment type's Sale flag alone decides acceptance; otherwise the message at index 0 of
      ' this domain is returned.
      If gPaymentType.Sale.Value Then
        Return New ValidationView(True)
      End If

      Return New ValidationView(False, GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, 0))

    End Function

    Public Overrides Function GetMandatoryPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()

      If (transaction Is Nothing) OrElse (String.IsNullOrEmpty(transaction.B2BCustomerId)) Then
        Return MyBase.GetMandatoryPaymentOperations(login, shift, transaction)
      End If

      ' Mandatory operations are proposed only while the transaction has no payment operation;
      ' once any exists, Nothing is returned.
      Dim mOP() As PaymentOperationView = TransactionServiceManager.MyInstance.GetPaymentOperations(login, shift, transaction)

      If mOP Is Nothing OrElse mOP.Length = 0 Then
        Dim pOv() As PaymentOperationView = HelperModule.GetMandatoryPaymentOperations(login, shift, transaction)
        If (pOv IsNot Nothing) Then
          ' Copying into a list only serves the Count check, so an empty helper result also ends
          ' as Nothing.
          Dim paymentOperationViewList As New List(Of PaymentOperationView)
          paymentOperationViewList.AddRange(pOv)
          If paymentOperationViewList.Count > 0 Then
            Return paymentOperationViewList.ToArray
          End If
        End If
      End If

      Return Nothing

    End Function

  End Class
End Namespace
