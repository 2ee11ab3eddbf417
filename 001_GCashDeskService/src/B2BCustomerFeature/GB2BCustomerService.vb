' Provides the cash desk's contract-customer behaviour on top of B2BCustomerService through one
' lazily created instance: it maps functions to cashier rights, caches customer views, checks and
' stores the customer on the current transaction, and re-books an existing transaction under
' another customer, price category or voucher. InitB2BCustomers fills the available-customer
' dictionary that the list, preferred-customer and validation methods read, so it has to run
' first. A modification runs in this order: GetTransactionPriceCategoryModificationRight sets a
' flag, the attribute-type methods build the dialog fields,
' ValidateTransactionB2BCustomerModification checks the choice, and ModifyTransactionB2BCustomer
' cancels the old transaction and replays its products and payments into a new one. Instance
' fields carry state from one step to the next, so calling the steps out of order changes their
' results.
Imports Skidata
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.ConfiguratorServices

Namespace B2BCustomerFeature
Public Class GB2BCustomerService
    Inherits B2BCustomerService

    ''' <summary>
    ''' FindMessage passes each member's ordinal value as the message number, so inserting or
    ''' reordering members changes which text every later member fetches.
    ''' </summary>
    Private Enum LocalizationEnum
        ErrorLogin
        ErrorTransaction
        ErrorB2BCustomer
        B2BCustomer
        PriceCategory
        ErrCannotModifyCurrentTransactionNotEmpty
        ErrCannotModifyNoPaymentTransaction
        ErrCannotModifyB2BCustomerTransaction
        ErrCannotModifyPriceCategory
        QuantityColumn
        B2BCustomerIsNotValidForSale
        FunctionNotAllowed
        ErrorVoucher
        TransactionIsNotCancelled
        ErrCannotModifyB2BWithSelectedPriceCategory
        ErrCannotModifyB2BWithSoldPriceCategory
        ErrB2BNotValidOnMilesTransaction
    End Enum

    ''' <summary>
    ''' Message domain used for every localized text looked up by this class.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 11

    ''' <summary>
    ''' Resolves an enum member to its localized text by passing the member's integer value as the
    ''' message number within domain _cLocalizationDomain.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

    ''' <summary>
    ''' Cache of customer views keyed by formatted company/code id, filled on demand by
    ''' GetB2BCustomer; InitB2BCustomers is the only place that clears it, so labels are rebuilt
    ''' only after a new initialisation.
    ''' </summary>
    Private _b2bCustomers As Dictionary(Of String, B2BCustomerView) = New Dictionary(Of String, B2BCustomerView)
    ''' <summary>
    ''' Customers that passed ValidateContractCustomerSale during InitB2BCustomers, keyed by view
    ''' id; this is both the list offered for selection and the set ValidateB2BCustomer accepts when
    ''' switching the customer of an empty transaction.
    ''' </summary>
    Private _availableB2BCustomers As Dictionary(Of String, B2BCustomerView) = New Dictionary(Of String, B2BCustomerView)
    Private _sortedAvailableB2BCustomers As SortedDictionary(Of String, B2BCustomerView) = New SortedDictionary(Of String, B2BCustomerView)
    ''' <summary>
    ''' Default customer when a customer is mandatory: the first valid customer met while
    ''' enumerating the collection in InitB2BCustomers, otherwise Nothing.
    ''' </summary>
    Private _preferredB2BCustomer As B2BCustomerView

    ''' <summary>
    ''' Customer last chosen in the modification dialog; cleared when the dialog fields are built
    ''' and compared on each change so the fields are rebuilt only when the choice really changes.
    ''' </summary>
    Private _lastFoundContractCustomer As GData.GContractCustomer = Nothing
    ''' <summary>
    ''' Set by GetTransactionPriceCategoryModificationRight; it is False only when the transaction
    ''' had exactly one payment and that payment used the term payment code. When True the price
    ''' category field is locked and replayed payment amounts are left unchanged.
    ''' </summary>
    Private _notAuthorizedPriceCategoryModification As Boolean

    ''' <summary>
    ''' Side effect of GetB2BCustomerAttributeType, read by the price category and voucher builders;
    ''' it is True only when no given or preferred customer matched and the list fell back to its
    ''' first entry, so the customer field must be built before the others.
    ''' </summary>
    Private _b2bCustomerExists As Boolean = False

    ''' <summary>
    ''' Attribute type id of the customer field; SetTransactionB2BCustomerModificationAttribute
    ''' reacts only to changes carrying this id.
    ''' </summary>
    Private Const _cB2BCustomerId As String = "B2BCustomer"

    Private Const _cPriceCategoryId As String = "PriceCategory"

    ''' <summary>
    ''' Shared instance created on first access to MyInstance.
    ''' </summary>
    Private Shared _myInstance As GB2BCustomerService

    ''' <summary>
    ''' Maps each supported function to a cashier right name; a missing login, an unknown cashier or
    ''' any other function value such as SelectB2BCustomer yields False.
    ''' </summary>
    Private Function GetRight(ByVal login As LoginView, ByVal f As B2BCustomerFunctionEnum) As Boolean
        If login Is Nothing Then Return False
        Dim gCashier As GData.GCashier = GetGCashier(login.UserId)
        If gCashier Is Nothing Then Return False

        Select Case f
            Case B2BCustomerFunctionEnum.SaleToContractCustomer
                Return gCashier.Allow("SSSaleToContractCustomer")
            Case B2BCustomerFunctionEnum.AdjustContractCustomer
                Return gCashier.Allow("SSAdjustContractCustomer")
            Case B2BCustomerFunctionEnum.ReservationToSell
                Return gCashier.Allow("SSRTermList")
            Case B2BCustomerFunctionEnum.ReservationToBook
                Return gCashier.Allow("SSRTermBook")
            Case Else
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Private so that MyInstance is the only way to obtain the service.
    ''' </summary>
    Private Sub New()
    End Sub


    ''' <summary>
    ''' Creates the instance on the first call and returns that same object on every later call.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GB2BCustomerService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GB2BCustomerService
            End If

            Return _myInstance
        End Get
    End Property

    ''' <summary>
    ''' SelectB2BCustomer is allowed without a cashier right whenever the sale profile locks the
    ''' contract customer; every other case uses GetRight, and a refusal appends the enum name to
    ''' the text, e.g. the FunctionNotAllowed message followed by "AdjustContractCustomer".
    ''' </summary>
    Public Overrides Function GetB2BCustomerRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal [function] As B2BCustomerFunctionEnum) As ValidationView
        If [function] = B2BCustomerFunctionEnum.SelectB2BCustomer AndAlso GGCashDeskService.MyInstance.SaleProfile IsNot Nothing AndAlso GGCashDeskService.MyInstance.SaleProfile.LockContractCustomer.Value Then
            Return New ValidationView(True)
        End If

        If GetRight(login, [function]) Then
            Return New ValidationView(True)
        Else
            Return New ValidationView(False, FindMessage(LocalizationEnum.FunctionNotAllowed) & " " & [function].ToString)
        End If

    End Function


    ''' <summary>
    ''' Rebuilds the customer lists for a session: both dictionaries and the preferred customer are
    ''' reset first, so a Nothing or empty collection leaves no customers available at all.
    ''' </summary>
    Friend Sub InitB2BCustomers(ByVal login As LoginView, ByVal b2bCustomers As GData.GCollectionGContractCustomer, ByVal withMandatoryB2BCustomer As Boolean)
        _b2bCustomers.Clear()
        _availableB2BCustomers.Clear()
        _preferredB2BCustomer = Nothing

        If (b2bCustomers Is Nothing OrElse b2bCustomers.Count <= 0) Then
            Return
        End If

        Dim objectEnumerator As IEnumerator
        Try
            objectEnumerator = b2bCustomers.GetEnumerator
            While objectEnumerator.MoveNext
                Dim cc As GData.GContractCustomer = CType(objectEnumerator.Current, GData.GContractCustomer)
                ' Customers that fail the sale validation are skipped entirely and never become
                ' available or preferred.
                If (cc.ValidateContractCustomerSale()) Then
                    ' The view comes from the shared cache keyed by the formatted company and code
                    ' id, so the available list and the cache hold the same view objects.
                    Dim b2bCustomerView As B2BCustomerView = Me.GetB2BCustomer(login, GBasic.GGBasic.FormatId(cc.CompanyCode, cc.Code))
                    ' Indexer assignment means a duplicate id replaces the earlier entry instead
                    ' of throwing.
                    _availableB2BCustomers(b2bCustomerView.Id) = b2bCustomerView
                    ' Only the first valid customer becomes preferred, and only when the caller
                    ' says a customer is mandatory.
                    If (_preferredB2BCustomer Is Nothing) Then
                        If (withMandatoryB2BCustomer) Then
                            _preferredB2BCustomer = b2bCustomerView
                        End If
                    End If
                End If
            End While
        Finally
            ' Disposes the enumerator when it supports it, as a For Each loop would.
            If (TypeOf objectEnumerator Is IDisposable) Then
                TryCast(objectEnumerator, IDisposable).Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Once the transaction holds any product or payment operation the list shrinks to the
    ''' transaction's own customer, or Nothing if that id cannot be resolved, so the customer cannot
    ''' be switched on a non-empty transaction; otherwise a copy of all available customers is
    ''' returned, or an empty array when there are none.
    ''' </summary>
    Public Overrides Function GetB2BCustomers(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As B2BCustomerView()
        Dim productOperations() As ProductOperationView = TransactionServiceManager.MyInstance.GetProductOperations(login, shift, transaction)
        If (Not productOperations Is Nothing AndAlso productOperations.Length > 0) Then
            Dim b2bCustomer As B2BCustomerView = GetB2BCustomer(login, transaction.B2BCustomerId)
            If (Not b2bCustomer Is Nothing) Then
                Return {b2bCustomer}
            Else
                Return Nothing
            End If
        End If
        Dim paymentOperations() As PaymentOperationView = TransactionServiceManager.MyInstance.GetPaymentOperations(login, shift, transaction)
        If (Not paymentOperations Is Nothing AndAlso paymentOperations.Length > 0) Then
            Dim b2bCustomer As B2BCustomerView = GetB2BCustomer(login, transaction.B2BCustomerId)
            If (Not b2bCustomer Is Nothing) Then
                Return {b2bCustomer}
            Else
                Return Nothing
            End If
        End If
        If (_availableB2BCustomers IsNot Nothing) Then
            If (_availableB2BCustomers.Values.Count > 0) Then
                ' Visual Basic array bounds are upper indexes, so Count - 1 gives exactly Count
                ' slots.
                Dim customerArray(_availableB2BCustomers.Values.Count - 1) As B2BCustomerView
                _availableB2BCustomers.Values.CopyTo(customerArray, 0)
                Return customerArray
            Else
                Return New B2BCustomerView() {}
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the cached view for the id, building and caching it on first request from the
    ''' contract customer's label and OrderEntry flag; empty ids and unknown customers return
    ''' Nothing and are not cached, so later calls look them up again.
    ''' </summary>
    Public Overrides Function GetB2BCustomer(ByVal login As LoginView, ByVal b2bCustomerId As String) As B2BCustomerView
        Dim contractCustomer As GData.GContractCustomer

        If (String.IsNullOrEmpty(b2bCustomerId)) Then
            Return Nothing
        End If

        If (Not _b2bCustomers.ContainsKey(b2bCustomerId)) Then
            contractCustomer = GetGContractCustomer(b2bCustomerId)
            If (contractCustomer Is Nothing) Then
                Return Nothing
            End If

            _b2bCustomers(b2bCustomerId) = New B2BCustomerView(b2bCustomerId, MyGData.GetLabel(contractCustomer), contractCustomer.OrderEntry.Value)
        End If

        Return _b2bCustomers(b2bCustomerId)
    End Function

    ''' <summary>
    ''' The cashier's preferred customer wins only if it still exists in the data and is among the
    ''' available customers; otherwise the mandatory default is returned, which is Nothing when no
    ''' customer is mandatory.
    ''' </summary>
    Public Overrides Function GetPreferredB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As B2BCustomerView
        Dim preference As PreferenceView = GetCurrentPreference(login)
        If (Not preference Is Nothing AndAlso Not GData.GDataProxy.GetContractCustomer(preference.B2bCustomerId) Is Nothing AndAlso _availableB2BCustomers.ContainsKey(preference.B2bCustomerId)) Then
            Return _availableB2BCustomers(preference.B2bCustomerId)
        Else
            Return _preferredB2BCustomer
        End If
    End Function

    ''' <summary>
    ''' Checks a proposed customer in this order: login, transaction and customer present, customer
    ''' exists and is valid for sale, order-entry customers not on a miles transaction, then the
    ''' switching rule. For example, a transaction already on customer A with products in it accepts
    ''' A again but rejects B with ErrorB2BCustomer.
    ''' </summary>
    Public Overrides Function ValidateB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal b2bCustomer As B2BCustomerView) As ValidationView
        If (login Is Nothing) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))
        End If

        If (transaction Is Nothing) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))
        End If

        If (b2bCustomer Is Nothing) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorB2BCustomer))
        End If

        Dim gContractCustomer As GData.GContractCustomer = GetGContractCustomer(b2bCustomer.Id)
        If (gContractCustomer Is Nothing) Then
            ' The customer id did not resolve, so the text from GetExceptionString is returned
            ' instead of a localized message.
            Return New ValidationView(False, GetExceptionString())
        End If

        If (gContractCustomer.ValidateContractCustomerSale() = False) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.B2BCustomerIsNotValidForSale))
        End If
        ' Customers with order entry enabled are refused whenever the data carrier service reports
        ' the transaction as a miles transaction.
        If gContractCustomer.OrderEntry.Value AndAlso GCashDeskService.DataCarrierFeature.GDataCarrierService.MyInstance.IsCurrentMilesTransaction(transaction) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrB2BNotValidOnMilesTransaction))
        End If

        Dim productOperations() As ProductOperationView = TransactionServiceManager.MyInstance.GetProductOperations(login, shift, transaction)


        If (b2bCustomer Is Nothing AndAlso String.IsNullOrEmpty(transaction.B2BCustomerId)) Then
            Return New ValidationView(True)
        End If

        ' Keeping the transaction's current customer is accepted even when products have already
        ' been added.
        If (b2bCustomer IsNot Nothing AndAlso b2bCustomer.Id = transaction.B2BCustomerId) Then
            Return New ValidationView(True)
        End If

        ' A different customer is accepted only when it is in the available list and the
        ' transaction has no product operations yet.
        If (Not b2bCustomer Is Nothing AndAlso Not _availableB2BCustomers Is Nothing AndAlso _availableB2BCustomers.ContainsKey(b2bCustomer.Id)) Then
            If (productOperations Is Nothing OrElse productOperations.Length = 0) Then
                Return New ValidationView(True)
            End If
        End If

        Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorB2BCustomer))
    End Function

    ''' <summary>
    ''' Writes the chosen customer into the transaction header, but only while the last stored
    ''' operation is still the header, i.e. nothing has been sold yet; otherwise it returns success
    ''' without changing anything. Lines whose source is "CancellationByAutomation" are accepted
    ''' untouched.
    ''' </summary>
    Public Overrides Function SetTransactionB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal b2bCustomer As B2BCustomerView) As ValidationView
        Dim operation As New GSale.GSOperation

        If (Object.ReferenceEquals(productOperation, Nothing) = False AndAlso (productOperation.SourceId = "CancellationByAutomation")) Then
            Return New ValidationView(True)
        End If

        'Find last Inserted operation
        If (MyGSale.FindLastOperation(operation) AndAlso operation.OperationType = GSale.GDeclaration.EOperation.OP_HEADER_COMMAND) Then
            If Not b2bCustomer Is Nothing Then
                transaction.B2BCustomerId = b2bCustomer.Id
            Else
                ' A Nothing customer clears the id, so the header's contract customer code is
                ' derived from an empty id.
                transaction.B2BCustomerId = String.Empty
            End If
            operation.OperationDate.Value = Now()
            operation.ContractCustomerCode = GBasic.GGBasic.GetCodeFromId(transaction.B2BCustomerId)
            ' Choosing a customer here always resets the header voucher to a new empty value.
            operation.Voucher = New GBasic.GBString
            ' The header is written once with the new customer and again below after
            ' MakeTransactionLabel has changed it; the flag passed is True only while
            ' BeginPersistenceWasCalled is False.
            operation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

            'Update transaction label
            MakeTransactionLabel(login, GetGContractCustomer(transaction.B2BCustomerId), operation.Voucher, GetGOrderForTransactionLabel(GBasic.GGBasic.FormatId(operation.OrderCompanyCode, operation.OrderCode)), Nothing, operation)
            operation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

        End If

        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Precondition check for modifying a sold transaction: the current transaction must still be
    ''' empty (last operation is its header), the target transaction must be found and must have
    ''' payments. It also sets _notAuthorizedPriceCategoryModification, which later steps read.
    ''' </summary>
    Public Overrides Function GetTransactionPriceCategoryModificationRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As ValidationView
        Dim lastOperation As New GSale.GSOperation

        If (Not GGlobal.MyGSale.FindLastOperation(lastOperation)) Then
            Return New ValidationView(False, GetExceptionString())
        End If

        If (lastOperation.OperationType <> GSale.GDeclaration.EOperation.OP_HEADER_COMMAND) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyCurrentTransactionNotEmpty))
        End If

        Dim foundOperation As New GSale.GSOperation
        If (Not GGlobal.MyGSale.FindSOperationTransaction(CInt(transaction.Id), foundOperation)) Then
            Return New ValidationView(False, GetExceptionString())
        End If

        Dim nbOperation As Integer = 0
        Dim gsoList As New List(Of GSale.GSOperation)
        If (Not GGlobal.MyGSale.SCashState.FindAllPaymentOperationsFromTransaction(foundOperation.TransactionCode, gsoList)) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyNoPaymentTransaction))
        End If

        Dim isOnAccount As Boolean

        For Each gso As GSale.GSOperation In gsoList
            nbOperation += 1
            If (gso.PaymentTypeCode.Value.CompareTo(GGlobal.MyGData.GDConfig.TermPayment_Code.Value) = 0) Then
                isOnAccount = True
            End If

        Next

        ' Worked cases: one term payment gives False (modification allowed); one cash payment
        ' gives True; a term payment plus a cash payment counts two operations and gives True.
        _notAuthorizedPriceCategoryModification = Not (nbOperation = 1 AndAlso isOnAccount)

        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Shortcut with no price category and an empty voucher.
    ''' </summary>
    Public Overrides Function ValidateTransactionB2BCustomerModification(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal b2bCustomer As B2BCustomerView) As ValidationView
        Return ValidateTransactionB2BCustomerModification(login, shift, transaction, b2bCustomer, Nothing, String.Empty)
    End Function

    ''' <summary>
    ''' Checks a customer/price category/voucher change on a sold transaction. The target customer
    ''' defaults to the current one; payment settings and order entry must match, a real change must
    ''' be requested, a required voucher must be present, the transaction must be cancellable, and
    ''' every sold line must be priceable or allowed under the target.
    ''' </summary>
    Public Overrides Function ValidateTransactionB2BCustomerModification(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal b2bCustomer As B2BCustomerView, ByVal priceCategory As PriceCategoryView, ByVal voucher As String) As ValidationView
        If (transaction Is Nothing) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))
        End If

        Dim fromB2bCustomer As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)
        If (fromB2bCustomer Is Nothing) Then
            Return New ValidationView(False, GetExceptionString)
        End If

        Dim toB2bCustomer As GData.GContractCustomer = Nothing
        If (b2bCustomer IsNot Nothing) Then
            toB2bCustomer = GetGContractCustomer(b2bCustomer.Id)
            If (toB2bCustomer Is Nothing) Then
                Return New ValidationView(False, GetExceptionString)
            End If
        Else
            toB2bCustomer = fromB2bCustomer
        End If

        Dim toPriceGroup As GData.GPriceGroup = Nothing
        If (priceCategory IsNot Nothing) Then
            toPriceGroup = GetGPriceGroup(priceCategory.Id)
        End If

        Dim vouch As String = String.Empty
        Dim foundOperation As New GSale.GSOperation
        If (GGlobal.MyGSale.FindSOperationTransaction(CInt(transaction.Id), foundOperation)) Then
            vouch = foundOperation.Voucher.Value
        End If

        ' Cash desk payment flag, payment group id and payment group type must all be identical,
        ' since the payments are replayed unchanged onto the new customer.
        If (fromB2bCustomer.CashDeskPayment.Value <> toB2bCustomer.CashDeskPayment.Value OrElse
            GBasic.GGBasic.FormatId(fromB2bCustomer.PaymentGroup_CompanyCode, fromB2bCustomer.PaymentGroup_Code).CompareTo(GBasic.GGBasic.FormatId(toB2bCustomer.PaymentGroup_CompanyCode, toB2bCustomer.PaymentGroup_Code)) <> 0 OrElse
            fromB2bCustomer.PaymentGroup_Type.Value.CompareTo(toB2bCustomer.PaymentGroup_Type.Value) <> 0) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyB2BCustomerTransaction))
        End If

        If (fromB2bCustomer.OrderEntry.Value <> toB2bCustomer.OrderEntry.Value) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyB2BCustomerTransaction))
        End If

        ' Same customer and no new price category means only the voucher could change; the request
        ' is refused without a message when the customer uses no voucher or the voucher equals the
        ' stored one. Example: stored "A1" and new "A1" is refused, new "A2" on a voucher customer
        ' goes on.
        If ((GBasic.GGBasic.FormatId(fromB2bCustomer.CompanyCode, fromB2bCustomer.Code).CompareTo(GBasic.GGBasic.FormatId(toB2bCustomer.CompanyCode, toB2bCustomer.Code)) = 0 AndAlso toPriceGroup Is Nothing)) Then

            If (fromB2bCustomer.NumberOfVoucher.Value = False OrElse vouch.CompareTo(voucher) = 0) Then
                Return New ValidationView(False)
            End If
        End If

        ' A target customer that requires a voucher rejects an empty one.
        If (toB2bCustomer.NumberOfVoucher.Value = True AndAlso String.IsNullOrEmpty(voucher)) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorVoucher))
        End If

        Dim vValidationView As ValidationView = New ValidationView
        ' Reuses the shift service's cancellation check with the transaction as both arguments;
        ' any explicit False result is reported as TransactionIsNotCancelled.
        vValidationView = GShiftService.MyInstance.ValidateCancelTransaction(login, shift, transaction, transaction)

        If (vValidationView IsNot Nothing AndAlso vValidationView.Value = False) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.TransactionIsNotCancelled))
        End If

        Dim pricecat As New Dictionary(Of String, PriceCategoryView)
        Dim tmpTrans As TransactionView = Nothing

        ' A scratch transaction carrying only the target customer id makes GetPriceCategories
        ' return the categories of the target customer instead of the current one.
        If (Not toB2bCustomer Is Nothing) Then
            tmpTrans = New TransactionView
            tmpTrans.B2BCustomerId = GBasic.GGBasic.FormatId(toB2bCustomer.CompanyCode, toB2bCustomer.Code)
        Else
            tmpTrans = transaction
        End If

        Dim pricecatArray() As PriceCategoryView = ProductOperationServiceManager.MyInstance.GetPriceCategories(login, shift, tmpTrans, Nothing)
        ' Only enabled categories are kept, keyed by id for the membership checks below.
        If (Not pricecatArray Is Nothing AndAlso pricecatArray.Length > 0) Then
            For Each categ As PriceCategoryView In pricecatArray
                If (Not categ Is Nothing AndAlso categ.Enabled = True) Then
                    pricecat.Item(categ.Id) = categ
                End If
            Next
        End If

        ' A requested price category must be enabled for the target customer.
        If (Not toPriceGroup Is Nothing AndAlso _
            Not pricecat.ContainsKey(GBasic.GGBasic.FormatId(toPriceGroup.CompanyCode, toPriceGroup.Code))) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyB2BWithSelectedPriceCategory))
        End If

        Dim listGso As List(Of GSale.GSOperation) = Nothing
        If (transaction IsNot Nothing AndAlso Not String.IsNullOrEmpty(transaction.Id)) Then
            ' Walks every sold line of the transaction; header and customer/seller amount lines
            ' carry no price category and are skipped.
            If (GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(CInt(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.modeLastAccessed, listGso)) Then
                For Each gso As GSale.GSOperation In listGso
                    If (gso.OperationType <> GSale.GDeclaration.EOperation.OP_HEADER_COMMAND AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_CUSTOMERAMOUNT AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_SELLERAMOUNT) Then

                        If Not toPriceGroup Is Nothing Then
                            ' The ticket is looked up inside the target price group using the
                            ' ticket id including its minimum unit.
                            Dim ticket As GData.GTicket = GetGTicket(GBasic.GGBasic.FormatId(toPriceGroup.CompanyCode, toPriceGroup.Code), GBasic.GGBasic.FormatId(gso.TicketCompanyCode, gso.TicketCode, gso.TicketMinUnit))
                            Dim normalPrice As GBasic.GBDouble = New GBasic.GBDouble
                            Dim linkPrice As GBasic.GBDouble = New GBasic.GBDouble

                            ' Non-link lines need a price found with link-ticket handling; link
                            ' lines need a plain dated price. Either lookup failing rejects the
                            ' change, and a success skips the sold-category check below.
                            If ((MyGSale.IsLinkOperation(gso.OperationType) OrElse toPriceGroup.FindPriceWithDateWithLinkTicket(ticket, gso.Usage, gso.CurrencyCode, gso.StartValidityDate, normalPrice, linkPrice)) AndAlso _
                               (Not MyGSale.IsLinkOperation(gso.OperationType) OrElse toPriceGroup.FindPriceWithDate(ticket, gso.Usage, gso.CurrencyCode, gso.StartValidityDate, normalPrice, False))) Then
                                Continue For
                            Else
                                Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyPriceCategory))
                            End If
                        End If

                        ' Reached only when no target price group was requested: each line's sold
                        ' price category must then be allowed for the target customer.
                        If Not pricecat.ContainsKey(GBasic.GGBasic.FormatId(gso.CompanyCode, gso.PriceGroupCode)) Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCannotModifyB2BWithSoldPriceCategory))
                        End If
                    End If
                Next
            End If
        End If

        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Shortcut with no price category and an empty voucher.
    ''' </summary>
    Public Overrides Function ModifyTransactionB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal b2bCustomer As B2BCustomerView) As TransactionView
        Return ModifyTransactionB2BCustomer(login, shift, transaction, b2bCustomer, Nothing, String.Empty)

    End Function

    ''' <summary>
    ''' Re-books a sold transaction: it cancels the old transaction, finishes the resulting
    ''' transaction, opens a new one and replays every product and payment line into it under the
    ''' target customer, price category and voucher. Any failure returns Nothing, possibly after
    ''' some lines were already written.
    ''' </summary>
    Public Overrides Function ModifyTransactionB2BCustomer(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal b2bCustomer As B2BCustomerView, ByVal priceCategory As PriceCategoryView, ByVal voucher As String) As TransactionView

        Dim toB2bCustomer As GData.GContractCustomer = Nothing
        If (b2bCustomer IsNot Nothing) Then
            toB2bCustomer = GetGContractCustomer(b2bCustomer.Id)
            If (toB2bCustomer Is Nothing) Then
                Return Nothing
            End If
        Else
            ' Without a new customer the transaction keeps its current one.
            toB2bCustomer = GetGContractCustomer(transaction.B2BCustomerId)
            If (toB2bCustomer Is Nothing) Then
                Return Nothing
            End If
        End If

        Dim toPriceGroup As GData.GPriceGroup = Nothing
        If (priceCategory IsNot Nothing) Then
            toPriceGroup = GetGPriceGroup(priceCategory.Id)
        End If

        Dim initialTransaction As New GSale.GSOperation
        Dim cancelTransaction As New GSale.GSOperation

        If (Not GGlobal.MyGSale.FindSOperationTransaction(CInt(transaction.Id), cancelTransaction)) Then
            Return Nothing
        End If

        Dim listGso As New List(Of GSale.GSOperation)
        ' The original lines are collected before the cancellation so they can be replayed
        ' afterwards; the return value is ignored, so an empty list simply replays nothing.
        GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(cancelTransaction.TransactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.modeLastAccessed, listGso)

        Dim cancelTransactionOption As GSale.GDeclaration.CancelTransactionOptionsEnum = GSale.GDeclaration.CancelTransactionOptionsEnum.B2B_MODIFICATION
        Dim gsoFirstArray() As GSale.GSOperation = Nothing

        ' CancelTransaction with the B2B_MODIFICATION option hands back the first operations it
        ' produced; at least one is needed to continue.
        If (GGlobal.MyGSale.CancelTransaction(CInt(transaction.Id), cancelTransactionOption, gsoFirstArray) = False) Then
            Return Nothing
        End If

        If (gsoFirstArray Is Nothing OrElse gsoFirstArray.Length = 0) Then
            Return Nothing
        End If

        Dim gso As GSale.GSOperation = gsoFirstArray(0)
        Dim customerCode As GBasic.GBString = gso.ContractCustomerCode


        Dim contractCustomer As GData.GContractCustomer = GetGContractCustomer(GBasic.GGBasic.FormatId(gso.CompanyCode, customerCode))
        ' Finishes the transaction of the first returned operation with that operation's own
        ' customer and voucher, and receives the newly created transaction that the lines are
        ' replayed into.
        Dim resAllSOperation As TransactionView = UpdateAndFinishTransaction(login, shift, gso, contractCustomer, gso.Voucher.Value)

        If (resAllSOperation Is Nothing) Then
            Return Nothing
        End If

        Dim initialTransactionSale As New GSale.GSOperation
        If (Not GGlobal.MyGSale.FindSOperationTransaction(CInt(resAllSOperation.Id), initialTransactionSale)) Then
            Return Nothing
        End If

        Dim statusModification As New ValidationView(True)

        ' Only the view gets the target id here; the header receives the target customer in the
        ' final UpdateAndFinishTransaction.
        resAllSOperation.B2BCustomerId = GBasic.GGBasic.FormatId(toB2bCustomer.CompanyCode, toB2bCustomer.Code)

        If (Not initialTransactionSale Is Nothing) Then
            ' The new voucher is written to the new header straight away.
            initialTransactionSale.Voucher.Value = voucher
            initialTransactionSale.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
        End If

        'creates payment
        Dim listPaymentSoperation As New List(Of GSale.GSOperation)
        ' Running total of replayed product amounts; it becomes the payment amount when price
        ' category modification is authorized.
        Dim price As Decimal = 0

        'creates tickets      
        Dim mainsProductView As ProductOperationView
        Dim productView As ProductOperationView

        Dim mainProductSOperation As GSale.GSOperation = New GSale.GSOperation
        ' Offset between the new and old header internal references, added to each line's main and
        ' caution references so links between lines point into the new transaction. Example: old
        ' header 100, new header 250 gives 150, and a line with MainInternalRef 101 becomes 251.
        ' This relies on the replayed lines keeping the same offsets from their header.
        Dim deltaNumber As Double = initialTransactionSale.InternalRef - cancelTransaction.InternalRef


        ' Headers are skipped and customer/seller amount lines are set aside, so products are
        ' replayed first and payments afterwards with the computed total.
        For Each gso In listGso
            If (gso.OperationType = GSale.GDeclaration.EOperation.OP_HEADER_COMMAND) Then
                Continue For
            Else
                If (gso.OperationType = GSale.GDeclaration.EOperation.OP_CUSTOMERAMOUNT OrElse gso.OperationType = GSale.GDeclaration.EOperation.OP_SELLERAMOUNT) Then
                    listPaymentSoperation.Add(gso)
                    Continue For
                End If
            End If
            ' View of the line before it is changed; it is used below to read the original product
            ' attributes.
            mainsProductView = GetProductOperationViewFrom(login, gso)

            ' Original price group code, kept to decide whether the line actually moves to a
            ' different price group.
            Dim idPriceGroup As String = gso.PriceGroupCode.Value

            If (Not toPriceGroup Is Nothing) Then
                gso.PriceGroupCode.Value = toPriceGroup.Code.Value
            End If

            gso.Voucher.Value = voucher
            If (gso.MainInternalRef > 0) Then
                gso.MainInternalRef += deltaNumber
            End If

            If (gso.CautionInternalRef > 0) Then
                gso.CautionInternalRef += deltaNumber
            End If

            ' A caution reference, once shifted, also replaces the main reference, tying the line
            ' to its caution line.
            If (gso.CautionInternalRef > 0) Then
                gso.MainInternalRef = gso.CautionInternalRef
            End If

            productView = GetProductOperationViewFrom(login, gso)

            ' Remembers the most recent main line so that following link lines can be checked with
            ' PriceIsModified against it.
            If (MyGSale.IsMainOperation(gso.OperationType) = True) Then
                mainProductSOperation = gso
            End If
            ' A fresh id keeps the added view distinct from the original line.
            productView.Id = Guid.NewGuid.ToString

            ' The unit price is recalculated only when the line moves to another price group and
            ' it is a main line, a link line whose price differs per PriceIsModified, or a caution
            ' line; other lines keep their stored price.
            If (Not toPriceGroup Is Nothing AndAlso GBasic.GGBasic.FormatId(gso.CompanyCode, New GBasic.GBString(idPriceGroup)).CompareTo(GBasic.GGBasic.FormatId(toPriceGroup.CompanyCode, toPriceGroup.Code)) <> 0) Then
                If ((MyGSale.IsMainOperation(gso.OperationType) = True) OrElse (PriceIsModified(mainProductSOperation, gso)) OrElse gso.CautionInternalRef > 0) Then
                    statusModification = ProductOperationServiceManager.MyInstance.SetProductUnitPrice(login, shift, resAllSOperation, productView)

                End If
            End If

            ' statusModification still holds the previous result here (initially True) when no
            ' price was recalculated for this line.
            If (Not statusModification Is Nothing AndAlso statusModification.Value = True) Then
                ' Amount is quantity times unit price, e.g. 3 × 12.50 = 37.50; caution and caution
                ' return lines stay out of the payment total.
                productView.Amount = (CDec(productView.Quantity) * productView.UnitPrice)
                If (_notAuthorizedPriceCategoryModification = False AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_CAUTION AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_CAUTIONRETURN) Then
                    price += productView.Amount
                End If
                statusModification = TransactionServiceManager.MyInstance.AddProductOperation(login, shift, resAllSOperation, productView)
            End If

            If (Not statusModification Is Nothing AndAlso statusModification.Value = True) Then
                ' Attributes are copied for each unit index from 1 to the absolute quantity, so
                ' negative quantities copy too; they are read from the original transaction and
                ' added to the new one with fresh ids.
                For productIndex As Integer = 1 To Math.Abs(productView.Quantity)
                    Dim productAttributes() As Services.AttributeView = GProductAdditionalDataService.MyInstance.GetProductAttributes(login, shift, transaction, mainsProductView, productIndex)
                    If Not productAttributes Is Nothing AndAlso productAttributes.Length > 0 Then
                        For Each productAttribute As Services.AttributeView In productAttributes
                            productAttribute.Id = Guid.NewGuid.ToString
                            statusModification = GProductAdditionalDataService.MyInstance.AddProductAttribute(login, shift, resAllSOperation, productView, productIndex, productAttribute)
                            If Not statusModification Is Nothing AndAlso statusModification.Value = False Then
                                Return Nothing
                            End If
                        Next
                    End If
                Next
            End If

            If (Not statusModification Is Nothing AndAlso statusModification.Value = True) Then
                ' OperationCompleted copies print counters and ticket numbers from the original
                ' line and re-links reservations; a failed update aborts the whole modification.
                If (Not OperationCompleted(login, shift, resAllSOperation, productView, gso)) Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Next

        ' Payments are replayed after all products so the total is known; when modification is
        ' authorized each payment's amount and currency amount become that total, which matches
        ' the single term payment case the flag allows.
        For Each soperation In listPaymentSoperation
            'creates payments
            Dim paymentView As PaymentOperationView = GetPaymentOperationViewFrom(soperation)
            ' Payment attributes are read from the original transaction before the payment line is
            ' altered.
            Dim paymentAttributes() As Skidata.Services.AttributeView = GPaymentAdditionalDataService.MyInstance.GetPaymentAttributes(login, shift, transaction, paymentView)
            soperation.Voucher.Value = voucher
            If (_notAuthorizedPriceCategoryModification = False) Then
                soperation.Amount.Value = CDbl(price)
                soperation.CurrencyAmount.Value = CDbl(price)
            End If
            paymentView = GetPaymentOperationViewFrom(soperation)
            paymentView.Id = Guid.NewGuid.ToString
            statusModification = TransactionServiceManager.MyInstance.AddPaymentOperation(login, shift, resAllSOperation, paymentView)
            If Not statusModification Is Nothing AndAlso statusModification.Value = True Then
                If Not paymentAttributes Is Nothing AndAlso paymentAttributes.Length > 0 Then
                    For Each paymentAttribute As Services.AttributeView In paymentAttributes
                        paymentAttribute.Id = Guid.NewGuid.ToString
                        statusModification = GPaymentAdditionalDataService.MyInstance.AddPaymentAttribute(login, shift, resAllSOperation, paymentView, paymentAttribute)
                        If statusModification Is Nothing OrElse statusModification.Value = False Then
                            Exit For
                        End If
                    Next
                End If
            End If
            ' A failed payment or payment attribute aborts the modification with Nothing.
            If statusModification Is Nothing OrElse statusModification.Value = False Then
                Return Nothing
            End If
        Next

        ' Stamps the rebuilt transaction with the target customer and voucher and returns the next
        ' transaction created for the desk.
        Return UpdateAndFinishTransaction(login, shift, initialTransactionSale, toB2bCustomer, voucher)
    End Function



    ''' <summary>
    ''' Copies print and duplicate counters, first and control ticket numbers and the stored flag
    ''' from the original line onto the newly written operation, re-links nested reservations, and
    ''' returns the result of writing it.
    ''' </summary>
    Private Function OperationCompleted(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transactionToModify As TransactionView, ByVal productOperation As ProductOperationView, ByVal sProduct As GSale.GSOperation) As Boolean
        Dim gsOperation As GSale.GSOperation = GetGSOperationFrom(login, shift, transactionToModify, productOperation)

        gsOperation.NumberOfPrinted = sProduct.NumberOfPrinted
        gsOperation.NumberOfDuplicate = sProduct.NumberOfDuplicate

        gsOperation.RealNumberOfPrinted = sProduct.RealNumberOfPrinted
        gsOperation.RealNumberOfDuplicate = sProduct.RealNumberOfDuplicate
        gsOperation.NumFirstTicket = sProduct.NumFirstTicket
        gsOperation.NumControlTicket = sProduct.NumControlTicket

        gsOperation.IsAlreadyStored.Value = sProduct.IsAlreadyStored.Value

        ' check if possible main reservation
        If (MyGSale.IsLinkOperation(gsOperation.OperationType)) Then
            Dim mainGSOperation As GSale.GSOperation = New GSale.GSOperation
            If (GGlobal.MyGSale.FindSOperation(gsOperation.MainInternalRef, mainGSOperation) AndAlso MyGSale.IsLinkOperation(mainGSOperation.OperationType)) Then
                If (GGlobal.MyGSale.FindSOperation(mainGSOperation.MainInternalRef, mainGSOperation)) Then
                    gsOperation.MainInternalRef = mainGSOperation.InternalRef
                End If
            End If
        End If

        Return gsOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
    End Function

    ''' <summary>
    ''' Recomputes the transaction amount with CalculateAmount, then stamps the header with the
    ''' current date, the acting user, the customer code, the operation's voucher, the amount and
    ''' its formatted label before rebuilding the label; a new transaction is created even when the
    ''' header is not found.
    ''' </summary>
    Private Function UpdateAndFinishTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal operation As GSale.GSOperation, ByVal b2b As GData.GContractCustomer, ByVal voucher As String) As TransactionView

        Dim price As Double
        Dim currencyPrice As Double
        Dim priceCanBeCalculated As Boolean

        GGlobal.MyGSale.CalculateAmount(operation.TransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, price, currencyPrice, priceCanBeCalculated, True)

        Dim gso As GSale.GSOperation = New GSale.GSOperation

        If (GGlobal.MyGSale.FindSOperationTransaction(operation.TransactionCode, gso)) Then
            gso.OperationDate.Value = Now
            ' Employees record their own code, supervisors the supervisor's code; any other login
            ' mode leaves the user code unchanged.
            If (login.LoginMode = LoginModeEnum.LoginEmployee) Then
                gso.UserCode.Value = GBasic.GGBasic.GetCodeFromId(login.UserId).Value
            ElseIf (login.LoginMode = LoginModeEnum.LoginSupervisor) Then
                gso.UserCode.Value = GBasic.GGBasic.GetCodeFromId(GLoginService.MyInstance.SupervisorId).Value
            End If
            gso.ContractCustomerCode.Value = b2b.Code.Value
            gso.Voucher.Value = operation.Voucher.Value
            gso.Amount.Value = price
            gso.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(gso.Amount.Value)
            'Update transaction label
            MakeTransactionLabel(login, b2b, gso.Voucher, Nothing, Nothing, gso)
            gso.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
        End If

        Return TransactionServiceManager.MyInstance.CreateTransaction(login, shift)

    End Function

    ''' <summary>
    ''' Tells whether a linked product's price differs from plain pricing: it walks the main
    ''' ticket's selling link tickets in the main line's price group and, for the entry matching the
    ''' product's ticket (company, code and minimum unit), returns the negation of that entry's
    ''' gbExpiration flag; the last match wins. No main line, price group, main ticket or match
    ''' yields False.
    ''' </summary>
    Private Function PriceIsModified(ByVal sMainProduct As GSale.GSOperation, ByVal sProduct As GSale.GSOperation) As Boolean

        If (Object.ReferenceEquals(sMainProduct, Nothing)) Then
            Return False
        End If

        Dim priceGroup As GData.GPriceGroup = GetGPriceGroup(GBasic.GGBasic.FormatId(sMainProduct.CompanyCode, sMainProduct.PriceGroupCode))
        If (priceGroup Is Nothing) Then
            Return False
        End If

        Dim gTicket As New GData.GTicket
        Dim result As Boolean
        Dim linkTicketType As GData.GDeclaration.ELinkTicketType = GData.GDeclaration.ELinkTicketType.TICKET_LINK_SELLING
        Dim gbActive As New GBasic.GBBoolean
        Dim gbExpiration As New GBasic.GBBoolean
        Dim gbObligatoryLink As New GBasic.GBBoolean
        Dim period As Short
        Dim gbLinkPrice As New GBasic.GBBoolean
        Dim gbLinkDateTime As New GBasic.GBBoolean
        Dim priceHasChanged As Boolean = False

        Dim pgId As String = Nothing

        ' An empty price group code leaves pgId as Nothing for the ticket lookup.
        If (Not String.IsNullOrEmpty(sMainProduct.PriceGroupCode.Value)) Then
            pgId = GBasic.GGBasic.FormatId(sMainProduct.CompanyCode, sMainProduct.PriceGroupCode)
        End If

        Dim gMainTicket As GData.GTicket = GetGTicket(pgId, GBasic.GGBasic.FormatId(sMainProduct.TicketCompanyCode, sMainProduct.TicketCode, sMainProduct.TicketMinUnit))

        If Not gMainTicket Is Nothing Then
            result = gMainTicket.FindFirstLinkTicketInPG(priceGroup, gTicket, linkTicketType, gbActive, gbExpiration, gbObligatoryLink, period, gbLinkPrice, gbLinkDateTime)

            Do While (result = True)
                If (sProduct.TicketCompanyCode.Value.CompareTo(gTicket.CompanyCode.Value) = 0 AndAlso _
                    sProduct.TicketCode.Value.CompareTo(gTicket.Code.Value) = 0 AndAlso _
                    sProduct.TicketMinUnit = gTicket.MinUnit) Then
                    priceHasChanged = Not gbExpiration.Value
                End If

                result = gMainTicket.FindNextLinkTicketInPG(gTicket, linkTicketType, gbActive, gbExpiration, gbObligatoryLink, period, gbLinkPrice, gbLinkDateTime)
            Loop

        End If

        Return priceHasChanged
    End Function

    ''' <summary>
    ''' Builds the modification dialog fields: customer list, price category list and, when needed,
    ''' a voucher field. The last chosen customer is cleared so the first change in the dialog
    ''' always rebuilds the fields, and the customer field is built first because it sets
    ''' _b2bCustomerExists for the other two.
    ''' </summary>
    Public Overrides Function GetTransactionB2BCustomerModificationAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal transactionToModify As TransactionView) As AttributeTypeView()
        If (transaction Is Nothing) Then
            Return Nothing
        End If

        Dim contractCustomer As GData.GContractCustomer = Nothing

        ' The dialog starts from the customer of the transaction being modified; without one, the
        ' customer list stays empty.
        If Not String.IsNullOrEmpty(transactionToModify.B2BCustomerId) Then
            contractCustomer = GetGContractCustomer(transactionToModify.B2BCustomerId)
        End If

        Dim attributeTypeList As List(Of AttributeTypeView) = New List(Of AttributeTypeView)

        _lastFoundContractCustomer = Nothing
        Dim B2BCustomerAttributeType As ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, Nothing, contractCustomer)
        If (Not B2BCustomerAttributeType Is Nothing) Then
            attributeTypeList.Add(B2BCustomerAttributeType)
        End If

        Dim priceCategoryAttributeType As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transactionToModify, Nothing, contractCustomer)
        If (Not priceCategoryAttributeType Is Nothing) Then
            attributeTypeList.Add(priceCategoryAttributeType)
        End If

        Dim voucherAttributeType As StringAttributeTypeView = GetVoucherAttributeType(login, shift, transactionToModify, Nothing, contractCustomer)
        If (Not voucherAttributeType Is Nothing) Then
            attributeTypeList.Add(voucherAttributeType)
        End If

        Dim attributeTypeListCount As Integer = attributeTypeList.Count

        Return attributeTypeList.ToArray
    End Function

    ''' <summary>
    ''' Reacts only to a change of the customer field: when the new choice differs from the last one
    ''' (one of them Nothing, or different formatted ids) all three fields are rebuilt for it;
    ''' otherwise Nothing means the field set stays as it is, e.g. choosing the same customer twice
    ''' rebuilds only the first time.
    ''' </summary>
    Public Overrides Function SetTransactionB2BCustomerModificationAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal transactionToModify As TransactionView, ByVal attribute As AttributeView) As AttributeTypeView()
        Dim id As String = attribute.AttributeTypeId
        Select Case id

            Case _cB2BCustomerId
                Dim gContractCustomer As GData.GContractCustomer = GetGContractCustomer(DirectCast(attribute.Value, ListItemView).Id)
                ' AndAlso binds tighter than OrElse, so this reads as three alternatives: a new
                ' customer where none was chosen, a cleared choice, or a different customer.
                If (Not gContractCustomer Is Nothing AndAlso _lastFoundContractCustomer Is Nothing OrElse
                    gContractCustomer Is Nothing AndAlso Not _lastFoundContractCustomer Is Nothing OrElse
                    Not gContractCustomer Is Nothing AndAlso Not _lastFoundContractCustomer Is Nothing AndAlso GBasic.GGBasic.FormatId(gContractCustomer.CompanyCode, gContractCustomer.Code).CompareTo(GBasic.GGBasic.FormatId(_lastFoundContractCustomer.CompanyCode, _lastFoundContractCustomer.Code)) <> 0) Then

                    _lastFoundContractCustomer = gContractCustomer
                    Dim attributeTypeList As List(Of AttributeTypeView) = New List(Of AttributeTypeView)

                    Dim B2BCustomerAttributeType As ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, Nothing, _lastFoundContractCustomer)
                    If (Not B2BCustomerAttributeType Is Nothing) Then
                        attributeTypeList.Add(B2BCustomerAttributeType)
                    End If

                    Dim priceCategoryAttributeType As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transactionToModify, Nothing, _lastFoundContractCustomer)
                    If (Not priceCategoryAttributeType Is Nothing) Then
                        attributeTypeList.Add(priceCategoryAttributeType)
                    End If

                    Dim voucherAttributeType As StringAttributeTypeView = GetVoucherAttributeType(login, shift, transactionToModify, Nothing, _lastFoundContractCustomer)
                    If (Not voucherAttributeType Is Nothing) Then
                        attributeTypeList.Add(voucherAttributeType)
                    End If

                    If (attributeTypeList.Count > 0) Then
                        Return attributeTypeList.ToArray
                    End If

                End If
            Case Else
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the customers from GetB2BCustomers whose order-voucher flag equals the given
    ''' customer's OrderEntry, so the list is empty when no customer is given. The default is the
    ''' given customer, else the preferred one, else the first entry; a one-entry list is restricted
    ''' to a single choice.
    ''' </summary>
    Private Function GetB2BCustomerAttributeType(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal gContractCustomer As GData.GContractCustomer) As ListAttributeTypeView
        Dim attributeType As ListAttributeTypeView
        Dim listItemB2BCustomer As List(Of ListItemView)
        Dim listItemView As ListItemView
        Dim b2bCustomerArray() As B2BCustomerView
        Dim b2bCustomer As B2BCustomerView


        attributeType = New ListAttributeTypeView
        attributeType.Id = _cB2BCustomerId
        attributeType.StringRepresentation = FindMessage(LocalizationEnum.B2BCustomer)
        attributeType.ValueOutsideListAuthorized = False
        listItemB2BCustomer = New List(Of ListItemView)
        Dim preferredB2BCustomer As B2BCustomerView
        preferredB2BCustomer = Me.GetPreferredB2BCustomer(login, shift, transaction, productOperation)

        b2bCustomerArray = Me.GetB2BCustomers(login, shift, transaction, productOperation)
        If Not b2bCustomerArray Is Nothing AndAlso b2bCustomerArray.Length > 0 Then
            For Each b2bCustomer In b2bCustomerArray
                If Not gContractCustomer Is Nothing AndAlso gContractCustomer.OrderEntry.Value = b2bCustomer.MustUseOrderVoucher Then

                    listItemView = New Skidata.Services.ListItemView(b2bCustomer.Id, b2bCustomer.StringRepresentation)
                    listItemB2BCustomer.Add(listItemView)

                    ' Company and code are compared separately against the given customer, so an
                    ' exact match overrides a preferred customer seen earlier.
                    If (GBasic.GGBasic.GetCompanyCodeFromId(b2bCustomer.Id).Value.CompareTo(gContractCustomer.CompanyCode.Value) = 0 AndAlso
                    GBasic.GGBasic.GetCodeFromId(b2bCustomer.Id).Value.CompareTo(gContractCustomer.Code.Value) = 0) Then
                        attributeType.DefaultValue = listItemView
                    ElseIf ((attributeType.DefaultValue Is Nothing) AndAlso Not preferredB2BCustomer Is Nothing AndAlso b2bCustomer.Id = CStr(preferredB2BCustomer.Id)) Then
                        attributeType.DefaultValue = listItemView
                    End If
                End If
            Next
        End If

        ' Falling back to the first entry is the only case that sets _b2bCustomerExists to True.
        If (attributeType.DefaultValue Is Nothing AndAlso listItemB2BCustomer.Count > 0) Then
            attributeType.DefaultValue = CType(listItemB2BCustomer(0), ListItemView)
            _b2bCustomerExists = True
        Else
            _b2bCustomerExists = False
        End If

        If (listItemB2BCustomer.Count = 1) Then
            attributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Value_SingleChoice
        End If

        attributeType.List = listItemB2BCustomer.ToArray
        Return attributeType
    End Function

    ''' <summary>
    ''' Builds the price category field. Categories come from a scratch transaction for the given
    ''' customer unless the customer field fell back to its first entry, in which case the passed
    ''' transaction is used; enabled ones are listed and the preferred one becomes the default.
    ''' </summary>
    Private Function GetPriceCategoryAttributeType(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal gContractCustomer As GData.GContractCustomer) As ListAttributeTypeView
        Dim attributeType As ListAttributeTypeView
        Dim listItemPriceCategory As List(Of ListItemView)
        Dim listItemView As ListItemView
        Dim currentListItemView As ListItemView = Nothing
        Dim trans As TransactionView = Nothing

        attributeType = New ListAttributeTypeView
        attributeType.Id = _cPriceCategoryId
        attributeType.StringRepresentation = FindMessage(LocalizationEnum.PriceCategory)
        attributeType.ValueOutsideListAuthorized = False
        listItemPriceCategory = New List(Of ListItemView)

        If (Not gContractCustomer Is Nothing AndAlso _b2bCustomerExists = False) Then
            trans = New TransactionView
            trans.B2BCustomerId = GBasic.GGBasic.FormatId(gContractCustomer.CompanyCode, gContractCustomer.Code)
        Else
            trans = transaction
        End If
        Dim pricecatArrray() As PriceCategoryView = ProductOperationServiceManager.MyInstance.GetPriceCategories(login, shift, trans, Nothing)
        Dim preferredPriceCategory As PriceCategoryView = ProductOperationServiceManager.MyInstance.GetPreferredPriceCategory(login, shift, trans, Nothing)
        Dim pricecat As New Dictionary(Of String, PriceCategoryView)

        If (Not pricecatArrray Is Nothing AndAlso pricecatArrray.Length > 0) Then
            For Each categ As PriceCategoryView In pricecatArrray
                If (Not categ Is Nothing AndAlso categ.Enabled = True) Then
                    listItemView = New Skidata.Services.ListItemView(categ.Id, categ.StringRepresentation)
                    If ((currentListItemView Is Nothing) AndAlso (categ.Id = preferredPriceCategory.Id)) Then
                        currentListItemView = listItemView
                    End If
                    listItemPriceCategory.Add(listItemView)
                    pricecat.Item(categ.Id) = categ
                End If
            Next
        End If

        ' True when any sold line of the transaction uses a category outside the listed ones.
        Dim othersPG2bSold As Boolean = False
        If Not transaction Is Nothing AndAlso Not String.IsNullOrEmpty(transaction.Id) Then
            Dim listGso As List(Of GSale.GSOperation) = Nothing
            If (GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(CInt(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.modeLastAccessed, listGso)) Then
                For Each gso As GSale.GSOperation In listGso
                    If (gso.OperationType <> GSale.GDeclaration.EOperation.OP_HEADER_COMMAND AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_CUSTOMERAMOUNT AndAlso gso.OperationType <> GSale.GDeclaration.EOperation.OP_SELLERAMOUNT) Then
                        If Not pricecat.ContainsKey(GBasic.GGBasic.FormatId(gso.CompanyCode, gso.PriceGroupCode)) Then
                            othersPG2bSold = True
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        ' A blank entry is put first and made the default when modification is not authorized or
        ' no sold line uses an unlisted category. Example: authorized and one line sold in an
        ' unlisted category gives no blank entry, so the default is the preferred or first
        ' category.
        If _notAuthorizedPriceCategoryModification OrElse Not othersPG2bSold Then
            currentListItemView = New Services.ListItemView(String.Empty, String.Empty)
            listItemPriceCategory.Insert(0, currentListItemView)
        End If

        attributeType.List = listItemPriceCategory.ToArray

        If Not currentListItemView Is Nothing Then
            attributeType.DefaultValue = currentListItemView
        ElseIf listItemPriceCategory.Count > 0 Then
            attributeType.DefaultValue = listItemPriceCategory.Item(0)
        End If

        ' Not being authorized locks the field to its single blank choice, as does a list with
        ' only one entry.
        If listItemPriceCategory.Count = 1 OrElse _notAuthorizedPriceCategoryModification Then
            attributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Value_SingleChoice
        End If
        Return attributeType
    End Function

    ''' <summary>
    ''' Adds a voucher field of 1 to 32 characters only when a customer is given, the customer field
    ''' did not fall back to its first entry, and that customer requires a voucher; an existing
    ''' non-empty "Voucher" transaction attribute becomes its default.
    ''' </summary>
    Private Function GetVoucherAttributeType(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal gContractCustomer As GData.GContractCustomer) As StringAttributeTypeView
        If Not gContractCustomer Is Nothing AndAlso _b2bCustomerExists = False AndAlso gContractCustomer.NumberOfVoucher.Value Then
            Dim voucherAttributeType As StringAttributeTypeView
            voucherAttributeType = New StringAttributeTypeView
            voucherAttributeType.Id = "Voucher"
            voucherAttributeType.StringRepresentation = HelperModule.VoucherTranslation
            voucherAttributeType.MinLength = 1
            voucherAttributeType.MaxLength = 32

            Dim attributes() As AttributeView = TransactionAdditionalDataServiceManager.MyInstance.GetTransactionAttributes(login, shift, transaction)

            If attributes IsNot Nothing AndAlso attributes.Length > 0 Then
                For Each attributeView As AttributeView In attributes
                    If attributeView.Id.CompareTo(voucherAttributeType.Id) = 0 Then
                        If attributeView.Value.ToString.Length > 0 Then
                            voucherAttributeType.DefaultValue = attributeView.Value
                        End If
                    End If
                Next
            End If

            Return voucherAttributeType
        End If

        Return Nothing
    End Function
End Class
End Namespace
