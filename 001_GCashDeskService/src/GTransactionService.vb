' Implements the cash desk's transaction service on top of the sale layer. It opens and closes
' transactions and adds, removes and cancels product and payment lines as sale operation records.
' After each change it brings the transaction header's total and label back in step, and it also
' builds the transaction report and the invoices. Record writes such as AddNew, Update and
' DeleteWithRepeat receive the negation of GGCashDeskService's BeginPersistenceWasCalled, so they
' behave differently inside and outside a BeginPersistence/EndPersistence pair. State shared
' between calls lives on the single MyInstance object: id mappings from AddProductOperation, the
' last built report, and addressee defaults passed from ValidateInvoiceAttribute to
' GetInvoiceAttributeTypes.
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Skidata.CashDeskServices
Imports Skidata.Internationalization
Imports Skidata.Services

Imports GBasic
Imports GSale

''' <summary>
''' Overrides the base TransactionService entry points. The constructor is private, so callers reach
''' one shared object through MyInstance and the fields below persist from one request to the next.
''' </summary>
Public Class GTransactionService : Inherits TransactionService

#Region "Constants"

	''' <summary>
	''' Message domain passed to GGlobal.MyGMessage.FindMessage; together with a LocalizationEnum
	''' value it selects one localized text.
	''' </summary>
	Private Const _cLocalizationDomain As Integer = 3

	''' <summary>
	''' Message numbers inside domain 3. FindMessage passes the numeric value, so renumbering a
	''' member changes which text is shown to the user.
	''' </summary>
	Private Enum LocalizationEnum
		NullOperation = 1
		PriceCategoryIsNotValid = 2
		ProductIsNotValid = 3
		SaleIsNotAllowed = 4
		QuantityIsNotValid = 5
		ValidityEndDateLowerThanValidityStartDate = 6
		CurrencyIsNotValid = 7
		NoPriceWasFound = 8
		ValidateCancelB2BCustomer = 9
		ValidateCancelVoucher = 10
		ValidateCancelDate = 11
		ValidateInvoiceAddressee = 12
		AddresseeName = 13
		AddresseeAddress1 = 14
		AddresseeAddress2 = 15
		AddresseeAddress3 = 16
		AddresseeZipCode = 17
		AddresseeTown = 18
		AddresseeComment = 19
		PPrinterLabel = 20
		PUserLabel = 21
		TransactionNumber = 22
		AlreadyCancelled = 23
		IssuingErrorsAlreadyCancelled = 24
		AdditionalProductCannotBeCancelled = 25
		IssuingProductCannotBeRemoved = 26
		DisplayToPayMessage = 27
		DisplayToRefundMessage = 28
		ProductOperationCannotBeCancelled = 29
		ProductOperationCannotBeRemoved = 30
		CancellationsCannotBeRemoved = 31
		AdditionalProductCannotBeRemoved = 32
		CancellationsCannotBeCancelled = 33
		ProductOperationAlreadyCancelledByIssuingErrors = 34
		NegativeProductOperationCannotBeCancelled = 35
		TransactionReportTitle = 36
		DepositProductOperationCannotBeRemoved = 37
		DepositProductOperationCannotBeCancelled = 38
		ValidatePrintInvoiceReport = 39
		ContingentOverun = 40
		DiscountWithoutMilesCard = 41
		MainOperationIsUnknown = 42
		ErrSaleAmountNotGreaterThanOrderVoucherAmount = 43
		ErrOrderVoucherProductOperationCannotBeRemoved = 44
		ErrOrderVoucherProductOperationCannotBeCancelled = 45
		ErrCancelNotOrderVoucherOnEmptyTransaction = 46
		ErrCancelLoyaltyError = 47
		ReceiptFileName = 48
		ReceiptEMailSubject = 49
		OrderFileName = 50
		OrderEMailSubject = 51
		QuoteFileName = 52
		QuoteEMailSubject = 53
	End Enum

#End Region

#Region "Variables"

	''' <summary>
	''' Backing field for MyInstance, filled on the first read of that property.
	''' </summary>
	Private Shared _myInstance As GTransactionService

	''' <summary>
	''' True until CreateTransaction has run once. On that first call, a pending transaction whose
	''' total is zero is reopened rather than followed by a new header.
	''' </summary>
	Private _firstCallToCreateTransaction As Boolean = True

	''' <summary>
	''' Holds the ticket label of the latest main product operation, set in AddProductOperation.
	''' </summary>
	Private _displayMessage As String = String.Empty

	''' <summary>
	''' Running amount of the current main product and the lines added after it. AddProductOperation
	''' resets it to zero on each main operation, then adds that operation's amount.
	''' </summary>
	Private _productsAmount As Double = 0.0
	''' <summary>
	''' Maps the id a client sent with a product operation to the InternalRef string assigned on
	''' insert. Child operations that name their main line by the client id are redirected through
	''' it. The map is cleared whenever an operation without a main id arrives.
	''' </summary>
	Private _updatedIds As New Dictionary(Of String, String)

	''' <summary>
	''' The report and its two data sets are kept so the next GetTransactionReportInternal call can
	''' close and dispose them. A returned report stays usable only until that next call.
	''' </summary>
	Private _transactionDataSet As LogFileDataSet = Nothing
	Private _transactionAdditionalDataSet As CashDeskDataSet = Nothing
	Private _transactionReport As LogFileReport = Nothing


	' Dangerous: Use of static variables to avoid adding variables or viewstates information into CashSystemLayer
	Private _defaultAddresseeName As String = String.Empty
	''' <summary>
	''' The address, zip, town and comment defaults are copied by GetInvoiceAttributeTypes only when
	''' the name default is non-empty, and each is reset to empty once copied.
	''' </summary>
	Private _defaultAddresseeAddress1 As String = String.Empty
	Private _defaultAddresseeAddress2 As String = String.Empty
	Private _defaultAddresseeAddress3 As String = String.Empty
	Private _defaultAddresseeZipCode As String = String.Empty
	Private _defaultAddresseeTown As String = String.Empty
	Private _defaultComment As String = String.Empty
#End Region

#Region "Helpers"

	''' <summary>
	''' Returns the localized text for a message number of this service's domain.
	''' </summary>
	Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
		Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
	End Function

	''' <summary>
	''' Rights per transaction function. Cancel and the zero value need the cashier's SSCancel
	''' permission, and ModifyComponent is granted to any cashier that is found. Other functions
	''' fall past the Select and return the Boolean default False. A missing login or an unknown
	''' user id also gives False.
	''' </summary>
	Private Shared Function GetRight(login As LoginView, f As TransactionFunctionEnum) As Boolean
		If login Is Nothing Then Return False
		' The cashier is resolved from the login's user id; everything below depends on that
		' record.
		Dim cashier As GData.GCashier = GetGCashier(login.UserId)
		If cashier Is Nothing Then Return False
		Select Case f
			Case CType(0, TransactionFunctionEnum), TransactionFunctionEnum.Cancel
				Return cashier.Allow("SSCancel")

			Case TransactionFunctionEnum.ModifyComponent
				Return True

		End Select

	End Function

#End Region

#Region "Methods"

	''' <summary>
	''' Private, so instances come from MyInstance.
	''' </summary>
	Private Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Creates the shared instance on its first read and returns that same object on later reads.
	''' </summary>
	Shared ReadOnly Property MyInstance As GTransactionService
		Get
			If (_myInstance Is Nothing) Then
				_myInstance = New GTransactionService()
			End If
			Return _myInstance
		End Get
	End Property


	''' <summary>
	''' Decides which transaction header the desk works on. If the record found is a line rather
	''' than a header, the transaction total is computed. A zero total after the first call starts a
	''' new persisted header with the next code and reference; otherwise an unsaved header is
	''' rebuilt from the line's customer, order and voucher codes and flagged as existing. A header
	''' record found directly is used as is, and with no record transaction 1 is created.
	''' </summary>
	Public Overrides Function CreateTransaction(login As LoginView, shift As ShiftView) As TransactionView
		Dim Exists As Boolean = False
		Dim SOperation As New GSOperation
		Dim SOperationAmount As Double
		Dim SOperationGroupAmount As Double
		Dim Debit As Boolean

		' FindNextOperation fills SOperation from the sale store. A False result leads to the Else
		' branch, which starts numbering at transaction 1.
		If (GGlobal.MyGSale.FindNextOperation(SOperation)) Then

			' Only cancel a previous transaction if a VTE operation is added into the last empty or cancelled transaction
			If SOperation.OperationType <> GSale.GDeclaration.EOperation.Transaction Then
				' Of the three outputs, SOperationAmount is the one used afterwards: it decides
				' the branch below and becomes the rebuilt header's amount.
				GGlobal.MyGSale.CalculateAmount(SOperation.TransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, SOperationAmount, SOperationGroupAmount, Debit, False)

				' We should create transaction if we pay for the previous transaction, 
				' because position has to be in front of a transaction
				If (Not _firstCallToCreateTransaction) AndAlso GGlobal.MyGData.MainCurrency.IsZero(SOperationAmount) Then

					Dim transactionCode As Integer = SOperation.TransactionCode
					Dim sOperationInternalRef As Double = SOperation.InternalRef

					' New operation and new transaction
					SOperation = New GSale.GSOperation()
					SOperation.TransactionCode = transactionCode + 1
					SOperation.InternalRef = sOperationInternalRef + 1
					SOperation.OperationType = GSale.GDeclaration.EOperation.Transaction

					' The label is built from the login alone, since a fresh header has no
					' customer, voucher or order yet.
					MakeTransactionLabel(login, Nothing, Nothing, Nothing, Nothing, SOperation)

					' Begin persistence just before writing into database
					' because data can be shown from database without begin persistence.
					' So there is no need to rollback this when persistence cannot begin.
					SOperation.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
					' Runs after the new header has been added, so it is tied to starting a new
					' transaction.
					GIssuingService.DeleteTempPhotos()
				Else
					' Reopening path: the header is rebuilt in memory from the line's codes and
					' the computed amount and is not written back. Exists then triggers the data
					' carrier reinitialisation below.
					Dim saleContractCustomerCode As String = SOperation.ContractCustomerCode.Value
					Dim saleCompanyCode As String = SOperation.CompanyCode.Value
					Dim saleVoucher As String = SOperation.Voucher.Value
					Dim saleTransactionCode As Integer = SOperation.TransactionCode
					Dim saleOrderCode As String = SOperation.OrderCode.Value
					Dim saleOrderCompanyCode As String = SOperation.OrderCompanyCode.Value

					SOperation = New GSale.GSOperation()
					SOperation.OperationType = GSale.GDeclaration.EOperation.Transaction
					SOperation.TransactionCode = saleTransactionCode
					SOperation.ContractCustomerCode.Value = saleContractCustomerCode
					SOperation.OrderCode.Value = saleOrderCode
					SOperation.OrderCompanyCode.Value = saleOrderCompanyCode
					SOperation.CompanyCode.Value = saleCompanyCode
					SOperation.Voucher.Value = saleVoucher
					SOperation.Amount.Value = SOperationAmount

					Exists = True
				End If
			End If
		Else
			' With no record found, numbering starts at transaction code 1 and internal reference
			' 1.
			SOperation = New GSOperation

			SOperation.TransactionCode = 1
			SOperation.InternalRef = 1

			SOperation.OperationType = GSale.GDeclaration.EOperation.Transaction

			MakeTransactionLabel(login, Nothing, Nothing, Nothing, Nothing, SOperation)
			' Begin persistence just before writing into database
			' because data can be shown from database without begin persistence.
			' So there is no need to rollback this when persistence cannot begin.
			SOperation.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

		End If


		' Cleared after every path, so the zero-amount rule above applies from the second call on.
		_firstCallToCreateTransaction = False

		' The view is built from whichever header object the branches above left in SOperation,
		' persisted or not.
		Dim result As TransactionView = GetTransactionViewFrom(SOperation)

		' Le DataCarrierService n'a pas de service dédié pour initialiser ses données internes
		' On check simplement son état ici, après la création de la transaction
		If Exists AndAlso result IsNot Nothing AndAlso Not String.IsNullOrEmpty(result.DataCarrierId) Then
			' Runs for a reopened transaction that carries a data carrier id.
			DataCarrierFeature.GDataCarrierService.MyInstance.IntializeInternalDataAfterCrash(login, shift, result)
		End If

		Return result

	End Function

	''' <summary>
	''' Finishes a transaction on the peripherals. It updates the shift state, writes the closing
	''' text to the customer display and releases the loyalty card held in memory. When a fiscal
	''' device is configured, it replays the transaction's product lines and payments into that
	''' device. The returned ValidationView is a success on every path that reaches the end.
	''' </summary>
	Public Overrides Function CloseTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView

		'Déconnexion automatique si la configuration l'impose
		GShiftService.MyInstance.UpdateSCashState(login, False, True)

		If GGCashDeskService.MyInstance.DisplayDriver IsNot Nothing Then
			If String.IsNullOrEmpty(GGCashDeskService.MyInstance.EndDisplayMessage) Then
				GGCashDeskService.MyInstance.DisplayDriver.Clear()
			Else
				' Messages of 20 characters or more are split over two display lines at the last
				' space within the first 20 characters. Example: "Thank you for your visit today"
				' has that space at index 18, giving "Thank you for your" and "visit today". With
				' no space in the window the split is at index 20 and no character is skipped.
				If GGCashDeskService.MyInstance.EndDisplayMessage.Length >= 20 Then
					Dim indexOfFirstSpaceNearLastChar As Integer = GGCashDeskService.MyInstance.EndDisplayMessage.Substring(0, 20).LastIndexOf(" ")
					Dim shiftIndexBy As Integer = 0
					If indexOfFirstSpaceNearLastChar = -1 Then
						indexOfFirstSpaceNearLastChar = 20
					Else
						' Skips the space itself so the second line does not start with it.
						shiftIndexBy = 1
					End If
					GGCashDeskService.MyInstance.DisplayDriver.Display(GGCashDeskService.MyInstance.EndDisplayMessage.Substring(0, indexOfFirstSpaceNearLastChar), GGCashDeskService.MyInstance.EndDisplayMessage.Substring(indexOfFirstSpaceNearLastChar + shiftIndexBy))
				Else
					' Shorter messages go on the first line with an empty second line.
					GGCashDeskService.MyInstance.DisplayDriver.Display(GGCashDeskService.MyInstance.EndDisplayMessage, "")
				End If
			End If
		End If

		' with VSE application, we banned sale on a card if Transaction open
		' So when we close Transaction, we can unload the current Client Card (if exists)
		' So for B2C Client, the B2CLoad will be filled only if they will be sale on its card
		If GGlobal.MyGCard.MLoyaltyCard.Card IsNot Nothing Then
			' The card is cleared only when the in-memory card carries a non-empty card number.
			Dim loyaltyCard = DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard)
			If loyaltyCard IsNot Nothing AndAlso Not String.IsNullOrEmpty(loyaltyCard.CardNumber) Then
				GGlobal.MyGCard.MLoyaltyCard.Card = Nothing
			End If
		End If

		' Fiscal Device Integration
		Dim fiscalDevice As SkiData.FiscalDevices.IFiscalDevice = GGCashDeskService.MyInstance.FiscalDevice

		' The fiscal journal is written only when a device is configured. The transaction id
		' string is parsed as the integer transaction code.
		If fiscalDevice IsNot Nothing Then

			' We get all SOperation for the transaction
			Dim saleOperationCollection As Collections.Generic.List(Of GSOperation) = New Collections.Generic.List(Of GSOperation)
			' IncludeAllInsertOperation mode selects the product lines sent as items below;
			' payments are fetched separately into their own list.
			GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.IncludeAllInsertOperation, saleOperationCollection)

			' We get all Payment Operation of the transaction				
			Dim paymentOperationCollection As Collections.Generic.List(Of GSOperation) = New Collections.Generic.List(Of GSOperation)
			GGlobal.MyGSale.SCashState.FindAllPaymentOperationsFromTransaction(Integer.Parse(transaction.Id), paymentOperationCollection)

			' The sum of payment amounts decides whether a transaction is sent. Payments summing
			' to 0 skip the device unless it declares SendSaleWithZeroTurnover.
			Dim total As Double = 0.0
			For Each paymentOperation As GSOperation In paymentOperationCollection
				total += paymentOperation.Amount.Value
			Next

			' Let's have a fiscalJournal even if Transaction is Zero value, if the fiscaldevice says so
			If fiscalDevice.Capabilities.SendSaleWithZeroTurnover Or GGlobal.MyGBasic.IsDoubleNE(total, 0.0) Then

				' Get the B2BCustomer of the Transaction
				Dim b2bcustomer As SkiData.FiscalDevices.Contact = Nothing
				Dim sOperation As New GSale.GSOperation			'keeps first operation only
				' The header record supplies the date, voucher and internal reference passed to
				' OpenTransaction.
				GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), sOperation)

				' The device contact is built from the contract customer's name and address; an
				' empty B2B id sends Nothing as contact.
				If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
					Dim contractCustomer As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)
					b2bcustomer = New SkiData.FiscalDevices.Contact(contractCustomer.Name.Value, contractCustomer.Address1.Value, contractCustomer.Address2.Value, contractCustomer.Town.Value, contractCustomer.PostCode.Value, contractCustomer.Country.Value, "")
				End If

				' Begin of FiscalDevice Transaction
				fiscalDevice.OpenTransaction(New SkiData.FiscalDevices.TransactionData(sOperation.OperationDate.Value, sOperation.Voucher.Value, b2bcustomer, False, sOperation.InternalRef.ToString))

				' Get All Product Operation to record into the Fiscal Device
				For Each item As GSale.GSOperation In saleOperationCollection

					' EAN carries the tax's fiscal id. It stays empty when the ticket, its tax
					' code or the tax record is not found.
					Dim EAN As String = ""
					' Falls back to the line label when the ticket cannot be found.
					Dim LibelleTicket As String = item.Label.Value

					' Let's Find the Ticket to get his Label
					Dim saleTicket As GData.GTicket = GData.GDataProxy.GetTicket(New GBasic.GCodeAndCompany(item.PriceGroupCode.Value, item.CompanyCode.Value), New GBasic.GTicketCodeUsage(item.CompanyCode.Value, item.TicketCode.Value, item.Usage))
					If saleTicket IsNot Nothing Then
						LibelleTicket = saleTicket.Label.Value

						' Let's find the Tax with the Fiscal ID for the EAN Code of the Fiscal Device
						Dim tax As New GData.GTax
						If Not String.IsNullOrEmpty(saleTicket.TaxCode.Value) AndAlso GGlobal.MyGData.FindTax(saleTicket.Tax_CompanyCode, saleTicket.TaxCode, tax) Then
							EAN = tax.FiscalId.Value
						End If
					End If

					Dim quantity As Integer = item.Quantity
					Dim amount As Decimal = item.Amount.Value

					' Cancellation lines are sent with negated quantity and amount; for example a
					' cancelled line of 2 units for 30.00 is sent as -2 and -30.00.
					If GGlobal.MyGSale.IsCancelOperation(item.OperationType) Then

						quantity = -quantity
						amount = Decimal.Negate(amount)
					End If

					' Items are sent with a zero discount and an empty discount label.
					Dim discount As New SkiData.FiscalDevices.Discount(0, "")
					Dim iId As String = item.InternalRef.ToString

					' The item code is the ticket code followed by the usage number; for example,
					' ticket code DAY with usage 2 gives DAY2.
					Dim tmp As SkiData.FiscalDevices.Item = New SkiData.FiscalDevices.Item(iId, item.TicketCode.Value & item.Usage.ToString, LibelleTicket, quantity, "", item.TicketPrice.Value, amount, EAN, SkiData.FiscalDevices.ItemType.ProductOperation, discount)

					fiscalDevice.AddItem(tmp)
				Next

				' Add All Payments
				For Each item As GSale.GSOperation In paymentOperationCollection

					' Falls back to the amount label of the line when the payment type is not
					' found.
					Dim paymenttypelabel As String = item.Amountlabel.Value

					Dim dataPaymentType As GData.GPaymentType = GData.GDataProxy.GetPaymentType(item.CompanyCode, item.PaymentTypeCode)
					If dataPaymentType IsNot Nothing Then
						paymenttypelabel = dataPaymentType.Label.Value
					End If

					Dim tmp As SkiData.FiscalDevices.PaymentType
					' Payments whose code equals the configured cash or term payment code map to
					' the device's cash and term types; other codes become a generic payment.
					If item.PaymentTypeCode.Value = GGlobal.MyGData.GDConfig.CashPayment_Code.Value Then
						tmp = SkiData.FiscalDevices.PaymentType.OrdinaryCash

					ElseIf item.PaymentTypeCode.Value = GGlobal.MyGData.GDConfig.TermPayment_Code.Value Then
						tmp = SkiData.FiscalDevices.PaymentType.TermPayment

					Else
						tmp = SkiData.FiscalDevices.PaymentType.Payment

					End If

					' We manage only Currency who are available for The Fiscal Device Library
					Dim paymentCurrency As New GData.GCurrency
					Dim Convert As SkiData.FiscalDevices.ForeignCurrencyAmount = Nothing

					'A ForeignCurrencyAmount is created only if payment currency is different from DefaultCurrency
					'and only if a currency entry with an ISO code is found
					'(no currency entry found is a bad configuration issue)

					If item.CurrencyCode.Value <> item.MainCurrencyCode.Value Then
						If GGlobal.MyGData.FindCurrency(item.CompanyCode, item.CurrencyCode, paymentCurrency) Then
							If paymentCurrency.CodeIso.Value <> "" Then
								Convert = New SkiData.FiscalDevices.ForeignCurrencyAmount(item.CurrencyAmount.Value, paymentCurrency.CodeIso.Value)
							End If
						End If
					End If

					' Amount plus Difference is reported; for example, 50.00 with a Difference of
					' -0.02 is sent as 49.98.
					Dim tmp2 As SkiData.FiscalDevices.Payment = New SkiData.FiscalDevices.Payment(item.Amount.Value + item.Difference.Value, tmp, item.PaymentTypeCode.Value, paymenttypelabel, Convert, 0)
					fiscalDevice.AddPayment(tmp2)
				Next

				' Closes the device transaction opened in the same branch, so open and close stay
				' paired.
				fiscalDevice.CloseTransaction()
			End If

		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Delegates to the cash desk service. On failure it returns a failed view carrying
	''' GetExceptionString().
	''' </summary>
	Public Overrides Function BeginPersistence(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView

		If Not GGCashDeskService.MyInstance.BeginPersistence() Then
			Return New ValidationView(False, GetExceptionString())
		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Passes commit through to GGCashDeskService.EndPersistence; a failed end is reported the same
	''' way as a failed begin.
	''' </summary>
	Public Overrides Function EndPersistence(commit As Boolean) As ValidationView

		If Not GGCashDeskService.MyInstance.EndPersistence(commit) Then
			Return New ValidationView(False, GetExceptionString())
		End If

		Return New ValidationView(True)

	End Function


	''' <summary>
	''' Records one product line in a fixed order. The header's date and B2B customer are refreshed,
	''' the main-operation id is remapped, and the line is built and inserted. Badge and loyalty
	''' attributes are attached, stock quotas are booked, and finally the header's total, user and
	''' label are recalculated. Attribute-only modifications return Nothing and add nothing.
	''' </summary>
	Public Overrides Function AddProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView

		' Attribute changes on an existing line are not new sales, so no record is written for
		' them.
		If IsProductAttributesModification(productOperation) Then
			Return Nothing
		End If

		Dim SOperation As New GSOperation
		' When the last record is still the bare header, it is stamped with the current time and
		' the transaction's B2B customer before the first line is added.
		If GGlobal.MyGSale.FindLastOperation(SOperation) Then
			If SOperation.OperationType = GSale.GDeclaration.EOperation.Transaction Then
				SOperation.OperationDate.Value = Now
				SOperation.ContractCustomerCode = GGBasic.GetCodeFromId(transaction.B2BCustomerId)
				SOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
			End If
		End If

		' FindNextOperation must succeed before the line is built; the object it fills is replaced
		' by GetGSOperationFrom below.
		If Not GGlobal.MyGSale.FindNextOperation(SOperation) Then
			Return New ValidationView(False, GetExceptionString())
		End If

		' An operation without a main id starts a new group, so earlier mappings are discarded.
		' Example: a main line sent with id tmp-1 gets InternalRef 1500. Its child then arrives
		' with MainProductOperationId tmp-1 and is rewritten to 1500 before it is built.
		If String.IsNullOrEmpty(productOperation.MainProductOperationId) Then
			_updatedIds.Clear()
		Else
			If _updatedIds.ContainsKey(productOperation.MainProductOperationId) Then
				productOperation.MainProductOperationId = _updatedIds(productOperation.MainProductOperationId)
			Else
				'If it is not a temp guid, it can be a long value
				Dim value As Double
				' A main id that is neither mapped nor numeric cannot refer to a stored line and
				' is rejected with MainOperationIsUnknown.
				If Not Double.TryParse(productOperation.MainProductOperationId, value) Then
					Return New ValidationView(False, FindMessage(LocalizationEnum.MainOperationIsUnknown))
				End If
			End If
		End If

		SOperation = GetGSOperationFrom(login, shift, transaction, productOperation)

		Dim virtualOperation As Boolean = GGlobal.MyGSale.IsVoucherOperation(SOperation.OperationType)
		' The client id is kept so the failure paths below can restore it, and it becomes the key
		' for later children.
		Dim strRef As String = productOperation.Id
		productOperation.Id = SOperation.InternalRef.ToString()
		productOperation.StringRepresentation = GGlobal.MyGData.GetLabel(SOperation)
		_updatedIds(strRef) = productOperation.Id

		' A main operation resets the running product amount. A link operation whose main line is
		' itself a link is re-attached to that line's main line. Example: link C on link B on main
		' A ends with the MainInternalRef of A.
		If GGlobal.MyGSale.IsMainOperation(SOperation.OperationType) Then
			_displayMessage = SOperation.TicketLabel.Value
			_productsAmount = 0
		Else
			If GGlobal.MyGSale.IsLinkOperation(SOperation.OperationType) Then
				Dim saleOperation As GSOperation = New GSOperation()
				If GGlobal.MyGSale.FindSOperation(SOperation.MainInternalRef, saleOperation) Then
					If GGlobal.MyGSale.IsLinkOperation(saleOperation.OperationType) Then
						If GGlobal.MyGSale.FindSOperation(saleOperation.MainInternalRef, saleOperation) Then
							SOperation.MainInternalRef = saleOperation.InternalRef
						End If
					End If
				End If
			End If
		End If
		_productsAmount += SOperation.Amount.Value

		' Both counters start at -2, the value that CancelProductOperation and the cancel
		' validation compare against.
		SOperation.NumberOfPrinted = -2
		SOperation.NumberOfDuplicate = -2

		' A sale onto a B2C card flagged unpaid clears that flag and saves the badge record at
		' once with Update(True).
		Dim saleBadgeHisto As GGCLient.GBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(productOperation.DataCarrierId))
		If saleBadgeHisto IsNot Nothing AndAlso saleBadgeHisto.UnpaidCard.Value Then
			'Vente sur carte B2C Unpaid: Le Unpaid doit etre considérée comme une sortie de caisse
			'Et donc reinitialisé 
			saleBadgeHisto.UnpaidCard.Value = False
			saleBadgeHisto.Update(True)
		End If

		'_dataCarrierId rempli par DataCarrierService depuis l'interface
		'Ici l'init pour annulation automatique
		Dim milesBadgeHisto As GGCLient.GBadgeHisto = Nothing
		' For cancellation by card, the miles badge comes from the last read loyalty card number,
		' or else from the card held in memory. Other operations use the transaction's data
		' carrier id.
		If productOperation.SourceId = "CancellationByCard" Then
			'L'annulation B2C automatique se fait depuis le gogo ou depuis la carte
			If Not String.IsNullOrEmpty(AccessControl.GDataCarrierService.MyInstance._readLoyaltyCard) Then
				'L'annulation B2C automatique se fait depuis le gogo
				milesBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(AccessControl.GDataCarrierService.MyInstance._readLoyaltyCard))
			ElseIf GGlobal.MyGCard.MLoyaltyCard.Card IsNot Nothing AndAlso DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber IsNot Nothing AndAlso Not String.IsNullOrEmpty(DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber) Then
				'L'annulation B2C automatique se fait depuis la carte
				milesBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber))
			End If
		Else
			milesBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(transaction.DataCarrierId))
		End If

		If milesBadgeHisto IsNot Nothing AndAlso milesBadgeHisto.UnpaidCard.Value Then
			'on réinitialise le Unpaid apres le tarif si la transaction contient un achat
			milesBadgeHisto.UnpaidCard.Value = False
			milesBadgeHisto.Update(True)
		End If

		' The line is tagged with the badge's client, and the B2C customer's label is appended to
		' the line label, unless a client code is already set.
		If milesBadgeHisto IsNot Nothing Then
			If String.IsNullOrEmpty(SOperation.ClientCode.Value) Then
				SOperation.ClientCode.Value = milesBadgeHisto.Client_Code.Value
				SOperation.ClientCompanyCode.Value = milesBadgeHisto.CompanyCode.Value
				Dim cashDeskB2CCustomer As B2CCustomerView = Skidata.CashDeskServices.B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, GGBasic.FormatId(milesBadgeHisto.CompanyCode, milesBadgeHisto.Client_Code))
				SOperation.Label.Value &= " - " & GGlobal.MyGData.GetLabel(cashDeskB2CCustomer)
			End If
		End If

		' On insert failure the client id is put back, so the caller's view keeps the id it sent.
		If Not SOperation.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
			productOperation.Id = strRef

			Return New ValidationView(False, GetExceptionString())
		End If

		'gestion des erreurs d'autocancellation
		If productOperation.Type = ProductOperationTypeEnum.Cancellation AndAlso productOperation.SourceId Is Nothing Then
			Dim sSError As New GSError
			sSError.ErrorCode = 88
			sSError.Label.Value = GGlobal.MyGDevice.GetStatus(GDevice.GDeclaration.ERequestStatus.rqSsusp)
			sSError.ErrorInternalRef = 0
			sSError.ErrorDate.Value = Now()
			sSError.Source = GSale.GSError.SErrorSource.ssrSale
			SOperation.AddNewSError(sSError, False)

		End If

		' Extra rights for B2C card sales
		Dim CardAttributeResult As ValidationView = AddB2CCardAdditionalAttributes(login, SOperation, saleBadgeHisto, milesBadgeHisto, productOperation.SourceId = "DebitMiles")
		If CardAttributeResult IsNot Nothing AndAlso Not CardAttributeResult.Value Then
			productOperation.Id = strRef
			Return CardAttributeResult
		End If

		' --- Contingent--
		If GCashDeskService.StockFeature.StockHelper.IsContingentEnabled AndAlso CInt(GetTransactionOrderMode(transaction)) = 0 Then
			GCashDeskService.StockFeature.StockHelper.FillContingentList(login, transaction, productOperation)
			If GCashDeskService.StockFeature.StockHelper.ContingentList.Count > 0 AndAlso Not GCashDeskService.StockFeature.StockHelper.DoesContingentWorkWithPerformance() Then
				Dim ctgt As GStock.GContingent = GCashDeskService.StockFeature.StockHelper.getcontingent(productOperation.ValidityStartDate)
				If ctgt IsNot Nothing Then
					Dim moveDate As DateTime
					If GCashDeskService.StockFeature.StockHelper.GetFlowDate(ctgt, productOperation.ValidityStartDate, moveDate) Then
						' Sales book plus the quantity, cancellations minus it. Example: selling 3
						' when GetFree reports 2 fails with ContingentOverun followed by the quota
						' label in parentheses. Cancelling 3 books a flow of -3.
						Dim qtt As Integer = CShort(IIf(GGlobal.MyGSale.IsCancelOperation(SOperation.OperationType), -1, 1)) * productOperation.Quantity
						If qtt <= ctgt.GetFree(moveDate) Then
							Dim changeUser As GBasic.GCodeAndCompany = New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.UserCode.Value, login.CompanyId)
							Dim changePlace As GBasic.GCodeAndCompany = New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskCode.Value, login.CompanyId)
							Dim changeModel As GBasic.GCodeAndCompany = New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskModelCode.Value, login.CompanyId)
							ctgt.AddFlow(moveDate, qtt, changeUser, changePlace, changeModel, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
						Else
							productOperation.Id = strRef
							Return New ValidationView(False, String.Concat(FindMessage(GTransactionService.LocalizationEnum.ContingentOverun), " (" & ctgt.Label.Value & ")"))
						End If
					End If
				End If
			End If
		End If
		' --- End Contingent

		' Update of the Transaction (Amount, Currency...)
		SOperation = New GSOperation
		' The header total is recalculated from the stored lines, so it includes the insert above.
		If GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), SOperation) Then
			Dim operationAmount As Double
			Dim operationGroupAmount As Double
			Dim debit As Boolean

			GGlobal.MyGSale.CalculateAmount(Integer.Parse(transaction.Id), GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, operationAmount, operationGroupAmount, debit, True)
			SOperation.Amount.Value = operationAmount
			SOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(operationAmount)

			' The user code follows the login mode; supervisor sessions record the supervisor's id
			' rather than the login's user.
			If login.LoginMode = LoginModeEnum.CashDesk Then
				SOperation.UserCode.Value = GGBasic.GetCodeFromId(login.UserId).Value
			ElseIf login.LoginMode = LoginModeEnum.Supervisor Then
				SOperation.UserCode.Value = GGBasic.GetCodeFromId(GLoginService.MyInstance.SupervisorId).Value
			End If

			MakeTransactionLabel(login, GetGContractCustomer(transaction.B2BCustomerId), SOperation.Voucher, GetGOrderForTransactionLabel(GGBasic.FormatId(SOperation.OrderCompanyCode, SOperation.OrderCode)), Nothing, SOperation)
			' Voucher operations leave the customer display as it is.
			If Not virtualOperation Then
				ShowAmountInExternalDisplay(login, transaction, False)
			End If

			If Not SOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
				Return New ValidationView(False, GetExceptionString())
			End If
		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Removes a product line with its repeats. Ids composed as parent/child go through
	''' DeleteLinkTicketWithRepeat. An unknown id deletes nothing and returns success without
	''' touching the header.
	''' </summary>
	Public Overrides Function RemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView

		Dim Performed As Boolean = False
		Dim SOperation As New GSOperation
		Dim LineReference As Short
		Dim RepeatLineReference As Short
		' The view id is the InternalRef set in AddProductOperation, parsed back to Double.
		If GGlobal.MyGSale.FindSOperation(Double.Parse(productOperation.Id), SOperation) Then
			If Not GGBasic.IsParentChildId(productOperation.ProductId) Then

				If Not SOperation.DeleteWithRepeat(LineReference, RepeatLineReference, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
					Return New ValidationView(False, GetExceptionString())
				End If
				Performed = True

			Else

				If Not SOperation.DeleteLinkTicketWithRepeat(LineReference, RepeatLineReference, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
					Return New ValidationView(False, GetExceptionString())
				End If
				Performed = True
			End If
		End If

		' The header total and the display are refreshed only after a deletion. The voucher check
		' uses the deleted line's type, read before SOperation is replaced.
		If Performed Then

			Dim virtualOperation As Boolean = GGlobal.MyGSale.IsVoucherOperation(SOperation.OperationType)

			SOperation = New GSOperation
			If GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), SOperation) Then
				Dim operationAmount As Double
				Dim operationGroupAmount As Double
				Dim debit As Boolean

				GGlobal.MyGSale.CalculateAmount(Integer.Parse(transaction.Id), GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, operationAmount, operationGroupAmount, debit, True)
				SOperation.Amount.Value = operationAmount
				SOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(operationAmount)

				If Not SOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
					Return New ValidationView(False, GetExceptionString())
				End If

				If Not virtualOperation Then
					ShowAmountInExternalDisplay(login, transaction, False)
				End If
			End If
		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Adds a payment line, or returns Nothing if it is already in the database. After the insert
	''' it rebuilds the label on the transaction's first record and shows the remaining amount with
	''' payments counted. It then updates the shift's cash state, whose failure is returned.
	''' </summary>
	Public Overrides Function AddPaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView
		Dim PaymentOperation2 As GSOperation = Nothing

		If (GetSOperationFromDatabase(login, transaction, paymentOperation) IsNot Nothing) Then
			' opération déjà en base de données
			Return Nothing
		End If

		Dim SOperation As GSOperation = GetGSOperationFrom(login, transaction, paymentOperation)

		' The view takes the new InternalRef as id, which RemovePaymentOperation later parses
		' back.
		paymentOperation.Id = SOperation.InternalRef.ToString()
		paymentOperation.StringRepresentation = SOperation.TicketLabel.Value

		If Not SOperation.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
			Return New ValidationView(False, GetExceptionString())
		End If

		'Set cash amount label
		PaymentOperation2 = New GSOperation
		' EndFindSOperationFromTransaction is called right after the lookup, before the found
		' record is modified and saved.
		GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(SOperation.TransactionCode, False, PaymentOperation2)
		GGlobal.MyGSale.SCashState.EndFindSOperationFromTransaction()

		' Only a zero amount gets its label reformatted, using the new payment's currency.
		If (PaymentOperation2.Amount.Value = 0.0) Then
			PaymentOperation2.Amountlabel.Value = HelperModule.FormatCurrency(PaymentOperation2.Amount.Value, SOperation.CurrencyCode.Value)
		End If

		MakeTransactionLabel(login, GetGContractCustomer(transaction.B2BCustomerId), PaymentOperation2.Voucher, GetGOrderForTransactionLabel(GGBasic.FormatId(PaymentOperation2.OrderCompanyCode, PaymentOperation2.OrderCode)), Nothing, PaymentOperation2)

		PaymentOperation2.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

		ShowAmountInExternalDisplay(login, transaction, True)

		If Not GShiftService.MyInstance.UpdateSCashState(login, False, False) Then
			Return New ValidationView(False, GetExceptionString())
		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Deletes a payment line and its repeats when found, then refreshes the display and the shift
	''' state. A missing id still returns success after those refreshes.
	''' </summary>
	Public Overrides Function RemovePaymentOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, paymentOperation As PaymentOperationView) As ValidationView

		Dim SOperation As New GSOperation

		If GGlobal.MyGSale.FindSOperation(Double.Parse(paymentOperation.Id), SOperation) Then
			Dim LineReference As Short
			Dim RepeatLineReference As Short
			If Not SOperation.DeleteWithRepeat(LineReference, RepeatLineReference, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
				Return New ValidationView(False, GetExceptionString())
			End If
		End If

		ShowAmountInExternalDisplay(login, transaction, True)

		If Not GShiftService.MyInstance.UpdateSCashState(login, False, False) Then
			Return New ValidationView(False, GetExceptionString())
		End If

		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Checks run in a fixed order and the first failure is returned: null operation, zero
	''' quantity, currency, price category, ticket, sale date rule, start after end, missing price,
	''' then the B2C card right. Negative quantities pass the quantity check.
	''' </summary>
	Public Overrides Function ValidateProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView

		If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.NullOperation))
		If productOperation.Quantity = 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.QuantityIsNotValid))
		If productOperation.CurrencyId Is Nothing OrElse productOperation.CurrencyId.Length = 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.CurrencyIsNotValid))
		If productOperation.PriceCategoryId Is Nothing OrElse productOperation.PriceCategoryId.Length = 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.PriceCategoryIsNotValid))

		Dim ticket As GData.GTicket = GetTicketFrom(productOperation)
		If ticket Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductIsNotValid))

		' The ticket's rule picks the date the sale is validated against: the validity start, the
		' validity end, or the current time.
		Select Case ticket.SaleValidityRule
			Case GData.GDeclaration.ESaleValidityRule.srStart
				Dim startDate As New GBasic.GBDate(productOperation.ValidityStartDate)
				If Not ticket.ValidateSale(startDate) Then Return New ValidationView(False, FindMessage(LocalizationEnum.SaleIsNotAllowed))

			Case GData.GDeclaration.ESaleValidityRule.srEnd
				Dim EndDate As New GBasic.GBDate(productOperation.ValidityEndDate)
				If Not ticket.ValidateSale(EndDate) Then Return New ValidationView(False, FindMessage(LocalizationEnum.SaleIsNotAllowed))

			Case Else
				If Not ticket.ValidateSale(New GBasic.GBDate(DateTime.Now)) Then Return New ValidationView(False, FindMessage(LocalizationEnum.SaleIsNotAllowed))

		End Select

		If Not productOperation.NoValidityEndDate Then
			' Only the date parts are compared. A start after the end is rejected with
			' ValidityEndDateLowerThanValidityStartDate.
			If Date.Compare(productOperation.ValidityStartDate.Date, productOperation.ValidityEndDate.Date) > 0 Then
				Return New ValidationView(False, FindMessage(LocalizationEnum.ValidityEndDateLowerThanValidityStartDate))
			End If
		End If

		' Tested after the date checks, so a line with bad dates reports the date error first.
		If productOperation.NoUnitPrice Then Return New ValidationView(False, FindMessage(LocalizationEnum.NoPriceWasFound))

		' Tickets that need a B2C card ask the CRM service for the SaleOnB2CCard pad right; a
		' Nothing result counts as allowed.
		If ticket.B2CRequired.Value Then
			Dim result As ValidationView = Skidata.CRMServices.B2CCustomerServiceManager.MyInstance.GetObjectPadRight(login.GetServicesLogin(), ObjectPadFunctionEnum.SaleOnB2CCard)
			If result IsNot Nothing AndAlso Not result.Value Then
				Return result
			End If
		End If

		Return New ValidationView(True)

	End Function

	Public Overrides Function GetProductOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As ProductOperationView()

		' A missing transaction gives Nothing, not an empty array.
		If transaction Is Nothing Then Return Nothing
		Return GetProductFromTransaction(login, shift, transaction)

	End Function

	''' <summary>
	''' Reads the current cash state's lines of the transaction in OnlySOperations mode and converts
	''' each one. Views that convert to Nothing are dropped.
	''' </summary>
	Friend Function GetProductFromTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As ProductOperationView()
		Dim SOperations As New List(Of GSOperation)
		GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.OnlySOperations, SOperations)

		Dim result As New List(Of ProductOperationView)
		For Each SOperation In SOperations

			Dim productOperation As ProductOperationView = GetProductOperationViewFrom(login, SOperation)
			If productOperation IsNot Nothing Then
				result.Add(productOperation)
			End If

		Next

		Return result.ToArray()

	End Function

	''' <summary>
	''' Same as the overload above, but reads from the cash state identified by login.Id and
	''' CashStateRef rather than from the current one.
	''' </summary>
	Friend Function GetProductFromTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, CashStateRef As String) As ProductOperationView()
		Dim SOperations As New List(Of GSOperation)
		GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(New GBasic.GBString(login.Id), New GBasic.GBString(CashStateRef), Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.OnlySOperations, SOperations)

		Dim result As New List(Of ProductOperationView)
		For Each SOperation In SOperations

			Dim productOperation As ProductOperationView = GetProductOperationViewFrom(login, SOperation)
			If productOperation IsNot Nothing Then
				result.Add(productOperation)
			End If

		Next

		Return result.ToArray()

	End Function

	''' <summary>
	''' Returns the transaction's payments and sets MandatoryPayment on the first one. It is False
	''' when there is no contract customer, when the customer pays at the cash desk, or when the
	''' first payment's type is not the configured term payment. Otherwise it is True when the
	''' mandatory payments sum to the first payment's amount, for example 30 + 20 against a first
	''' payment of 50.
	''' </summary>
	Public Overrides Function GetPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView) As PaymentOperationView()

		If transaction Is Nothing Then Return Nothing
		Dim SOperations As New List(Of GSOperation)
		GGlobal.MyGSale.SCashState.FindAllPaymentOperationsFromTransaction(Integer.Parse(transaction.Id), SOperations)

		Dim result As New List(Of PaymentOperationView)
		For Each SOperation As GSOperation In SOperations
			result.Add(GetPaymentOperationViewFrom(SOperation))
		Next

		If result.Count > 0 Then
			' The customer is looked up from the first payment record's company and contract
			' customer codes.
			Dim B2bCustomer As GData.GContractCustomer = GetGContractCustomer(GGBasic.FormatId(SOperations(0).CompanyCode, SOperations(0).ContractCustomerCode))
			If B2bCustomer Is Nothing OrElse B2bCustomer.CashDeskPayment.Value OrElse GGBasic.GetParentCompanyCodeFromId(result(0).PaymentTypeId).Value <> GGlobal.MyGData.GDConfig.TermPayment_CompanyCode.Value OrElse GGBasic.GetParentCodeFromId(result(0).PaymentTypeId).Value <> GGlobal.MyGData.GDConfig.TermPayment_Code.Value Then
				result(0).MandatoryPayment = False
			Else
				Dim mandatoryPaymentOperationViews As PaymentOperationView() = GetMandatoryPaymentOperations(login, shift, transaction)
				Dim totalAmount As Decimal = 0D
				If mandatoryPaymentOperationViews IsNot Nothing AndAlso mandatoryPaymentOperationViews.Length > 0 Then
					For Each mandatoryPayment As PaymentOperationView In mandatoryPaymentOperationViews
						totalAmount += mandatoryPayment.Amount
					Next
				End If

				If totalAmount = result(0).Amount Then
					result(0).MandatoryPayment = True
				End If
			End If
		End If

		Return result.ToArray()

	End Function

	''' <summary>
	''' Returns the payments matching the attributes; without a filter or attributes the result is
	''' empty. Rows come from a DAO recordset whose InternalRef field loads each operation. The
	''' recordset is closed in Finally when the search reported a match.
	''' </summary>
	Public Overrides Function GetFilteredPaymentOperations(login As LoginView, shift As ShiftView, transaction As TransactionView, filter As FilterView, attributes() As AttributeView) As PaymentOperationView()
		If transaction Is Nothing Then Return Nothing

		Dim SOperations As New List(Of PaymentOperationView)
		Dim recordset As DAO.Recordset = Nothing
		Dim NumRecords As Integer
		Dim found As Boolean = False

		Try
			If (filter IsNot Nothing) AndAlso (attributes IsNot Nothing) Then
				found = GGlobal.MyGSale.SCashState.FindPaymentOperationFromTransaction(Integer.Parse(transaction.Id), attributes, recordset, NumRecords)
				If found Then
					Dim SOperation As New GSOperation
					Do Until recordset.EOF
						If GGlobal.MyGSale.FindSOperation(CDbl(recordset.Fields("InternalRef").Value), SOperation) Then
							SOperations.Add(GetPaymentOperationViewFrom(SOperation))
						End If
						recordset.MoveNext()
					Loop
				End If
			End If
		Finally
			If recordset IsNot Nothing Then
				If found Then
					recordset.Close()
				End If
			End If
		End Try

		Return SOperations.ToArray()
	End Function

	''' <summary>
	''' A missing header throws ApplicationException with the pending exception text rather than
	''' returning Nothing.
	''' </summary>
	Public Overrides Function GetTransaction(login As LoginView, transactionId As String) As TransactionView

		Dim sOperation As New GSOperation
		If Not GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transactionId), sOperation) Then
			Throw New ApplicationException(GetExceptionString())
		End If

		Return GetTransactionViewFrom(sOperation)

	End Function

	''' <summary>
	''' Builds the report for one transaction of the current cash state by wrapping its header in a
	''' collection for GetTransactionReportInternal.
	''' </summary>
	Public Overrides Function GetTransactionReport(login As LoginView, shift As ShiftView, transaction As TransactionView) As CrystalDecisions.CrystalReports.Engine.ReportDocument

		If transaction Is Nothing Then Return Nothing

		Dim sOperation As New GSOperation

		If Not GGlobal.MyGSale.FindSOperationTransaction(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.InternalRef, Integer.Parse(transaction.Id), sOperation) Then
			Throw New ApplicationException(GetExceptionString())
		End If

		Dim saleOperations As GCollectionGSOperation = New GCollectionGSOperation()
		saleOperations.Add(sOperation, Nothing, Nothing, Nothing)
		Return GetTransactionReportInternal(login, saleOperations)

	End Function

	''' <summary>
	''' Fills a fresh log-file report from one or more transaction headers, after closing and
	''' disposing the previous report and data sets. For each header, shift info is added once per
	''' company and cash state. Each line of that transaction then adds a row, a validity label, its
	''' client (once per client code), its error records and its sale and payment attributes. Price
	''' categories of the login company are added per header; the colon formulas and parameters are
	''' set after the loop.
	''' </summary>
	Friend Function GetTransactionReportInternal(login As LoginView, saleOperations As GCollectionGSOperation) As ReportDocument

		If (_transactionReport IsNot Nothing) Then
			_transactionReport.Close()
			_transactionReport.Dispose()
		End If

		If _transactionDataSet IsNot Nothing Then
			_transactionDataSet.Dispose()
		End If

		_transactionDataSet = New LogFileDataSet
		_transactionReport = New LogFileReport

		_transactionReport.SetDataSource(_transactionDataSet)

		If _transactionAdditionalDataSet IsNot Nothing Then
			_transactionAdditionalDataSet.Dispose()
		End If

		_transactionAdditionalDataSet = New CashDeskDataSet
		' Both attribute subreports share one data set.
		_transactionReport.Subreports("ProductAttribute").SetDataSource(_transactionAdditionalDataSet)
		_transactionReport.Subreports("PaymentAttribute").SetDataSource(_transactionAdditionalDataSet)

		Dim script As String = String.Empty
		' script is filled here and then passed to AddShiftInfoToLogFileDataSet for each new cash
		' state.
		InitializeReport(login, "SkiData.Resources.Objects.Shift-History", FindMessage(LocalizationEnum.TransactionReportTitle), _transactionReport, _transactionDataSet, script, True)
		ViewIdentificationLabels(_transactionReport)
		DirectCast(_transactionReport.ReportDefinition.ReportObjects("TransactionNumber"), TextObject).Text = FindMessage(LocalizationEnum.TransactionNumber)
		ViewLogFileColumns(_transactionReport)

		Dim currenciesAlreadyAdded As New List(Of String)

		For Each SOperation As GSOperation In saleOperations

			' Keys are company plus cash state reference, so AddShiftInfoToLogFileDataSet runs
			' once per cash state.
			If Not currenciesAlreadyAdded.Contains(GGBasic.FormatId(SOperation.CompanyCode, SOperation.SCashState_InternalRef)) Then

				AddShiftInfoToLogFileDataSet(login, script, SOperation.CompanyCode, SOperation.SCashState_InternalRef, _transactionDataSet)
				currenciesAlreadyAdded.Add(GGBasic.FormatId(SOperation.CompanyCode, SOperation.SCashState_InternalRef))
			End If

			Dim oneFactor As New GBasic.GBDouble(1)

			Dim SOperationsCollection As New List(Of GSOperation)
			Dim DisplayedClients As New Dictionary(Of String, GGCLient.GClient)

			If GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(SOperation.CompanyCode, SOperation.SCashState_InternalRef, SOperation.TransactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.OnlySOperations, SOperationsCollection) Then

				Dim Client As GGCLient.GClient

				For Each SOp As GSOperation In SOperationsCollection

					'Main Currency Operation
					If SOp.CurrencyCode.Value = GGlobal.MyGData.MainCurrency.Code.Value Then
						_transactionDataSet.SOperation.Rows.Add(New Object() {SOp.CompanyCode.Value, SOp.SCashState_InternalRef.Value, SOp.InternalRef, SOp.TransactionCode, SOp.OperationType, SOp.OperationDate.Value, SOp.StartValidityDate.Value, SOp.EndValidityDate.Value, SOp.TicketCode.Value & SOp.Usage.ToString(), GGlobal.MyGData.GetLabel(SOp), SOp.Quantity,
						SOp.LinkQuantity, SOp.TicketPrice.Value, SOp.PriceGroupCode.Value, SOp.ClientCompanyCode.Value, SOp.ClientCode.Value, SOp.NumFirstTicket, SOp.NumControlTicket, SOp.NumberOfPrinted, SOp.RealNumberOfPrinted, SOp.MainCurrencyCode.Value, SOp.Amountlabel.Value, SOp.CurrencyCode.Value, SOp.CurrencyAmount.Value,
						SOp.TicketLabel.Value, SOp.PaymentTypeCode.Value})
					Else
						_transactionDataSet.SOperation.Rows.Add(New Object() {SOp.CompanyCode.Value, SOp.SCashState_InternalRef.Value, SOp.InternalRef, SOp.TransactionCode, SOp.OperationType, SOp.OperationDate.Value, SOp.StartValidityDate.Value, SOp.EndValidityDate.Value, SOp.TicketCode.Value & SOp.Usage.ToString(), GGlobal.MyGData.GetLabel(SOp), SOp.Quantity,
						SOp.LinkQuantity, SOp.TicketPrice.Value, SOp.PriceGroupCode.Value, SOp.ClientCompanyCode.Value, SOp.ClientCode.Value, SOp.NumFirstTicket, SOp.NumControlTicket, SOp.NumberOfPrinted, SOp.RealNumberOfPrinted, SOp.MainCurrencyCode.Value, SOp.Amountlabel.Value, SOp.CurrencyCode.Value, SOp.Amount.Value,
						SOp.TicketLabel.Value, SOp.PaymentTypeCode.Value})
					End If

					'La validité est calculée indepndamment de la devise
					'On la charge une seule fois par Operation
					'les details de validité sont chargés pour chaque devise
					_transactionDataSet.SOperationValidityLabel.Rows.Add(New Object() {SOp.CompanyCode.Value, SOp.InternalRef, MakeValidityLabel(SOp)})
					'--------------------------------------------------------------------------------------

					' Ajout du client, uniquement si besoin
					Client = New GGCLient.GClient
					' DisplayedClients is created per header, so a client appears once per
					' transaction.
					If GGlobal.MyGClient.FindClient(SOp.ClientCompanyCode, SOp.ClientCode, Client) AndAlso Not DisplayedClients.ContainsKey(Client.Code.Value) Then
						DisplayedClients.Add(Client.Code.Value, Client)
						_transactionDataSet.Client.Rows.Add(New Object() {Client.CompanyCode.Value, Client.Code.Value, Client.Name.Value, Client.SurName.Value})
					End If
					'---------------------------------------------------

					Dim sErrorCollection As New List(Of GSale.GSError)
					SOp.FindAllSErrors(sErrorCollection)
					For Each SError As GSale.GSError In sErrorCollection
						_transactionDataSet.SErrors.Rows.Add(New Object() {SError.CompanyCode.Value, SError.SCashState_InternalRef.Value, SError.InternalRef, SError.ErrorDate.Value, SError.TicketNumber, SError.Source, SError.PrinterCode, SError.PrinterLabel.Value, SError.ErrorCode, GGlobal.MyGData.GetLabel(SError)})
					Next

					'Attributes

					Dim saleMoreInfoCol As New List(Of GSSaleMoreInfo)
					If SOp.FindAllSSaleMoreInfos(saleMoreInfoCol, False, Nothing, 0) Then
						Dim saleAlreadyAdded As New Dictionary(Of String, GSSaleMoreInfo)
						For Each saleAttribute As GSSaleMoreInfo In saleMoreInfoCol
							' Sale attributes are deduplicated by InternalRef within one line.
							If Not saleAlreadyAdded.ContainsKey(saleAttribute.InternalRef.ToString()) Then
								saleAlreadyAdded.Add(saleAttribute.InternalRef.ToString(), saleAttribute)
								FillSaleAttributeDataSet(login, saleAttribute, _transactionAdditionalDataSet)
							End If
						Next
					End If

					Dim PaymentInfoCol As New List(Of GSPaymentMoreInfo)
					If SOp.FindAllSPaymentMoreInfos(PaymentInfoCol, Nothing) Then

						For Each PaymentInfo As GSPaymentMoreInfo In PaymentInfoCol

							Dim PaymentAttribute As New Dictionary(Of String, GSPaymentMoreInfo)

							If Not PaymentAttribute.ContainsKey(PaymentInfo.InternalRef.ToString()) Then
								PaymentAttribute.Add(PaymentInfo.InternalRef.ToString(), PaymentInfo)
								FillPaymentAttributeDataSet(login, PaymentInfo, _transactionAdditionalDataSet)
							End If
						Next
					End If
				Next
			End If
			'------Price Categories

			Dim PriceCategoryCol As New List(Of GData.GPriceGroup)
			If GGlobal.MyGData.FindAllPriceGroup(New GBasic.GBString(login.CompanyId), PriceCategoryCol) Then
				For Each PriceCategory As GData.GPriceGroup In PriceCategoryCol
					_transactionDataSet.PriceCategory.Rows.Add(New Object() {PriceCategory.CompanyCode.Value, PriceCategory.Code.Value, GGlobal.MyGData.GetLabel(PriceCategory)})
				Next
			End If
			'------------------------
		Next

		Dim tempf1 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition = _transactionReport.Subreports("ProductAttribute").DataDefinition.FormulaFields("FColon")
		' The colon text is converted with VBtoCR2 and wrapped in double quotes, so the formula
		' yields a string literal.
		tempf1.Text = """" & GGlobal.MyGBasic.VBtoCR2(LocalizedText.Colon) & """"
		Dim tempf2 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition = _transactionReport.Subreports("PaymentAttribute").DataDefinition.FormulaFields("FColon")
		tempf2.Text = """" & GGlobal.MyGBasic.VBtoCR2(LocalizedText.Colon) & """"

		_transactionReport.SetParameterValue("PUseControlTicketNumber", GGlobal.MyGData.GDConfig.UseControlTicketNumber.Value)
		_transactionReport.SetParameterValue("PTransactionView", True)

		' The third argument names the subreport that receives these parameters.
		_transactionReport.SetParameterValue("PPrinterLabel", MyInstance.FindMessage(LocalizationEnum.PPrinterLabel), "PrintingError")
		_transactionReport.SetParameterValue("PUserLabel", MyInstance.FindMessage(LocalizationEnum.PUserLabel), "PrintingError")

		Return _transactionReport
	End Function


	''' <summary>
	''' GetRight decides first. With the right, ModifyComponent for an order-entry B2B customer is
	''' refused when the last record is a sale in this transaction whose absolute voucher total
	''' exceeds its absolute amount, for example a voucher of 120 against sales of 100. Without the
	''' right, Discount is allowed only for a miles-card transaction. Other functions fail with the
	''' pending exception text. GetRight has no case for Discount, so Discount reaches the miles
	''' check.
	''' </summary>
	Public Overrides Function GetTransactionRight(login As LoginView, shift As ShiftView, transaction As TransactionView, [function] As TransactionFunctionEnum) As ValidationView
		If GetRight(login, [function]) Then
			' Contrôle VSE
			' Blocage Vente avant editer Bon de commande
			If ([function] = TransactionFunctionEnum.ModifyComponent) AndAlso (transaction IsNot Nothing) Then
				Dim b2bCustomer As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)
				If (b2bCustomer IsNot Nothing) AndAlso (b2bCustomer.OrderEntry.Value = True) Then
					Dim lastSOp As GSOperation = New GSOperation()
					Dim found As Boolean = GGlobal.MyGSale.FindLastOperation(lastSOp)

					If found AndAlso (lastSOp.TransactionCode.ToString() = transaction.Id) Then
						' Get SOperation amount
						If (GGlobal.MyGSale.IsSaleOperation(lastSOp.OperationType)) Then
							Dim SOperationAmount As Double
							Dim SOperationGroupAmount As Double
							Dim Debit As Boolean
							GGlobal.MyGSale.CalculateAmount(lastSOp.TransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, SOperationAmount, SOperationGroupAmount, Debit, True)

							' Get Voucher amount 
							Dim VoucherNumber As Double = 0.0
							Dim Voucher As Double = 0.0
							GGlobal.MyGSale.CalculateVoucher(lastSOp.TransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, VoucherNumber, Voucher)

							If System.Math.Abs(VoucherNumber) > System.Math.Abs(SOperationAmount) Then
								Return New ValidationView(False, MyInstance.FindMessage(LocalizationEnum.ErrSaleAmountNotGreaterThanOrderVoucherAmount))
							End If
						End If
					End If
				End If
			End If
			' Fin contrôle VSE

			' Bug #231 : On n'autorise la remise que si le tournoi utilise les carte mile
			Return New ValidationView(True)
		ElseIf ([function] = TransactionFunctionEnum.Discount) Then
			If GCashDeskService.DataCarrierFeature.GDataCarrierService.MyInstance.IsCurrentMilesTransaction(transaction) Then
				Return New ValidationView(True)
			Else
				Return New ValidationView(False, MyInstance.FindMessage(LocalizationEnum.DiscountWithoutMilesCard))
			End If
		Else
			Return New ValidationView(False, GetExceptionString())
		End If
	End Function

	''' <summary>
	''' Cancels one product line by generating new records through CancelSaleOperation and returns
	''' views of the generated product lines. It returns Nothing when the line, the next position or
	''' the generated records are missing. Mode flags choose the cancel mode: Financial alone
	''' replaces only the cancellation for a printed, non-voucher line; Issuing alone adds only an
	''' error; other combinations replace both.
	''' </summary>
	Public Overrides Function CancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ProductOperationView()

		Dim SOperation As New GSOperation
		If Not GGlobal.MyGSale.FindSOperation(productOperation.Id, SOperation) Then
			Return Nothing
		End If

		Dim CurrentSOperation As New GSOperation
		If Not GGlobal.MyGSale.FindNextOperation(CurrentSOperation) Then
			Return Nothing
		End If

		Dim cancelMode As GSale.GDeclaration.CancelSOperationModeEnum = GSale.GDeclaration.CancelSOperationModeEnum.ReplaceBothOriginalAndCancellation
		If ((mode And ProductCancellationModeEnum.Issuing) = 0) AndAlso ((mode And ProductCancellationModeEnum.Financial) <> 0) Then
			If SOperation.NumberOfPrinted <> -2 AndAlso Not GGlobal.MyGSale.IsVoucherOperation(SOperation.OperationType) Then
				cancelMode = GSale.GDeclaration.CancelSOperationModeEnum.ReplaceOnlyCancellation
			End If
		ElseIf ((mode And ProductCancellationModeEnum.Issuing) <> 0) AndAlso ((mode And ProductCancellationModeEnum.Financial) = 0) Then
			cancelMode = GSale.GDeclaration.CancelSOperationModeEnum.AddOnlyError
		End If

		' An issuing-only cancel is skipped when issuing errors were already cancelled or when the
		' cash desk runs without issuing.
		If ((cancelMode = GSale.GDeclaration.CancelSOperationModeEnum.AddOnlyError) AndAlso SOperation.IssuingErrorsAlreadyCancelled.Value) Then
			'Annulation déjà faite, inutile de recommencer
			Return Nothing
		End If

		If (cancelMode = GSale.GDeclaration.CancelSOperationModeEnum.AddOnlyError) AndAlso Not GGCashDeskService.MyInstance.WithIssuing Then
			' l'imprimante n'est pas active donc on ne fait pas d'annulation automatique
			Return Nothing
		End If

		' Options are combined with Or: CopyNumFirstTicket for printed non-voucher lines,
		' ComputeNewNumFirst when ReplaceAllTickets is requested, and CopyCashDeskValidityDate
		' outside cash-desk login mode.
		Dim options As GSale.GDeclaration.CancelSOperationOptionsEnum = GSale.GDeclaration.CancelSOperationOptionsEnum.NoOptions
		If SOperation.NumberOfPrinted <> -2 AndAlso Not GGlobal.MyGSale.IsVoucherOperation(SOperation.OperationType) Then
			' In case of simple logicalDelete, keep numfirstTicket to print the already printed tickets
			options = options Or GSale.GDeclaration.CancelSOperationOptionsEnum.CopyNumFirstTicket
		End If
		If (mode And ProductCancellationModeEnum.ReplaceAllTickets) <> 0 Then options = options Or GSale.GDeclaration.CancelSOperationOptionsEnum.ComputeNewNumFirst
		If (login.LoginMode <> LoginModeEnum.CashDesk) Then options = options Or GSale.GDeclaration.CancelSOperationOptionsEnum.CopyCashDeskValidityDate

		Dim generatedSOperations() As GSOperation = Nothing
		' The generated records are placed in the transaction of the next position, not in the one
		' of the original line.
		If Not GGlobal.MyGSale.CancelSaleOperation(SOperation, CurrentSOperation.InternalRef, CurrentSOperation.TransactionCode, cancelMode, options, generatedSOperations) Then
			Return Nothing
		End If
		If generatedSOperations Is Nothing OrElse generatedSOperations.Length = 0 Then
			Return Nothing
		End If

		'gestion des erreurs d'autocancellation
		If (login.LoginMode <> LoginModeEnum.CashDesk) AndAlso (mode And ProductCancellationModeEnum.Issuing) = 0 AndAlso productOperation.SourceId Is Nothing Then
			For Each opr As GSOperation In generatedSOperations
				Dim sSError As New GSError
				sSError.ErrorCode = 89
				sSError.Label.Value = GGlobal.MyGDevice.GetStatus(GDevice.GDeclaration.ERequestStatus.rqAcc)
				sSError.ErrorInternalRef = 0
				sSError.ErrorDate.Value = Now()
				sSError.Source = GSale.GSError.SErrorSource.ssrSale
				opr.AddNewSError(sSError, False)
			Next
		End If

		Return FinishCancellation(login, Integer.Parse(transaction.Id), generatedSOperations)

	End Function

	''' <summary>
	''' Turns generated records into views tagged CancellationByAutomation, skipping Feedback and
	''' Info records. It attaches miles-card attributes when the transaction is a miles transaction,
	''' then rewrites the header with the recalculated total, the first record's customer and
	''' voucher, the user and a new label. It returns Nothing when no product view remains, and it
	''' reads element 0, so soperations must not be empty.
	''' </summary>
	Friend Shared Function FinishCancellation(login As LoginView, CurrentTransactionCode As Integer, soperations As GSOperation()) As ProductOperationView()

		' Prepare Result
		Dim SOperation As GSOperation = soperations(0)
		' Sized for every record; the filled views are then copied into an array of the real
		' length. Example: 3 generated records including one Info record give a 2-element result.
		Dim results As ProductOperationView() = New ProductOperationView(soperations.Length - 1) {}

		Dim transaction As TransactionView = TransactionServiceManager.MyInstance.GetTransaction(login, Str(CurrentTransactionCode))
		Dim flMiles As GGCLient.GBadgeHisto = Nothing
		' The transaction is reloaded by its code through the manager to test whether it is a
		' miles transaction.
		If transaction IsNot Nothing AndAlso DataCarrierFeature.GDataCarrierService.MyInstance.IsCurrentMilesTransaction(transaction) Then
			flMiles = GetGBadgeHistoFromSerialNumber(New GBasic.GBString(login.CompanyId), New GBasic.GBString(transaction.DataCarrierId))
		End If

		Dim realNbLines As Integer = 0
		For i As Integer = 0 To soperations.Length - 1

			'we don't send information for error and info operation
			If Not (soperations(i).OperationType = GSale.GDeclaration.EOperation.Feedback _
			 OrElse soperations(i).OperationType = GSale.GDeclaration.EOperation.Info) Then

				results(realNbLines) = GetProductOperationViewFrom(login, soperations(i))
				results(realNbLines).SourceId = "CancellationByAutomation"
				realNbLines += 1

				If flMiles IsNot Nothing Then
					AddB2CCardAdditionalAttributes(login, soperations(i), Nothing, flMiles, False)
				End If

			End If
		Next

		' With realNbLines at 0 this declares an empty array, which is then replaced by Nothing.
		Dim ProductView(realNbLines - 1) As ProductOperationView
		If (realNbLines = 0) Then
			ProductView = Nothing
		Else
			Array.Copy(results, ProductView, realNbLines)
		End If

		' Customer and voucher for the header come from the first generated record.
		Dim B2bCustomer As GData.GContractCustomer = GetGContractCustomer(GGBasic.FormatId(SOperation.CompanyCode, SOperation.ContractCustomerCode))

		' Update Transaction
		Dim operationAmount As Double
		Dim operationGroupAmount As Double
		Dim debit As Boolean
		GGlobal.MyGSale.CalculateAmount(CurrentTransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, operationAmount, operationGroupAmount, debit, True)

		Dim SOperation2 As New GSOperation
		If GGlobal.MyGSale.FindSOperationTransaction(CurrentTransactionCode, SOperation2) Then

			If login.LoginMode = LoginModeEnum.CashDesk Then
				SOperation2.UserCode.Value = GGBasic.GetCodeFromId(login.UserId).Value
			ElseIf login.LoginMode = LoginModeEnum.Supervisor Then
				SOperation2.UserCode.Value = GGBasic.GetCodeFromId(GLoginService.MyInstance.SupervisorId).Value
			End If
			SOperation2.OperationDate.Value = DateAndTime.Now
			SOperation2.ContractCustomerCode.Value = SOperation.ContractCustomerCode.Value
			SOperation2.Voucher.Value = SOperation.Voucher.Value
			SOperation2.Amount.Value = operationAmount
			SOperation2.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(SOperation2.Amount.Value)

			MakeTransactionLabel(login, B2bCustomer, SOperation2.Voucher, GetGOrderForTransactionLabel(GGBasic.FormatId(SOperation2.OrderCompanyCode, SOperation2.OrderCode)), Nothing, SOperation2)

			SOperation2.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

		End If

		Return ProductView

	End Function

	''' <summary>
	''' Checks run in this order: the view is present, the line is found, and it is in the same
	''' transaction as the last record. Then it must not be a deposit line, and its quantity must be
	''' positive unless in cash-desk mode. Next come the issuing status of the line and of its link
	''' tickets, and the bundle link rules for child ids. Last, a voucher cannot be removed when the
	''' last record is a sale.
	''' </summary>
	Public Overrides Function ValidateRemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ValidationView

		If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationCannotBeRemoved))

		Dim SOperation As New GSOperation
		If Not GGlobal.MyGSale.FindSOperation(productOperation.Id, SOperation) Then Return New ValidationView(False, GetExceptionString())

		Dim LastSOperation As New GSOperation
		If Not GGlobal.MyGSale.FindLastOperation(LastSOperation) Then Return New ValidationView(False, GetExceptionString())

		If LastSOperation.TransactionCode <> SOperation.TransactionCode Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationCannotBeRemoved))

		If SOperation.CautionInternalRef <> 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.DepositProductOperationCannotBeRemoved))


		' If quantity is 0 or negative, LogicalDeletion is not authorized
		If productOperation.Quantity <= 0 AndAlso (login Is Nothing OrElse login.LoginMode <> LoginModeEnum.CashDesk) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationCannotBeRemoved))


		Dim productIssuingStatusView As ProductOperationIssuingStatusView = IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(login, shift, transaction, productOperation)
		' Any status other than NotNeeded blocks removal, including states where issuing has
		' already happened.
		If productIssuingStatusView IsNot Nothing AndAlso (productIssuingStatusView.Status <> IssuingStatusEnum.NotNeeded) Then Return New ValidationView(False, FindMessage(LocalizationEnum.IssuingProductCannotBeRemoved))

		' Check Issuing if release not totally done for all LinkTicket
		If Not GGBasic.IsParentChildId(productOperation.ProductId) Then

			Dim linkTicket As New List(Of GSOperation)
			If SOperation.FindAllSOperationsLinkTicket(linkTicket, False) Then

				If linkTicket IsNot Nothing AndAlso linkTicket.Count > 0 Then
					For Each item As GSOperation In linkTicket

						Dim itemView As ProductOperationView = GetProductOperationViewFrom(login, item)

						productIssuingStatusView = IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(login, shift, transaction, itemView)

						If productIssuingStatusView IsNot Nothing AndAlso (productIssuingStatusView.Status <> IssuingStatusEnum.NotNeeded) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationCannotBeRemoved))
					Next
				End If

			End If
		End If

		' Check if bundlled ticket can be removed

		If GGBasic.IsParentChildId(productOperation.ProductId) Then
			Dim allowRemove As GData.GDeclaration.ELinkTicketType = GData.GDeclaration.ELinkTicketType.[Nothing]
			Dim quantityMin As Short
			Dim mandatory As Boolean
			Dim cascaded As Boolean
			Dim Keepproduct As Boolean
			Dim removeDate As Boolean
			' A child line may be removed only when its link is found, allows removal and is not
			' cascaded.
			If Not GetAdditionalProductLinks(productOperation, quantityMin, mandatory, allowRemove, cascaded, Keepproduct, removeDate) OrElse allowRemove = GData.GDeclaration.ELinkTicketType.[Nothing] OrElse cascaded Then
				Return New ValidationView(False, FindMessage(LocalizationEnum.AdditionalProductCannotBeRemoved))
			End If
		End If


		If GGlobal.MyGSale.IsVoucherOperation(SOperation.OperationType) AndAlso GGlobal.MyGSale.IsSaleOperation(LastSOperation.OperationType) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrOrderVoucherProductOperationCannotBeRemoved))
		Return New ValidationView(True)

	End Function

	''' <summary>
	''' Public entry point; passing False keeps the order-voucher rule for empty transactions
	''' active.
	''' </summary>
	Public Overrides Function ValidateCancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ValidationView
		Return ValidateCancelProductOperationForTransaction(login, shift, transaction, productOperation, mode, False)
	End Function

	''' <summary>
	''' Validation for cancelling one line; checks run in the order written and the first failure is
	''' returned. forTransactionCancelation True skips the rule that refuses cancelling a sale on an
	''' empty transaction when the B2B customer must use order vouchers.
	''' </summary>
	Friend Function ValidateCancelProductOperationForTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum, forTransactionCancelation As Boolean) As ValidationView

		If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationCannotBeCancelled))
		If productOperation.Type = ProductOperationTypeEnum.Cancellation Then Return New ValidationView(False, FindMessage(LocalizationEnum.CancellationsCannotBeCancelled))

		Dim referedOperation As New GSOperation
		If Not GGlobal.MyGSale.FindSOperation(productOperation.Id, referedOperation) Then Return New ValidationView(False, GetExceptionString())
		If referedOperation.CautionInternalRef <> 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.DepositProductOperationCannotBeCancelled))

		' If quantity is 0 or negative, total cancelled is not authorized
		If productOperation.Quantity <= 0 AndAlso (login Is Nothing OrElse login.LoginMode <> LoginModeEnum.CashDesk) Then Return New ValidationView(False, FindMessage(LocalizationEnum.NegativeProductOperationCannotBeCancelled))

		' Check if not already logically cancelled
		If (mode And ProductCancellationModeEnum.Financial) <> 0 AndAlso referedOperation.NumberOfPrinted <> -2 AndAlso referedOperation.RealNumberOfPrinted = 0 AndAlso referedOperation.IssuingErrorsAlreadyCancelled.Value Then
			Return New ValidationView(False, FindMessage(LocalizationEnum.ProductOperationAlreadyCancelledByIssuingErrors))
		ElseIf (mode And ProductCancellationModeEnum.Issuing) <> 0 AndAlso referedOperation.IssuingErrorsAlreadyCancelled.Value Then
			Return New ValidationView(False, FindMessage(LocalizationEnum.IssuingErrorsAlreadyCancelled))
		End If

		' Not to Recheck if ProductCancellationModeEnum.Issuing - MSE -
		If (mode And ProductCancellationModeEnum.Issuing) = 0 OrElse (mode And ProductCancellationModeEnum.Financial) <> 0 Then

			Dim validation As ValidationView = GetTransactionRight(login, shift, transaction, TransactionFunctionEnum.Cancel)
			If validation IsNot Nothing AndAlso Not validation.Value Then Return validation

			validation = ValidateCancelDate(login, referedOperation.OperationDate.Value)
			If validation IsNot Nothing AndAlso Not validation.Value Then Return validation

		End If

		' Check if bundlled ticket can be removed
		If (mode <> ProductCancellationModeEnum.Issuing) AndAlso GGBasic.IsParentChildId(productOperation.ProductId) Then
			Dim allowCancel As GData.GDeclaration.ELinkTicketType = GData.GDeclaration.ELinkTicketType.[Nothing]
			Dim quantityMin As Short
			Dim mandatory As Boolean
			Dim cascaded As Boolean
			Dim KeepProduct As Boolean
			Dim removeDate As Boolean
			If Not GetAdditionalProductLinks(productOperation, quantityMin, mandatory, allowCancel, cascaded, KeepProduct, removeDate) OrElse allowCancel = GData.GDeclaration.ELinkTicketType.[Nothing] OrElse cascaded Then Return New ValidationView(False, FindMessage(LocalizationEnum.AdditionalProductCannotBeCancelled))
		End If

		' Check if order voucher is needed
		Dim lastOperation As New GSOperation
		If Not GGlobal.MyGSale.FindLastOperation(lastOperation) Then Return New ValidationView(False, GetExceptionString())

		' When lines already follow the header, the cancelled line must share their B2B customer
		' and voucher.
		If (lastOperation.OperationType <> GSale.GDeclaration.EOperation.Transaction) Then
			If lastOperation.ContractCustomerCode.Value <> referedOperation.ContractCustomerCode.Value Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidateCancelB2BCustomer))
			If lastOperation.Voucher.Value <> referedOperation.Voucher.Value Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidateCancelVoucher))
		End If
		Dim B2bCustomerNeedsOrderVoucher As Boolean = False
		' A line sold to a B2B customer re-validates that customer and reads whether order
		' vouchers are required.
		If Not String.IsNullOrEmpty(referedOperation.ContractCustomerCode.Value) Then
			' Check de la possibilité de faire de la vente sur le client
			Dim b2bCustomer_cash As B2BCustomerView = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GGBasic.FormatId(referedOperation.CompanyCode, referedOperation.ContractCustomerCode))
			If b2bCustomer_cash Is Nothing Then Return New ValidationView(False, GetExceptionString())

			Dim validation As ValidationView = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(login, shift, transaction, Nothing, b2bCustomer_cash)
			If validation IsNot Nothing AndAlso validation.Value = False Then Return validation

			B2bCustomerNeedsOrderVoucher = b2bCustomer_cash.MustUseOrderVoucher
		End If

		' Vouchers can be cancelled on an empty transaction or next to voucher lines only. Sales
		' of an order-voucher customer cannot be cancelled on an empty transaction unless the
		' whole transaction is being cancelled.
		If GGlobal.MyGSale.IsVoucherOperation(referedOperation.OperationType) Then
			If lastOperation.OperationType <> GSale.GDeclaration.EOperation.Transaction AndAlso Not GGlobal.MyGSale.IsVoucherOperation(lastOperation.OperationType) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrOrderVoucherProductOperationCannotBeCancelled))
		ElseIf GGlobal.MyGSale.IsSaleOperation(referedOperation.OperationType) Then
			If (B2bCustomerNeedsOrderVoucher = True) AndAlso (Not forTransactionCancelation) AndAlso (lastOperation.OperationType = GSale.GDeclaration.EOperation.Transaction) Then
				' New Vse - Order Voucher enabled - Cancel on empty Transaction - Product must be only OrderVoucher...
				If B2bCustomerNeedsOrderVoucher = True Then
					Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCancelNotOrderVoucherOnEmptyTransaction))
				End If
			End If
		End If

		' Check if it is possible to cancel miles
		Dim errMsg As String = String.Empty
		' The failure message is the generic ErrCancelLoyaltyError text.
		If Not ValidateMilesCancelation(login, shift, referedOperation, errMsg) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrCancelLoyaltyError))

		Return New ValidationView(True)

	End Function

#End Region

#Region "Invoice manager feature"

	''' <summary>
	''' Holds one invoice request: login, shift and transaction fixed at construction, plus the
	''' attributes, report and mode set by the chosen asynchronous method. The service creates a new
	''' builder per request, so these mutable fields are not shared between requests.
	''' </summary>
	Private Class InvoiceDocumentBuilder

		Private Enum ProductionMode
			Print
			SendByEMail
			[Export]
		End Enum

		Private ReadOnly Login As LoginView
		Private ReadOnly Shift As ShiftView
		Private ReadOnly Transaction As TransactionView

		Private Attributes As AttributeView()
		Private InvoiceReport As InvoiceReportView
		Private ReportDocument As ReportDocument
		Private InvoiceProductionMode As ProductionMode
		Private IsSpecialPrinterNeeded As Boolean
		Private EmailAddressTo As String
		Private Order As GGCLient.GOrder

		Public Sub New(currentLogin As LoginView, currentShift As ShiftView, currentTransaction As TransactionView)
			Me.Login = currentLogin
			Me.Shift = currentShift
			Me.Transaction = currentTransaction
			' Order is loaded here for the trace messages; the file name, subject and body getters
			' load it again themselves.
			If Me.Transaction IsNot Nothing Then
				If Not String.IsNullOrEmpty(Me.Transaction.OrderId) Then
					Dim eGStockOrder As GGCLient.GOrder = GetGOrder(currentTransaction.OrderId)
					If eGStockOrder IsNot Nothing Then
						Me.Order = eGStockOrder
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Renders the report on the caller's thread, then prints on a background thread. Nothing
		''' happens when the report view is missing, when no copies are requested, or when no report
		''' is built, for example with ProductionMode None.
		''' </summary>
		Public Sub PrintAsynchronously(attributeViews As AttributeView(), invoiceReportView As InvoiceReportView)
			Me.InvoiceProductionMode = ProductionMode.Print
			Me.EmailAddressTo = Nothing
			Me.Attributes = attributeViews
			Me.InvoiceReport = invoiceReportView
			If Me.InvoiceReport IsNot Nothing AndAlso invoiceReportView.CopiesQuantity > 0 Then

				Dim startDate As DateTime = DateTime.Now

				Dim specialPrinterNeeded As Boolean
				Me.ReportDocument = GetInvoiceReportPrivate(Me.Login, Me.Shift, Me.Transaction, Me.Attributes, Me.InvoiceReport, specialPrinterNeeded)
				Me.IsSpecialPrinterNeeded = specialPrinterNeeded

				If Me.ReportDocument Is Nothing Then
					Return
				End If

				Me.TraceInvoiceProcess("Build report", startDate)

				' The worker copies the caller's culture and UI culture, so formatting on it
				' matches the session, and IsBackground lets the process exit without waiting for
				' it. Its name joins method and class, giving
				' PrintAsynchronously-InvoiceDocumentBuilder.
				Dim worker As Threading.Thread = New Threading.Thread(AddressOf HandleReport)
				worker.Name = String.Format("{0}-{1}", System.Reflection.MethodBase.GetCurrentMethod().Name, Me.GetType().Name)
				worker.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
				worker.CurrentUICulture = Threading.Thread.CurrentThread.CurrentUICulture
				worker.IsBackground = True
				worker.Start()
			End If
		End Sub

		''' <summary>
		''' Same flow as PrintAsynchronously with the recipient stored for SendEMail; no copies
		''' count is required here.
		''' </summary>
		Public Sub SendEMailAsynchronously(attributeViews As AttributeView(), invoiceReportView As InvoiceReportView, emailTo As String)
			Me.InvoiceProductionMode = ProductionMode.SendByEMail
			Me.EmailAddressTo = emailTo
			Me.Attributes = attributeViews
			Me.InvoiceReport = invoiceReportView
			If Me.InvoiceReport IsNot Nothing Then

				Dim startDate As DateTime = DateTime.Now

				Dim specialPrinterNeeded As Boolean
				Me.ReportDocument = GetInvoiceReportPrivate(Me.Login, Me.Shift, Me.Transaction, Me.Attributes, Me.InvoiceReport, specialPrinterNeeded)
				Me.IsSpecialPrinterNeeded = specialPrinterNeeded

				If Me.ReportDocument Is Nothing Then
					Return
				End If

				Me.TraceInvoiceProcess("Build report", startDate)

				Dim worker As Threading.Thread = New Threading.Thread(AddressOf HandleReport)
				worker.Name = String.Format("{0}-{1}", System.Reflection.MethodBase.GetCurrentMethod().Name, Me.GetType().Name)
				worker.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
				worker.CurrentUICulture = Threading.Thread.CurrentThread.CurrentUICulture
				worker.IsBackground = True
				worker.Start()
			End If
		End Sub

		''' <summary>
		''' Same flow, ending in Export on the worker thread.
		''' </summary>
		Public Sub ExportAsynchronously(attributeViews As AttributeView(), invoiceReportView As InvoiceReportView)
			Me.InvoiceProductionMode = ProductionMode.[Export]
			Me.Attributes = attributeViews
			Me.InvoiceReport = invoiceReportView
			If Me.InvoiceReport IsNot Nothing Then

				Dim startDate As DateTime = DateTime.Now

				Dim specialPrinterNeeded As Boolean
				Me.ReportDocument = GetInvoiceReportPrivate(Me.Login, Me.Shift, Me.Transaction, Me.Attributes, Me.InvoiceReport, specialPrinterNeeded)
				Me.IsSpecialPrinterNeeded = specialPrinterNeeded

				If Me.ReportDocument Is Nothing Then
					Return
				End If

				Me.TraceInvoiceProcess("Build report", startDate)

				Dim worker As Threading.Thread = New Threading.Thread(AddressOf HandleReport)
				worker.Name = String.Format("{0}-{1}", System.Reflection.MethodBase.GetCurrentMethod().Name, Me.GetType().Name)
				worker.CurrentCulture = Threading.Thread.CurrentThread.CurrentCulture
				worker.CurrentUICulture = Threading.Thread.CurrentThread.CurrentUICulture
				worker.IsBackground = True
				worker.Start()
			End If
		End Sub

		''' <summary>
		''' Runs on the worker thread. Exceptions are traced instead of propagated, and the report
		''' is closed and disposed in Finally whatever the outcome.
		''' </summary>
		Private Sub HandleReport()
			Dim report As ReportDocument = Nothing
			Try
				report = Me.ReportDocument
				Dim startDate As DateTime = DateTime.Now
				startDate = DateTime.Now
				Select Case Me.InvoiceProductionMode
					Case ProductionMode.Print
						PrintReport(report)
						Me.TraceInvoiceProcess("Print report", startDate)
						Exit Select

					Case ProductionMode.SendByEMail
						SendEMail(report)
						Me.TraceInvoiceProcess("Send by e-mail", startDate)
						Exit Select

					Case ProductionMode.[Export]
						[Export](report)
						Me.TraceInvoiceProcess("Export report", startDate)
						Exit Select
				End Select

			Catch ex As Exception
				Me.TraceInvoiceProcessError("Error", ex)
			Finally
				CloseAndDisposeReport(report)
				Me.ReportDocument = Nothing
			End Try
		End Sub

		''' <summary>
		''' Prints CopiesQuantity copies, one PrintToPrinter call each. It uses the default printer,
		''' or for the reduced layouts the printer named by FindIWinPrinter when that name is
		''' non-empty.
		''' </summary>
		Private Sub PrintReport(report As ReportDocument)
			If report IsNot Nothing AndAlso Me.InvoiceReport IsNot Nothing AndAlso Me.InvoiceReport.CopiesQuantity > 0 Then
				Dim printer As New Drawing.Printing.PrinterSettings()
				If Me.IsSpecialPrinterNeeded Then

					Dim iWinPrinterName As String = GGlobal.MyGDevice.FindIWinPrinter()
					If iWinPrinterName.Length > 0 Then
						printer.PrinterName = iWinPrinterName
					End If

				End If

				For i As Integer = 1 To Me.InvoiceReport.CopiesQuantity
					report.PrintToPrinter(printer, New Drawing.Printing.PageSettings(), False)
				Next
			End If
		End Sub

		''' <summary>
		''' Sends the report as a PDF attachment. Nothing is sent unless subject, sender name,
		''' sender address, recipient and file name are all non-empty. The PDF goes to a unique path
		''' in the temp folder, is attached if the export produced it, and is deleted after sending;
		''' a refused send is traced with its message.
		''' </summary>
		Private Sub SendEMail(report As ReportDocument)
			Dim receiptSubject As String = GetSubject()
			Dim fromDisplayName As String = GetDisplayNameFrom()
			Dim fromMail As String = GetEMailFrom()
			Dim receiptFileName As String = GetReceiptFileName()

			If report IsNot Nothing AndAlso (Not String.IsNullOrEmpty(receiptSubject)) AndAlso (Not String.IsNullOrEmpty(fromDisplayName)) AndAlso (Not String.IsNullOrEmpty(fromMail)) AndAlso (Not String.IsNullOrEmpty(Me.EmailAddressTo)) AndAlso (Not String.IsNullOrEmpty(receiptFileName)) Then
				Try
					Dim email As EMailView = New EMailView()
					email.Body = GetBody()
					email.Subject = receiptSubject
					email.IsBodyHtml = False
					email.DisplayNameFrom = fromDisplayName
					email.AddressFrom = fromMail
					email.AddressTo = Me.EmailAddressTo
					Dim attachmentFilePath As String = GetUniqueFilePath(Path.Combine(Path.GetTempPath(), receiptFileName))
					report.ExportToDisk(ExportFormatType.PortableDocFormat, attachmentFilePath)
					If File.Exists(attachmentFilePath) Then
						email.Attachments = New String() {attachmentFilePath}
					End If
					Dim config As EMailConfigurationView = EMailServiceManager.MyInstance.GetEMailConfiguration()
					Dim sendResult As ValidationView = EMailServiceManager.MyInstance.SendEMail(config, email)
					If sendResult IsNot Nothing AndAlso Not sendResult.Value Then
						GGlobal.TraceMsg(GBasicCS.TraceLevel.tlOne, sendResult.Message)
					End If

					If email.Attachments IsNot Nothing AndAlso email.Attachments.Length > 0 Then
						'delete temp file
						DeleteFiles(email.Attachments)
					End If
				Catch ex As Exception
					GGlobal.TraceException(ex)
				End Try
			End If
		End Sub

		''' <summary>
		''' Writes the PDF to the path from GetExportFullPath; an empty path skips the export, and
		''' export errors are traced.
		''' </summary>
		Private Sub [Export](report As ReportDocument)
			Dim exportFullPath As String = GetExportFullPath()

			If report IsNot Nothing AndAlso (Not String.IsNullOrEmpty(exportFullPath)) Then
				Try
					report.ExportToDisk(ExportFormatType.PortableDocFormat, exportFullPath)

				Catch ex As Exception
					GGlobal.TraceException(ex)
				End Try
			End If
		End Sub

		''' <summary>
		''' Builds GPath\ExportedDocuments\subfolder\file name, with DeliveryNotes for transactions
		''' without an order and Quotes or Orders otherwise. The folder is created when missing, and
		''' a failure there is only traced. An order id that cannot be loaded gives an empty path,
		''' which makes Export do nothing.
		''' </summary>
		Private Function GetExportFullPath() As String
			Dim receiptFileName As String = GetReceiptFileName()
			Dim exportFolderPath As String = Path.Combine(GGlobal.MyGBasic.GPath, "ExportedDocuments")

			If String.IsNullOrEmpty(Me.Transaction.OrderId) Then
				exportFolderPath = Path.Combine(exportFolderPath, "DeliveryNotes")
			Else
				Dim exportOrder As GGCLient.GOrder = GetGOrder(Me.Transaction.OrderId)

				If exportOrder Is Nothing Then
					Return String.Empty
				End If

				If exportOrder.IsQuote.Value Then
					exportFolderPath = Path.Combine(exportFolderPath, "Quotes")
				Else
					exportFolderPath = Path.Combine(exportFolderPath, "Orders")
				End If
			End If

			Try
				If Not Directory.Exists(exportFolderPath) Then
					Directory.CreateDirectory(exportFolderPath)
				End If
			Catch ex As Exception
				GGlobal.TraceException(ex)
			End Try

			exportFolderPath = Path.Combine(exportFolderPath, receiptFileName)

			Return exportFolderPath
		End Function

		''' <summary>
		''' Returns the path unchanged when it is free; otherwise it appends -1, -2 and so on before
		''' the extension until a name is unused. For example, if Receipt.pdf is taken this gives
		''' Receipt-1.pdf, and if that exists too, Receipt-2.pdf. Empty input gives Nothing.
		''' </summary>
		Private Shared Function GetUniqueFilePath(filePath As String) As String
			If String.IsNullOrEmpty(filePath) Then
				Return Nothing
			End If

			Dim info As New FileInfo(filePath)
			If Not info.Exists Then
				Return filePath
			End If
			' File already exists: generate a unique file name like "MyDocument-1.pdf"

			Dim fileNameWithoutExtension As String = Path.GetFileNameWithoutExtension(filePath)
			Dim result As String = Nothing
			Dim index As Integer = 1
			Do
				result = Path.Combine(info.DirectoryName, String.Format("{0}-{1}{2}", fileNameWithoutExtension, index, info.Extension))
				index += 1
			Loop While File.Exists(result)

			Return result
		End Function

		''' <summary>
		''' Receipt names join the localized receipt label, the company name and the transaction
		''' date. Order names use the quote or order label, the company, the order code and the
		''' current time. The text is then cleaned of invalid file-name characters. The result is
		''' Nothing without a transaction and empty when the order cannot be loaded.
		''' </summary>
		Public Function GetReceiptFileName() As String
			If Me.Transaction Is Nothing Then
				Return Nothing
			Else
				' Null-conditional access leaves companyName as Nothing when the company or its
				' name is missing, and String.Format renders that as empty text.
				Dim companyName As String = GetGCompany(Me.Login.CompanyId)?.Name?.Value

				If String.IsNullOrEmpty(Me.Transaction.OrderId) Then
					Dim fileName As String = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.ReceiptFileName)
					Return MakeValidFileName(String.Format("{0} - {1} - {2}.pdf", fileName, companyName, Me.Transaction.TransactionDate.ToString()))
				Else
					Dim eGStockOrder As GGCLient.GOrder = GetGOrder(Me.Transaction.OrderId)
					If eGStockOrder Is Nothing Then
						Return String.Empty
					End If
					Dim fileName As String
					If eGStockOrder.IsQuote.Value Then
						fileName = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.QuoteFileName)
					Else
						fileName = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.OrderFileName)
					End If
					Return MakeValidFileName(String.Format("{0} - {1} - {2} - {3}.pdf", fileName, companyName, eGStockOrder.Code.Value, DateTime.Now.ToString()))
				End If
			End If
		End Function

		''' <summary>
		''' Same branching as GetReceiptFileName but formats a localized pattern. {0} is the
		''' company, followed by the transaction date, or by the order code and then the current
		''' time.
		''' </summary>
		Public Function GetSubject() As String
			If Me.Transaction Is Nothing Then
				Return Nothing
			Else
				Dim companyName As String = GetGCompany(Me.Login.CompanyId)?.Name?.Value

				If String.IsNullOrEmpty(Me.Transaction.OrderId) Then
					Dim subjectPattern As String = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.ReceiptEMailSubject)
					Return String.Format(subjectPattern, companyName, Me.Transaction.TransactionDate.ToString())

				Else
					Dim eGStockOrder As GGCLient.GOrder = GetGOrder(Me.Transaction.OrderId)
					If eGStockOrder Is Nothing Then
						Return String.Empty
					End If
					Dim subjectPattern As String
					If eGStockOrder.IsQuote.Value Then
						subjectPattern = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.QuoteEMailSubject)
					Else
						subjectPattern = GTransactionService.FindMessage(GTransactionService.LocalizationEnum.OrderEMailSubject)
					End If
					Return String.Format(subjectPattern, companyName, eGStockOrder.Code.Value, DateTime.Now.ToString())
				End If

			End If
		End Function

		''' <summary>
		''' Sender display name and address come from the login's company; each is Nothing when the
		''' company or that field is missing.
		''' </summary>
		Public Function GetDisplayNameFrom() As String
			Return GetGCompany(Me.Login?.CompanyId)?.Name?.Value
		End Function

		Public Function GetEMailFrom() As String
			Return GetGCompany(Me.Login.CompanyId)?.Mail?.Value
		End Function

		''' <summary>
		''' Transactions without an order use the invoice mail body; orders use the quote or order
		''' body text from the client configuration.
		''' </summary>
		Public Function GetBody() As String
			If Me.Transaction Is Nothing Then
				Return Nothing
			Else
				If String.IsNullOrEmpty(Me.Transaction.OrderId) Then
					Return LoadInvoiceEMailBody()
				Else
					Dim eGStockOrder As GGCLient.GOrder = GetGOrder(Me.Transaction.OrderId)
					If eGStockOrder Is Nothing Then
						Return Nothing
					Else
						If eGStockOrder.IsQuote.Value Then
							Return GGlobal.MyGClient.CConfig.QuoteBodyText.Value
						Else
							Return GGlobal.MyGClient.CConfig.OrderBodyText.Value
						End If
					End If
				End If
			End If
		End Function


		''' <summary>
		''' Cleanup on a best-effort basis: each step has its own empty Catch, so a failing step
		''' does not stop the next one. Subreports are cleaned first, from a main report only. Then
		''' the report is closed, its data source is detached when it has tables, and it is
		''' disposed.
		''' </summary>
		Private Shared Sub CloseAndDisposeReport(report As ReportDocument)
			If report IsNot Nothing Then

				Try
					' Close subreports
					If Not report.IsSubreport() AndAlso report.Subreports IsNot Nothing Then
						For Each subreport As ReportDocument In report.Subreports
							CloseAndDisposeReport(subreport)
						Next
					End If
				Catch
				End Try

				Try
					' Close main report
					report.Close()
				Catch
				End Try

				Try
					If report.Database.Tables.Count > 0 Then
						report.SetDataSource(Nothing)
					End If
				Catch
				End Try

				Try
					' Release report resources
					report.Dispose()
				Catch
				End Try
			End If
		End Sub

		''' <summary>
		''' Splits on invalid file-name characters, drops the empty pieces and rejoins them with
		''' underscores. For example a/b:c.pdf becomes a_b_c.pdf, and a//b becomes a_b.
		''' </summary>
		Private Shared Function MakeValidFileName(filename As String) As String
			Return String.Join("_", filename.Split(Path.GetInvalidFileNameChars(), StringSplitOptions.RemoveEmptyEntries))
		End Function

		''' <summary>
		''' Attributes are reset first so read-only files can be deleted; failures are ignored file
		''' by file.
		''' </summary>
		Private Shared Sub DeleteFiles(paths As IEnumerable(Of String))
			If paths IsNot Nothing Then
				For Each filePath As String In paths
					Try
						If File.Exists(filePath) Then
							File.SetAttributes(filePath, FileAttributes.Normal)
							File.Delete(filePath)
						End If
					Catch
					End Try
				Next
			End If
		End Sub

		''' <summary>
		''' Information trace in the form common part - step - identification - duration, with the
		''' seconds elapsed since startDate.
		''' </summary>
		Private Sub TraceInvoiceProcess(mainMessage As String, startDate As DateTime)
			Dim commonPart As String = GetInvoiceCommonTrace()
			Dim identificationData As String = GetTraceIdentificationData()
			Dim technicalData As String = String.Format("Duration: {0} s.", DateTime.Now.Subtract(startDate).TotalSeconds)
			GGlobal.TraceMsg(GBasicCS.TraceLevel.tlInformation, String.Format("{0} - {1} - {2} - {3}", commonPart, mainMessage, identificationData, technicalData))
		End Sub

		Private Sub TraceInvoiceProcessError(mainMessage As String, ex As Exception)

			Dim commonPart As String = GetInvoiceCommonTrace()
			Dim identificationData As String = GetTraceIdentificationData()
			Dim technicalData As String = String.Format("Details: {0}", ex.ToString())

			GGlobal.TraceMsg(GBasicCS.TraceLevel.tlOne, String.Format("{0} - {1} - {2} - {3}", commonPart, mainMessage, identificationData, technicalData))
		End Sub

		Private Function GetInvoiceCommonTrace() As String
			Return "Invoice process on background process"
		End Function

		''' <summary>
		''' Identification is the shift id and transaction label, or the quote or order code when an
		''' order was loaded at construction.
		''' </summary>
		Private Function GetTraceIdentificationData() As String
			If Me.Transaction Is Nothing Then
				Return String.Empty
			Else
				If Me.Order Is Nothing Then
					Return String.Format("Shift#: {0} - Transaction#: {1}", Me.Shift.Id, Me.Transaction.StringRepresentation)
				Else
					If Me.Order.IsQuote.Value Then
						Return String.Format("Quote#: {0}", Me.Order.Code.Value)
					Else
						Return String.Format("Order: {0}", Me.Order.Code.Value)
					End If
				End If
			End If
		End Function

	End Class

	''' <summary>
	''' Yields candidate recipient addresses lazily, in this order: the B2B customer, the order's
	''' client, the addressee client, then the client of each line. Each address must match the
	''' e-mail attribute type's Expression. Taking the first item stops the later lookups.
	''' Duplicates are possible; GetInvoiceEMailAttributeType removes them with Distinct.
	''' </summary>
	Private Shared Iterator Function GetEMailsFromTransaction(ByVal transaction As TransactionView, ByVal addresseeId As String) As IEnumerable(Of String)
		Dim emailAttributeType As New EMailAttributeTypeView()
		Dim eGB2BCustomer As GData.GContractCustomer
		eGB2BCustomer = GetB2BCustomerFromTransaction(transaction)
		If eGB2BCustomer IsNot Nothing AndAlso (Not String.IsNullOrEmpty(eGB2BCustomer.Mail.Value)) AndAlso emailAttributeType.Expression IsNot Nothing AndAlso emailAttributeType.Expression.IsMatch(eGB2BCustomer.Mail.Value) Then
			Yield eGB2BCustomer.Mail.Value
		End If

		If transaction IsNot Nothing AndAlso (Not String.IsNullOrEmpty(transaction.OrderId)) Then
			Dim eGStockOrder As GGCLient.GOrder = GetGOrder(transaction.OrderId)
			If eGStockOrder IsNot Nothing Then
				Dim eGClient As GGCLient.GClient = GetGClient(eGStockOrder.CompanyCode, eGStockOrder.Client_Code)
				If eGClient IsNot Nothing AndAlso (Not String.IsNullOrEmpty(eGClient.Mail.Value)) AndAlso emailAttributeType.Expression IsNot Nothing AndAlso emailAttributeType.Expression.IsMatch(eGClient.Mail.Value) Then
					Yield eGClient.Mail.Value
				End If
			End If
		End If

		If Not String.IsNullOrEmpty(addresseeId) Then
			' addresseeId is a composed id, split here into client code and company code.
			Dim clientCode As GBasic.GBString = GGBasic.GetCodeFromId(addresseeId)
			Dim clientCompanyCode As GBasic.GBString = GGBasic.GetCompanyCodeFromId(addresseeId)
			Dim eGClient As New GGCLient.GClient()
			If GGlobal.MyGClient.FindClient(clientCompanyCode, clientCode, eGClient) AndAlso (Not String.IsNullOrEmpty(eGClient.Mail.Value)) AndAlso emailAttributeType.Expression IsNot Nothing AndAlso emailAttributeType.Expression.IsMatch(eGClient.Mail.Value) Then
				Yield eGClient.Mail.Value
			End If
		End If

		Dim operations As List(Of GSOperation) = New List(Of GSOperation)()
		' A failed line lookup ends the sequence after the addresses already yielded.
		If Not GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.OnlySOperations, operations) Then
			Return
		End If

		For Each operation As GSOperation In operations
			Dim operationClient As GGCLient.GClient = New GGCLient.GClient()
			If (Not operation.ClientCompanyCode Is Nothing) AndAlso (operation.ClientCompanyCode.Value.Length > 0) AndAlso (Not operation.ClientCode Is Nothing) AndAlso (operation.ClientCode.Value.Length > 0) AndAlso GGlobal.MyGClient.FindClient(operation.ClientCompanyCode, operation.ClientCode, operationClient) AndAlso (Not String.IsNullOrWhiteSpace(operationClient.Mail.Value)) AndAlso emailAttributeType.Expression IsNot Nothing AndAlso emailAttributeType.Expression.IsMatch(operationClient.Mail.Value) Then
				Yield operationClient.Mail.Value
			End If
		Next
	End Function

	''' <summary>
	''' Decides whether invoice addressee capture is needed and stores addressee defaults for
	''' GetInvoiceAttributeTypes. OrderInvoice is accepted outright, and a missing header gives
	''' Nothing. For a B2B transaction with valid delivery notes, the big or small delivery-note
	''' flags decide for the standard, reduced and B2B invoices, and otherwise the preference's
	''' overwrite flag decides. In these customer branches, defaults are stored exactly when the
	''' result is False.
	''' </summary>
	Public Overrides Function ValidateInvoiceAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, addressee As String, InvoiceReport As InvoiceReportView) As ValidationView
		If transaction Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidateInvoiceAddressee))

		Dim overwriteAddressee As Boolean = False
		' Vérification si on est a facture standard ou reduite
		Dim preference As Skidata.ConfiguratorServices.PreferenceView = Nothing
		preference = GetCurrentPreference(login)
		If Not (preference Is Nothing) Then

			' Only the standard and reduced invoices have an overwrite preference; other ids keep
			' False.
			If InvoiceReport.Id = "StandardInvoice" Then
				overwriteAddressee = preference.InvoiceOverwriteAddress
			ElseIf InvoiceReport.Id = "ReducedInvoice" Then
				overwriteAddressee = preference.SInvoiceOverwriteAddress
			Else
				overwriteAddressee = False
			End If
		End If

		If InvoiceReport.Id = "OrderInvoice" Then
			Return New ValidationView(True)
		End If

		Dim SOperation As New GSOperation
		If GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), SOperation) Then

			If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then

				Dim contractCustomer As GData.GContractCustomer = GetGContractCustomer(GGBasic.FormatId(SOperation.CompanyCode, SOperation.ContractCustomerCode))
				If (contractCustomer IsNot Nothing) AndAlso contractCustomer.DeliveryNoteValid.Value Then

					' Bit test on the flags: AskInvoiceAddressee must be set, then
					' OverwriteClientAddress decides. With both bits set, the customer's address
					' is stored and False is returned. With only AskInvoiceAddressee set, nothing
					' is stored and True is returned.
					If (CInt(contractCustomer.BigDeliveryNote) And CInt(GData.GDeclaration.EDeliveryNoteProperties.AskInvoiceAddressee)) = CInt(GData.GDeclaration.EDeliveryNoteProperties.AskInvoiceAddressee) And (InvoiceReport.Id = "StandardInvoice" Or InvoiceReport.Id = "B2BCustomerInvoice") Then
						Dim saisie As Boolean = CInt(contractCustomer.BigDeliveryNote And CInt(GData.GDeclaration.EDeliveryNoteProperties.OverwriteClientAddress)) = CInt(GData.GDeclaration.EDeliveryNoteProperties.OverwriteClientAddress)
						If (saisie = True) Then
							FillAddressee(contractCustomer)
						End If
						Return New ValidationView(Not saisie)
					End If

					If (CInt(contractCustomer.SmallDeliveryNote) And CInt(GData.GDeclaration.EDeliveryNoteProperties.AskInvoiceAddressee)) = CInt(GData.GDeclaration.EDeliveryNoteProperties.AskInvoiceAddressee) And (InvoiceReport.Id = "ReducedInvoice" Or InvoiceReport.Id = "B2BCustomerInvoice") Then
						Dim saisie As Boolean = CInt(contractCustomer.SmallDeliveryNote And CInt(GData.GDeclaration.EDeliveryNoteProperties.OverwriteClientAddress)) = CInt(GData.GDeclaration.EDeliveryNoteProperties.OverwriteClientAddress)
						If (saisie = True) Then
							FillAddressee(contractCustomer)
						End If
						Return New ValidationView(Not saisie)
					End If

					If (overwriteAddressee = True) Then
						FillAddressee(contractCustomer)
					End If
					Return New ValidationView(Not overwriteAddressee)
				End If

				If (contractCustomer IsNot Nothing) AndAlso contractCustomer.DeliveryNoteValid.Value = False Then
					If (overwriteAddressee = True) Then
						FillAddressee(contractCustomer)
					End If
					Return New ValidationView(Not overwriteAddressee)
				End If
			End If

			' When no customer branch returned, an empty addressee fails.
			If String.IsNullOrEmpty(addressee) Then
				Return New ValidationView(False)
			End If

			'Si addressee != null, Facture B2B Client
			Dim clientCode As GBasic.GBString = GGBasic.GetCodeFromId(addressee)
			Dim clientCompanyCode As GBasic.GBString = GGBasic.GetCompanyCodeFromId(addressee)

			Dim client As New GGCLient.GClient
			If GGlobal.MyGClient.FindClient(clientCompanyCode, clientCode, client) Then
				' A client of type NOINS fails without storing defaults; other clients are stored
				' and the overwrite flag decides the result.
				If client.ClientType.Value.CompareTo("NOINS") = 0 Then
					Return New ValidationView(False)
				Else
					FillAddressee(client)
					Return New ValidationView(Not overwriteAddressee)
				End If
			End If
		Else
			Return Nothing
		End If
		Return New ValidationView(False)
	End Function

	''' <summary>
	''' B2B defaults include the comment. The B2C overload below sets the name as name plus surname
	''' and leaves the comment default unchanged.
	''' </summary>
	Friend Sub FillAddressee(b2b As GData.GContractCustomer)
		_defaultAddresseeName = b2b.Name.Value
		_defaultAddresseeAddress1 = b2b.Address1.Value
		_defaultAddresseeAddress2 = b2b.Address2.Value
		_defaultAddresseeAddress3 = b2b.Address3.Value
		_defaultAddresseeTown = b2b.Town.Value
		_defaultAddresseeZipCode = b2b.PostCode.Value
		_defaultComment = b2b.Comment.Value
	End Sub

	Friend Sub FillAddressee(b2c As GGCLient.GClient)
		_defaultAddresseeName = b2c.Name.Value & " " & b2c.SurName.Value
		_defaultAddresseeAddress1 = b2c.Address1.Value
		_defaultAddresseeAddress2 = b2c.Address2.Value
		_defaultAddresseeAddress3 = b2c.Address3.Value
		_defaultAddresseeTown = b2c.Town.Value
		_defaultAddresseeZipCode = b2c.PostCode.Value
	End Sub

	''' <summary>
	''' Builds the seven addressee fields. Defaults are used once: each non-empty default is copied
	''' and then reset, so a second call without a new ValidateInvoiceAttribute shows empty fields.
	''' Address, zip, town and comment defaults are copied only when the name default was set.
	''' </summary>
	Public Overrides Function GetInvoiceAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As AttributeTypeView()

		Dim attributeTypes As New List(Of AttributeTypeView)

		Dim addresseeIsFound As Boolean = False

		Dim nameType As New StringAttributeTypeView
		nameType.Id = "AddresseeName"
		nameType.StringRepresentation = FindMessage(LocalizationEnum.AddresseeName)
		If Not String.IsNullOrEmpty(_defaultAddresseeName) Then
			nameType.DefaultValue = _defaultAddresseeName
			addresseeIsFound = True
			_defaultAddresseeName = String.Empty
		End If
		attributeTypes.Add(nameType)

		Dim address1Type As New StringAttributeTypeView
		address1Type.Id = "AddresseeAddress1"
		address1Type.StringRepresentation = FindMessage(LocalizationEnum.AddresseeAddress1)
		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultAddresseeAddress1) Then
				address1Type.DefaultValue = _defaultAddresseeAddress1
				_defaultAddresseeAddress1 = String.Empty
			End If
		End If
		attributeTypes.Add(address1Type)

		Dim address2Type As New StringAttributeTypeView
		address2Type.Id = "AddresseeAddress2"
		address2Type.StringRepresentation = FindMessage(LocalizationEnum.AddresseeAddress2)

		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultAddresseeAddress2) Then
				address2Type.DefaultValue = _defaultAddresseeAddress2
				_defaultAddresseeAddress2 = String.Empty
			End If

		End If
		attributeTypes.Add(address2Type)

		Dim address3Type As New StringAttributeTypeView
		address3Type.Id = "AddresseeAddress3"
		address3Type.StringRepresentation = FindMessage(LocalizationEnum.AddresseeAddress3)
		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultAddresseeAddress3) Then
				address3Type.DefaultValue = _defaultAddresseeAddress3
				_defaultAddresseeAddress3 = String.Empty
			End If
		End If

		attributeTypes.Add(address3Type)

		Dim zipCodeType As New StringAttributeTypeView
		zipCodeType.Id = "AddresseeZipCode"
		zipCodeType.StringRepresentation = FindMessage(LocalizationEnum.AddresseeZipCode)
		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultAddresseeZipCode) Then
				zipCodeType.DefaultValue = _defaultAddresseeZipCode
				_defaultAddresseeZipCode = String.Empty
			End If
		End If
		attributeTypes.Add(zipCodeType)

		Dim townType As New StringAttributeTypeView
		townType.Id = "AddresseeTown"
		townType.StringRepresentation = FindMessage(LocalizationEnum.AddresseeTown)
		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultAddresseeTown) Then
				townType.DefaultValue = _defaultAddresseeTown
				_defaultAddresseeTown = String.Empty
			End If
		End If
		attributeTypes.Add(townType)

		Dim commentType As New StringAttributeTypeView
		commentType.Id = "AddresseeComment"
		commentType.StringRepresentation = FindMessage(LocalizationEnum.AddresseeComment)
		If addresseeIsFound Then
			If Not String.IsNullOrEmpty(_defaultComment) Then
				commentType.DefaultValue = _defaultComment
				_defaultComment = String.Empty
			End If
		End If
		attributeTypes.Add(commentType)

		Return attributeTypes.ToArray()

	End Function

	''' <summary>
	''' Chooses and builds the invoice report. ProductionMode None gives Nothing, and a quote
	''' captured in order mode uses the standard layout. Otherwise the id decides. ReducedInvoice,
	''' and B2B or order invoices configured without a big layout, use the reduced layout and set
	''' specialPrinterIsUsed. Unknown ids give Nothing.
	''' </summary>
	Private Shared Function GetInvoiceReportPrivate(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView, ByRef specialPrinterIsUsed As Boolean) As ReportDocument
		specialPrinterIsUsed = False
		If invoiceReport.ProductionMode = InvoiceProductionModeEnum.None Then
			' jamais d'impression automatique
			Return Nothing
		End If

		' Check if this is a quote, ERP invoice should be printed
		If ((GetTransactionOrderMode(transaction) = OrderModeEnum.Capture) AndAlso (Not String.IsNullOrEmpty(transaction.OrderId))) Then
			Dim order As GGCLient.GOrder = GetGOrder(transaction.OrderId)
			If (Not order Is Nothing) AndAlso (order.IsQuote.Value) Then
				Return GetStandardInvoiceReport(login, shift, transaction, attributes, invoiceReport)
			End If
		End If

		If invoiceReport.Id = "StandardInvoice" Then
			Return GetStandardInvoiceReport(login, shift, transaction, attributes, invoiceReport)
		ElseIf invoiceReport.Id = "ReducedInvoice" Then
			specialPrinterIsUsed = True
			Return GetReducedInvoiceReport(login, shift, transaction, attributes, invoiceReport)
		ElseIf invoiceReport.Id = "B2BCustomerInvoice" Then
			' A B2B invoice needs a B2B transaction, its header and a customer with valid delivery
			' notes; otherwise no report is built.
			If transaction Is Nothing OrElse String.IsNullOrEmpty(transaction.B2BCustomerId) Then Return Nothing
			Dim SOperation As New GSOperation
			If Not GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), SOperation) Then Return Nothing
			Dim contractCustomer As GData.GContractCustomer = GetGContractCustomer(GGBasic.FormatId(SOperation.CompanyCode, SOperation.ContractCustomerCode))
			If (contractCustomer Is Nothing) OrElse (Not contractCustomer.DeliveryNoteValid.Value) Then Return Nothing
			If contractCustomer.BigDeliveryNote <> GData.GDeclaration.EDeliveryNoteProperties.None Then
				Return GetStandardInvoiceReport(login, shift, transaction, attributes, invoiceReport)
			Else
				specialPrinterIsUsed = True
				Return GetReducedInvoiceReport(login, shift, transaction, attributes, invoiceReport)
			End If
		ElseIf invoiceReport.Id = "OrderInvoice" Then
			If GGlobal.MyGClient.CConfig.BigOrderInvoice <> GData.GDeclaration.EDeliveryNoteProperties.None Then
				Return GetStandardInvoiceReport(login, shift, transaction, attributes, invoiceReport)
			Else
				specialPrinterIsUsed = True
				Return GetReducedInvoiceReport(login, shift, transaction, attributes, invoiceReport)
			End If
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Public variant that discards the special-printer flag.
	''' </summary>
	Public Overrides Function GetInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes As AttributeView(), invoiceReport As InvoiceReportView) As ReportDocument
		Dim isSpecialPrinterNeeded As Boolean
		Return GetInvoiceReportPrivate(login, shift, transaction, attributes, invoiceReport, isSpecialPrinterNeeded)
	End Function

	''' <summary>
	''' End-of-transaction invoices. The result is Nothing when the B2B customer has valid delivery
	''' notes or a captured order produces today's delivery note. Otherwise it is the standard and
	''' reduced views enabled in the preference, which may be an empty array.
	''' </summary>
	Public Overrides Function GetInvoiceReportsForEndTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()

		If Not transaction Is Nothing Then
			Dim b2b As GData.GContractCustomer = GetB2BCustomerFromTransaction(transaction)
			If Not b2b Is Nothing Then
				If b2b.DeliveryNoteValid.Value = True Then
					Return Nothing
				End If
			End If
			If (GetTransactionOrderMode(transaction) = OrderModeEnum.Capture) AndAlso (GetBestOrderInvoiceConfig().HasFlag(GData.GDeclaration.EDeliveryNoteProperties.TodayDeliveryNote)) Then
				Return Nothing
			End If
		End If

		Dim listOfViews As New List(Of InvoiceReportView)

		' Get Preference
		Dim preference As Skidata.ConfiguratorServices.PreferenceView = GetCurrentPreference(login)

		If preference IsNot Nothing Then
			' Standard Invoice
			If preference.AutomaticInvoice Then
				Dim standardInvoice As New InvoiceReportView
				standardInvoice.Id = "StandardInvoice"
				standardInvoice.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.StandardInvoice)
				standardInvoice.ProductionMode = ConvertDeliveryMode(preference.InvoiceDeliveryMode)
				standardInvoice.WithConfirmation = preference.InvoiceConfirmation
				standardInvoice.CopiesQuantity = preference.InvoiceQuantity
				standardInvoice.AddresseeCapture = preference.InvoiceAddressee
				standardInvoice.KeycardSerialNumberDisplay = preference.InvoiceKeycardSerialOnEachLine
				listOfViews.Add(standardInvoice)
			End If
			' Reduced Invoice
			If preference.SAutomaticInvoice Then
				Dim reducedInvoice As New InvoiceReportView
				reducedInvoice.Id = "ReducedInvoice"
				reducedInvoice.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.ReducedInvoice)
				reducedInvoice.ProductionMode = ConvertDeliveryMode(preference.SInvoiceDeliveryMode)
				reducedInvoice.WithConfirmation = preference.SInvoiceConfirmation
				reducedInvoice.CopiesQuantity = preference.SInvoiceQuantity
				reducedInvoice.AddresseeCapture = preference.SInvoiceAddressee
				reducedInvoice.KeycardSerialNumberDisplay = preference.SInvoiceKeycardSerialOnEachLine
				listOfViews.Add(reducedInvoice)
			End If
		End If

		Return listOfViews.ToArray()

	End Function

	''' <summary>
	''' The big order invoice setting is used when set; otherwise the small one.
	''' </summary>
	Private Function GetBestOrderInvoiceConfig() As GData.GDeclaration.EDeliveryNoteProperties
		If GGlobal.MyGClient.CConfig.BigOrderInvoice <> GData.GDeclaration.EDeliveryNoteProperties.None Then
			Return GGlobal.MyGClient.CConfig.BigOrderInvoice
		End If
		Return GGlobal.MyGClient.CConfig.SmallOrderInvoice
	End Function

	''' <summary>
	''' On-demand standard view, withheld when the B2B customer's valid delivery note uses the big
	''' layout.
	''' </summary>
	Public Overrides Function GetInvoiceReportsOnDemandWithStandardFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()

		If Not transaction Is Nothing Then
			Dim b2b As GData.GContractCustomer = GetB2BCustomerFromTransaction(transaction)
			If Not b2b Is Nothing AndAlso b2b.DeliveryNoteValid.Value = True Then
				If b2b.BigDeliveryNote <> GData.GDeclaration.EDeliveryNoteProperties.None Then
					Return Nothing
				End If
			End If
		End If

		Dim listOfViews As New List(Of InvoiceReportView)

		' Get Preference
		Dim preference As Skidata.ConfiguratorServices.PreferenceView = GetCurrentPreference(login)
		If preference IsNot Nothing Then
			Dim standardInvoice As New InvoiceReportView
			standardInvoice.Id = "StandardInvoice"
			standardInvoice.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.StandardInvoice)
			standardInvoice.ProductionMode = ConvertDeliveryMode(preference.InvoiceDeliveryMode)
			standardInvoice.WithConfirmation = preference.InvoiceConfirmation
			standardInvoice.CopiesQuantity = preference.InvoiceQuantity
			standardInvoice.AddresseeCapture = preference.InvoiceAddressee
			standardInvoice.KeycardSerialNumberDisplay = preference.InvoiceKeycardSerialOnEachLine
			listOfViews.Add(standardInvoice)
		End If

		Return listOfViews.ToArray()
	End Function

	''' <summary>
	''' Same rule for the reduced view with the small delivery-note layout.
	''' </summary>
	Public Overrides Function GetInvoiceReportsOnDemandWithReducedFormat(login As LoginView, shift As ShiftView, transaction As TransactionView) As InvoiceReportView()
		If Not transaction Is Nothing Then
			Dim b2b As GData.GContractCustomer = GetB2BCustomerFromTransaction(transaction)
			If Not b2b Is Nothing AndAlso b2b.DeliveryNoteValid.Value = True Then
				If b2b.SmallDeliveryNote <> GData.GDeclaration.EDeliveryNoteProperties.None Then
					Return Nothing
				End If
			End If
		End If

		Dim listOfViews As New List(Of InvoiceReportView)

		' Get Preference
		Dim preference As Skidata.ConfiguratorServices.PreferenceView = GetCurrentPreference(login)
		If preference IsNot Nothing Then

			Dim reducedInvoice As New InvoiceReportView
			reducedInvoice.Id = "ReducedInvoice"
			reducedInvoice.StringRepresentation = HelperModule.FindMessage(HelperModule.LocalizationEnum.ReducedInvoice)
			reducedInvoice.ProductionMode = ConvertDeliveryMode(preference.SInvoiceDeliveryMode)
			reducedInvoice.WithConfirmation = preference.SInvoiceConfirmation
			reducedInvoice.CopiesQuantity = preference.SInvoiceQuantity
			reducedInvoice.AddresseeCapture = preference.SInvoiceAddressee
			reducedInvoice.KeycardSerialNumberDisplay = preference.SInvoiceKeycardSerialOnEachLine
			listOfViews.Add(reducedInvoice)
		End If

		Return listOfViews.ToArray()

	End Function

	''' <summary>
	''' Offers the distinct transaction addresses as a list with the first as default, and also
	''' accepts an e-mail value typed outside the list.
	''' </summary>
	Public Overrides Function GetInvoiceEMailAttributeType(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As ListAttributeTypeView
		Dim emailCollection As IEnumerable(Of String) = GetEMailsFromTransaction(transaction, addresseeId)
		Dim listItemCollection As New List(Of ListItemView)
		For Each email As String In emailCollection.Distinct()
			listItemCollection.Add(New ListItemView(email, email))
		Next
		Dim attributeType As New EMailAttributeTypeView()
		If listItemCollection.Any() Then
			attributeType.DefaultValue = listItemCollection.First()
		End If
		attributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.OutOfList

		Dim listAttributeType As New ListAttributeTypeView()
		listAttributeType.Id = "id"
		listAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.OutOfList
		If listItemCollection.Any() Then
			listAttributeType.DefaultValue = listItemCollection.First()
		End If
		listAttributeType.ValueOutsideList = attributeType
		listAttributeType.ValueOutsideListAuthorized = True
		listAttributeType.List = listItemCollection.ToArray()
		listAttributeType.MultiSelectionAuthorized = False
		Return listAttributeType
	End Function

	''' <summary>
	''' Prepares the mail preview: first candidate address, subject, body and the attachment's file
	''' name only. No report is rendered here.
	''' </summary>
	Public Overrides Function GetInvoiceEMail(login As LoginView, shift As ShiftView, transaction As TransactionView, addresseeId As String, invoiceReport As InvoiceReportView) As EMailView
		' Attention: mode ContractMode.B2CCustomer non pris en compte
		Dim addressTo As String = GetEMailsFromTransaction(transaction, addresseeId).FirstOrDefault()

		Dim invoiceBuilder As GTransactionService.InvoiceDocumentBuilder = New GTransactionService.InvoiceDocumentBuilder(login, shift, transaction)
		Dim email As New EMailView()
		email.Subject = invoiceBuilder.GetSubject()
		email.Attachments = New String() {invoiceBuilder.GetReceiptFileName()}
		email.Body = invoiceBuilder.GetBody()
		email.AddressTo = addressTo
		Return email
	End Function

	''' <summary>
	''' Validates the request, then hands the work to a new builder. The success result means only
	''' that printing was started.
	''' </summary>
	Public Overrides Function PrintInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes() As AttributeView, invoiceReport As InvoiceReportView) As ValidationView
		If login Is Nothing OrElse invoiceReport Is Nothing OrElse invoiceReport.CopiesQuantity <= 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidatePrintInvoiceReport))

		Dim invoiceBuilder As GTransactionService.InvoiceDocumentBuilder = New GTransactionService.InvoiceDocumentBuilder(login, shift, transaction)
		invoiceBuilder.PrintAsynchronously(attributes, invoiceReport)
		Return New ValidationView(True)
	End Function

	''' <summary>
	''' A blank address is rejected before a builder is created.
	''' </summary>
	Public Overrides Function SendInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes() As AttributeView, invoiceReport As InvoiceReportView, emailAddress As String) As ValidationView
		If login Is Nothing OrElse invoiceReport Is Nothing OrElse String.IsNullOrWhiteSpace(emailAddress) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidatePrintInvoiceReport))

		Dim invoiceBuilder As GTransactionService.InvoiceDocumentBuilder = New GTransactionService.InvoiceDocumentBuilder(login, shift, transaction)
		invoiceBuilder.SendEMailAsynchronously(attributes, invoiceReport, emailAddress)
		Return New ValidationView(True)
	End Function

	Public Overrides Function ExportInvoiceReport(login As LoginView, shift As ShiftView, transaction As TransactionView, attributes() As AttributeView, invoiceReport As InvoiceReportView) As ValidationView
		If login Is Nothing OrElse invoiceReport Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ValidatePrintInvoiceReport))

		Dim invoiceBuilder As GTransactionService.InvoiceDocumentBuilder = New GTransactionService.InvoiceDocumentBuilder(login, shift, transaction)
		invoiceBuilder.ExportAsynchronously(attributes, invoiceReport)
		Return New ValidationView(True)
	End Function

	''' <summary>
	''' Copies the order voucher lines of the current transaction into regular lines. It falls back
	''' to the base implementation unless the last record belongs to this transaction and is a
	''' voucher operation. If the caller has not opened persistence it is opened here and then
	''' committed or rolled back here. Finally each inserted line is replayed through the stock
	''' feature's AddProductOperation, stopping at the first rejection.
	''' </summary>
	Public Overrides Function UpdateShiftFromOrderVoucher(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
		Dim voucherSOperation As GSOperation = New GSOperation()
		Dim transactionSOperation As GSOperation = New GSOperation()

		If (transaction Is Nothing) OrElse (Not GGlobal.MyGSale.FindLastOperation(voucherSOperation)) OrElse (voucherSOperation.TransactionCode.ToString() <> transaction.Id) OrElse (Not GGlobal.MyGSale.IsVoucherOperation(voucherSOperation.OperationType)) Then
			Return MyBase.UpdateShiftFromOrderVoucher(login, shift, transaction)
		End If

		Dim exists As Boolean
		If (Not GGlobal.MyGSale.FindNextOperation(transactionSOperation)) Then
			Return MyBase.UpdateShiftFromOrderVoucher(login, shift, transaction)
		End If

		Dim persistenceWasStarted As Boolean = False
		If ((Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)) Then
			Dim validation As ValidationView = TransactionServiceManager.MyInstance.BeginPersistence(login, shift,
				transaction)
			If ((validation IsNot Nothing) AndAlso (Not validation.Value)) Then
				Return validation
			End If

			persistenceWasStarted = True
		End If

		' The cancel right, or a supervisor login, sets the flag passed to
		' CopyAllVoucherIntoSOperation.
		exists = (GetRight(login, TransactionFunctionEnum.Cancel) _
					OrElse ((Not (login) Is Nothing) AndAlso (login.LoginMode = LoginModeEnum.Supervisor)))

		Dim amount As Double
		Dim groupAmount As Double
		Dim debit As Boolean

		transactionSOperation.InternalRef = transactionSOperation.InternalRef

		If Not GGlobal.MyGSale.CopyAllVoucherIntoSOperation(transactionSOperation, exists) Then
			If (persistenceWasStarted) Then
				TransactionServiceManager.MyInstance.EndPersistence(False)
			End If
			Return New ValidationView(False, GetExceptionString())
		End If

		Dim lastTransactionOperation As GSOperation = New GSOperation()

		' The header total, label and display are refreshed after the copy, as in
		' AddProductOperation.
		If (GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), lastTransactionOperation)) Then
			GGlobal.MyGSale.CalculateAmount(Integer.Parse(transaction.Id), GGlobal.MyGData.MainCurrency,
				GGlobal.MyGData.SecondCurrency, amount, groupAmount, debit, True)

			lastTransactionOperation.Amount.Value = amount
			lastTransactionOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(amount)

			MakeTransactionLabel(login, GetGContractCustomer(transaction.B2BCustomerId),
				lastTransactionOperation.Voucher,
				GetGOrderForTransactionLabel(
					GGBasic.FormatId(lastTransactionOperation.OrderCompanyCode, lastTransactionOperation.OrderCode)), Nothing, lastTransactionOperation)

			ShowAmountInExternalDisplay(login, transaction, False)

			If Not lastTransactionOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
				If (persistenceWasStarted) Then
					TransactionServiceManager.MyInstance.EndPersistence(False)
				End If
				Return New ValidationView(False, GetExceptionString())
			End If
		End If

		' The commit happens before the stock replay below.
		If (persistenceWasStarted) Then
			TransactionServiceManager.MyInstance.EndPersistence(True)
		End If

		Dim productOperations As List(Of GSOperation) = New List(Of GSOperation)()
		If (GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(lastTransactionOperation.CompanyCode,
			lastTransactionOperation.SCashState_InternalRef, lastTransactionOperation.TransactionCode,
			GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.IncludeAllInsertOperation,
			productOperations)) Then
			For Each productOperation As GSOperation In productOperations
				Dim operationView As ProductOperationView = GetProductOperationViewFrom(login, productOperation)
				Dim validation As ValidationView = StockFeature.GTransactionService.MyInstance.AddProductOperation(login, shift,
					transaction, operationView)
				If (Not validation Is Nothing) AndAlso (Not validation.Value) Then
					Exit For
				End If
			Next
		End If

		Return New ValidationView(True)
	End Function

	''' <summary>
	''' Returns None when the view or its records are missing. It returns NotAuthorized when the
	''' line is in another transaction or when the line or one of its link tickets still needs
	''' issuing. Otherwise it returns PhysicalOrLogical.
	''' </summary>
	Public Overrides Function GetProductOperationDeletionMode(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationDeletionModeEnum?

		If productOperation Is Nothing Then Return ProductOperationDeletionModeEnum.None

		Dim SOperation As New GSOperation
		If Not GGlobal.MyGSale.FindSOperation(productOperation.Id, SOperation) Then Return ProductOperationDeletionModeEnum.None

		Dim TransactionSOperation As New GSOperation
		If Not GGlobal.MyGSale.FindLastOperation(TransactionSOperation) Then Return ProductOperationDeletionModeEnum.None

		If TransactionSOperation.TransactionCode <> SOperation.TransactionCode Then Return ProductOperationDeletionModeEnum.NotAuthorized

		Dim productIssuingStatusView As ProductOperationIssuingStatusView = IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(login, shift, transaction, productOperation)
		If productIssuingStatusView IsNot Nothing AndAlso (productIssuingStatusView.Status <> IssuingStatusEnum.NotNeeded) Then Return ProductOperationDeletionModeEnum.NotAuthorized

		' Check Issuing if release not totally done for all LinkTicket
		If Not GGBasic.IsParentChildId(productOperation.ProductId) Then

			Dim linkTicket As New List(Of GSOperation)
			If SOperation.FindAllSOperationsLinkTicket(linkTicket, False) Then

				If linkTicket IsNot Nothing AndAlso linkTicket.Count > 0 Then
					For Each item As GSOperation In linkTicket

						Dim itemView As ProductOperationView = GetProductOperationViewFrom(login, item)

						productIssuingStatusView = IssuingServiceManager.MyInstance.GetProductOperationIssuingStatus(login, shift, transaction, itemView)

						If productIssuingStatusView IsNot Nothing AndAlso (productIssuingStatusView.Status <> IssuingStatusEnum.NotNeeded) Then Return ProductOperationDeletionModeEnum.NotAuthorized
					Next
				End If

			End If
		End If

		Return ProductOperationDeletionModeEnum.PhysicalOrLogical

	End Function

	''' <summary>
	''' True only in basket-filler order mode.
	''' </summary>
	Public Overrides Function IsBasketFiller(login As LoginView, shift As ShiftView, transaction As TransactionView) As ValidationView
		Dim orderMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
		Return New ValidationView(orderMode = HelperModule.OrderModeEnum.BasketFiller)
	End Function

	''' <summary>
	''' Rejects an operation older than the preference's CancellationPeriod; a zero period or a
	''' missing preference means no limit. Example: with a period of 2 days, an operation 3 days old
	''' is rejected.
	''' </summary>
	Friend Function ValidateCancelDate(login As LoginView, opedate As DateTime) As ValidationView
		Dim preference As Skidata.ConfiguratorServices.PreferenceView = GetCurrentPreference(login)
		If preference IsNot Nothing Then
			If Not preference.CancellationPeriod = TimeSpan.Zero Then
				If Now.Subtract(opedate) > preference.CancellationPeriod Then
					Return New ValidationView(False, FindMessage(LocalizationEnum.ValidateCancelDate))
				End If
			End If
		End If
		Return New ValidationView(True)
	End Function

	''' <summary>
	''' Shows "to pay" or "to refund" with the absolute amount. It is skipped without a display,
	''' without a login, and for Cashier and Attendant logins. withPayment is inverted into
	''' CalculateAmount's last argument. In B2B transactions without payments, the mandatory
	''' payments are subtracted first: 80 with 50 mandatory shows 30 to pay, and 40 with 50
	''' mandatory shows 10 to refund.
	''' </summary>
	Private Sub ShowAmountInExternalDisplay(login As LoginView, transaction As TransactionView, withPayment As Boolean)
		If GGCashDeskService.MyInstance.DisplayDriver IsNot Nothing Then

			' Last operation if End Of Transaction / Hose End :
			' Calcul du montant restant à payer

			If login IsNot Nothing AndAlso (login.LoginMode <> LoginModeEnum.Cashier) AndAlso (login.LoginMode <> LoginModeEnum.Attendant) Then

				Dim operationAmount As Double
				Dim operationGroupAmount As Double
				Dim debit As Boolean
				GGlobal.MyGSale.CalculateAmount(Integer.Parse(transaction.Id), GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, operationAmount, operationGroupAmount, debit, Not withPayment)
				Dim message As String

				' En fin de transaction B2B, le montant à payer est réduit du montant des paiements déclarés 
				' Le code n'est jouée que sur l'écran en cours de transaction
				If (withPayment = False) AndAlso (String.IsNullOrEmpty(transaction.B2BCustomerId) = False) Then
					Dim paymentOperationsViews As PaymentOperationView() = GetMandatoryPaymentOperations(login, Nothing, transaction)

					If (paymentOperationsViews IsNot Nothing) AndAlso (paymentOperationsViews.Length > 0) Then
						Dim totalAmount As Decimal = 0.0

						For Each mandatoryPayment As PaymentOperationView In paymentOperationsViews
							totalAmount += mandatoryPayment.Amount
						Next

						operationAmount = operationAmount - Convert.ToDouble(totalAmount)
					End If
				End If

				If operationAmount >= 0 Then
					message = MyInstance.FindMessage(LocalizationEnum.DisplayToPayMessage)
				Else
					message = MyInstance.FindMessage(LocalizationEnum.DisplayToRefundMessage)
				End If

				GGCashDeskService.MyInstance.DisplayDriver.Display(message, GGlobal.MyGData.MainCurrency.FormatCurr(Math.Abs(operationAmount)))

			End If

		End If

	End Sub

	''' <summary>
	''' Adds card attributes to a sale line, one set per unit of quantity with NumOrder running from
	''' 1 to the absolute quantity. LCARD carries the sold card number, LMAOT the miles credit when
	''' non-zero, and LMCRD the miles card number. For refunds and annulations, LMCRD is not added
	''' again for a NumOrder that already has one. Quantity 0 adds nothing and succeeds, and the
	''' first failed insert returns its error.
	''' </summary>
	Friend Shared Function AddB2CCardAdditionalAttributes(login As LoginView, sOperation As GSOperation, saleBadgeHisto As GGCLient.GBadgeHisto, milesBadgeHisto As GGCLient.GBadgeHisto, isAutomaticDebit As Boolean) As ValidationView
		Dim saleAttribute As GSSaleMoreInfo = Nothing
		If saleBadgeHisto IsNot Nothing Then
			saleAttribute = New GSSaleMoreInfo
			With saleAttribute
				.CompanyCode.Value = sOperation.TicketCompanyCode.Value
				.Code.Value = "LCARD"
				.Info.Value = saleBadgeHisto.NumBadge.Value
				.Quantity = 1
				.Store.Value = True
			End With
		End If

		Dim BonusAttribute As GSSaleMoreInfo = Nothing
		Dim CreditAttribute As GSSaleMoreInfo = Nothing

		' Extra rights for Miles cards
		If login IsNot Nothing AndAlso milesBadgeHisto IsNot Nothing Then

			Dim allowedCredit As Short = 0S
			' Automatic debits take the unit count directly: a Debit of 5 units gives -5, a
			' Refundment of 5 units gives 5, and other types give 0.
			If Not isAutomaticDebit Then
				allowedCredit = MyInstance.GetAllowedCreditFromGSOperationAndMilesBadgeNum(login, sOperation, milesBadgeHisto)
			Else
				If sOperation.OperationType = GSale.GDeclaration.EOperation.Debit Then
					allowedCredit = CShort(-sOperation.NumberOfUnit)

				ElseIf sOperation.OperationType = GSale.GDeclaration.EOperation.Refundment Then
					allowedCredit = CType(sOperation.NumberOfUnit, Short)

				End If

			End If

			If allowedCredit <> 0S Then
				BonusAttribute = New GSSaleMoreInfo
				With BonusAttribute
					.CompanyCode.Value = sOperation.TicketCompanyCode.Value
					.Code.Value = "LMAOT"
					.Info.Value = allowedCredit.ToString()
					.Quantity = 1
					.Store.Value = True
				End With
			End If

			CreditAttribute = New GSSaleMoreInfo
			With CreditAttribute
				.CompanyCode.Value = sOperation.TicketCompanyCode.Value
				.Code.Value = "LMCRD"
				.Info.Value = milesBadgeHisto.NumBadge.Value
				.Quantity = 1
				.Store.Value = True
			End With

		End If

		' Negative quantities, as on cancellations, loop over their absolute value.
		For i As Short = 1S To Math.Abs(sOperation.Quantity)
			If saleAttribute IsNot Nothing Then
				saleAttribute.NumOrder = i
				If Not sOperation.AddNewSSaleMoreInfo(saleAttribute, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
					Return New ValidationView(False, GetExceptionString())
				End If
			End If

			If BonusAttribute IsNot Nothing Then
				BonusAttribute.NumOrder = i
				If Not sOperation.AddNewSSaleMoreInfo(BonusAttribute, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
					Return New ValidationView(False, GetExceptionString())
				End If
			End If

			If CreditAttribute IsNot Nothing Then
				Dim CreditAttributeFound As Boolean = False
				If sOperation.OperationType = GSale.GDeclaration.EOperation.Refundment Or sOperation.OperationType = GSale.GDeclaration.EOperation.Annulation Then

					Dim singleSaleInfo As GSSaleMoreInfo = New GSSaleMoreInfo
					Dim numOrder As GBInteger = New GBInteger()
					numOrder.Value = i

					CreditAttributeFound = sOperation.FindSSaleMoreInfo(New GBString("LMCRD"), numOrder, singleSaleInfo)
				End If

				If CreditAttributeFound = False Then
					CreditAttribute.NumOrder = i
					If Not sOperation.AddNewSSaleMoreInfo(CreditAttribute, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
						Return New ValidationView(False, GetExceptionString())
					End If
				End If
			End If

		Next

		Return New ValidationView(True)
	End Function

	''' <summary>
	''' Computes the miles credit per unit for a positive-quantity line when the card can be shown.
	''' A refund of the card's own debit ticket is priced in debit units: a ticket price of 50 over
	''' a unit price of 10 gives 5. Other lines ask the card model for credit on a one-product
	''' transaction and divide it by the absolute quantity with integer division, so a credit of 25
	''' over 3 units gives 8. Anything else gives 0.
	''' </summary>
	Private Function GetAllowedCreditFromGSOperationAndMilesBadgeNum(login As LoginView, sOperation As GSOperation, milesBadgeHisto As GGCLient.GBadgeHisto) As Short
		Dim flCardId As New GBasic.GBString()
		If sOperation IsNot Nothing AndAlso sOperation.Quantity > 0 AndAlso milesBadgeHisto IsNot Nothing AndAlso GGlobal.MyGCard.MLoyaltyCard.ShowLoyaltyCard(milesBadgeHisto, flCardId) Then

			Dim debitParam As New GBCard.GDebitParameter
			debitParam.PriceGroupCode.Value = sOperation.PriceGroupCode.Value
			debitParam.PriceGroupCompanyCode.Value = sOperation.CompanyCode.Value
			If sOperation.OperationType = GSale.GDeclaration.EOperation.Refundment AndAlso DirectCast(GGlobal.MyGCard.MLoyaltyCard.ManagementModel, GBCard.GCardManagementModel).GetDebitParameterBeforePayment(DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard), debitParam) AndAlso sOperation.TicketCompanyCode.Value = debitParam.DebitTicketCompanyCode.Value AndAlso sOperation.TicketCode.Value = debitParam.DebitTicketCode.Value AndAlso sOperation.Usage = debitParam.DebitTicketUsage Then
				'Cas d'une annulation de la recharge: on doit utiliser le DebitTicketMinUnit 
				Dim numCredit As Short = 0
				Dim singlePrice As Double = GetDebitPriceUnit(debitParam)
				' A zero unit price leaves numCredit at 0 instead of dividing.
				If singlePrice <> 0 Then
					numCredit = CType(sOperation.TicketPrice.Value / singlePrice, Short)
				End If

				Return numCredit

			Else
				'Normal case for refundment, debit, sale
				Dim soldProduct As GBCard.GSoldProduct = GetGSoldProductFromGSOperation(sOperation)
				If soldProduct IsNot Nothing Then

					Dim creditParam As New GBCard.GCreditParameter
					creditParam.SoldProducts = New GBCard.GCollectionSoldProduct
					creditParam.SoldProducts.Add(soldProduct, Nothing, Nothing, Nothing)
					If GGlobal.MyGCard.GetCreditParameterFromTransaction(DirectCast(GGlobal.MyGCard.MLoyaltyCard.ManagementModel, GBCard.GCardManagementModel), DirectCast(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard), creditParam) AndAlso creditParam.SoldProducts IsNot Nothing AndAlso creditParam.SoldProducts.Count = 1 AndAlso creditParam.SoldProducts(1).Quantity <> 0 Then
						Return CType(creditParam.SoldProducts(1).Credit \ Math.Abs(creditParam.SoldProducts(1).Quantity), Short)
					End If

				End If

			End If

		End If

		Return 0S
	End Function

	''' <summary>
	''' Returns the price of DebitTicketMinUnit units at the start validity date in the main
	''' currency. The link-ticket price is tried first and the plain price second. The result is 0
	''' when the price group or ticket is missing or no price is found.
	''' </summary>
	Private Function GetDebitPriceUnit(debitParam As GBCard.GDebitParameter) As Double
		Dim pricegroup As GData.GPriceGroup = GData.GDataProxy.GetPriceGroup(debitParam.PriceGroupCompanyCode, debitParam.PriceGroupCode)
		Dim gtick As GData.GTicket = GData.GDataProxy.GetTicket(debitParam.DebitTicketCompanyCode, debitParam.DebitTicketCode, debitParam.DebitTicketUsage)
		Dim Startdate As New GBDate(debitParam.StartValidityDate.Value)
		Dim UnitPrice As New GBDouble
		Dim BooStandard As New GBDouble
		If pricegroup IsNot Nothing AndAlso gtick IsNot Nothing Then
			If pricegroup.FindPriceWithDateWithLinkTicket(gtick, debitParam.DebitTicketMinUnit, GGlobal.MyGData.MainCurrency.Code, Startdate, UnitPrice, BooStandard) _
			  OrElse pricegroup.FindPriceWithDate(gtick, debitParam.DebitTicketMinUnit, GGlobal.MyGData.MainCurrency.Code, Startdate, UnitPrice, False) Then
				Return UnitPrice.Value
			End If
		End If
		Return 0
	End Function

#End Region

End Class
