' Shared helpers for the cash desk service: string ids for invoice types, addressee attributes,
' transaction-mode elements and more-info attributes, plus image sizes and localized message
' lookup. It also decodes auto-logon strings into a LoginView and wraps GDataProxy lookups. It
' converts stored GSale operations and requested product operations into TransactionView and
' ProductOperationView objects. Foreign-currency payment-type views and orders are cached in
' module-level dictionaries that live as long as the module, and nothing in this module clears
' them. Building a requested product operation calls ProductOperationServiceManager in a fixed
' order: deposit check, validity end date, unit price, then the amount is computed.
Imports GCashDeskService.Extensions
Imports GApplication.GApplicationTool
Imports System.Drawing
Imports Skidata.CashDeskServices
Imports Skidata.Services

Partial Module HelperModule

#Region "Private"

#Region "Constant"

''' <summary>
''' Domain number passed with every lookup in FindMessage, so all localized text resolved through
''' this module comes from this one domain.
''' </summary>
Const _cLocalizationDomain As Integer = 6

#End Region

#End Region

#Region "Definition"

#Region "Constants"

#Region "Invoice Type Ids"

    ''' <summary>
    ''' Invoice type ids are compared and stored as plain strings, so changing a value changes the
    ''' id callers must match.
    ''' </summary>
    Friend Const _cStandardInvoiceId As String = "StandardInvoice"
	Friend Const _cReducedInvoiceId As String = "ReducedInvoice"
	Friend Const _cB2BCustomerInvoiceId As String = "B2BCustomerInvoice"
	Friend Const _cOrderInvoiceId As String = "OrderInvoice"

#End Region

#Region "B2B Customer Addressee Section Attribute Ids"

    ''' <summary>
    ''' Attribute ids of the B2B customer addressee section, kept as string keys in the same way as
    ''' the invoice type ids.
    ''' </summary>
    Friend Const _cAddresseeNameId As String = "AddresseeName"
    Friend Const _cAddresseeAddress1Id As String = "AddresseeAddress1"
    Friend Const _cAddresseeAddress2Id As String = "AddresseeAddress2"
	Friend Const _cAddresseeAddress3Id As String = "AddresseeAddress3"
    Friend Const _cAddresseeZipCodeId As String = "AddresseeZipCode"
    Friend Const _cAddresseeTownId As String = "AddresseeTown"
	Friend Const _cAddresseeCommentId As String = "AddresseeComment"

#End Region

#Region "Transaction Mode Information Element Names"

	''' <summary>
	''' Element names used to query sale more-info by transaction; _cLoyaltyMilesCard is the element
	''' GetTransactionViewFrom reads to find a loyalty card.
	''' </summary>
	Friend Const _cLoyaltyCard As String = "LCARD"
	Friend Const _cLoyaltyMiles As String = "LMAOT"
	Friend Const _cLoyaltyMilesCard As String = "LMCRD"
	
	Friend Const _cControlNum As String = "CTNUM"
	Friend Const _cNoInscrit As String = "NOINS"

	Friend Const _cB2BType As String = "CCTYP"
	Friend Const _cB2CType As String = "CTYPE"

#End Region

    Friend Const cObjectsPageNumber As Integer = 50
	
	Friend Const cVoucherId As String = "Voucher"

#Region "MoreInfo"

	Friend Const cAttributeMedia As String = "Media"

#Region "Sales"

	Friend Const cCancellationByCard As String = "CancellationByCard"
	Friend Const cReloadingByCard As String = "ReloadingByCard"
	Friend Const cRefundByCard As String = "RefundByCard"
	Friend Const cPaylaterByCard As String = "PaylaterByCard"
	Friend Const cCancellationByAutomation As String = "CancellationByAutomation"
	Friend Const cProductAttributesModification As String = "ProductAttributesModification"
	Friend Const cDebitMiles As String = "DebitMiles"
	Friend Const cB2CCustomerAttributeType As String = "B2CCustomerAttributeType"

	Friend Const cLoyaltyApplication As String = "LoyaltyApplication"
	Friend Const cPrivilegeApplication As String = "PrivilegeApplication"

#End Region

#End Region

#End Region

#Region "Images"

    ''' <summary>
    ''' Sizes are in pixels and are paired with the placement constants below: 48 by 48 for
    ''' splash-screen action images and 24 by 24 for identifier object images.
    ''' </summary>
    Friend ReadOnly ActionImagesSize As New Size(48, 48)
    Friend ReadOnly ObjectImagesSize As New Size(24, 24)
    Friend Const ActionImagesPlacement As ImagePlacementEnum = ImagePlacementEnum.SplashScreen
	Friend Const ObjectImagesPlacement As ImagePlacementEnum = ImagePlacementEnum.Identifiers


#End Region

#End Region

#Region "Helper"

#Region "Localization Messages"

    ''' <summary>
    ''' Pairs the fixed domain with the enum value, so each LocalizationEnum member resolves to
    ''' exactly one message in that domain.
    ''' </summary>
    Friend Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

    Friend ReadOnly Property VoucherTranslation() As String
        Get
            Return FindMessage(LocalizationEnum.Voucher)
        End Get
    End Property

    Private LanguageCode As GData.GDeclaration.EListLanguage

#End Region

#End Region


    ''' <summary>
    ''' Keyed by the payment type's formatted company code and code; each value is sorted by label
    ''' plus id, so views come out in label order and the id separates equal labels.
    ''' </summary>
    Private _foreignCurrenciesPaymentTypeViews As New Dictionary(Of String, SortedDictionary(Of String, PaymentTypeView))
    ''' <summary>
    ''' Filled only by GetGOrderForTransactionLabel, and it also stores Nothing for orders that were
    ''' not found.
    ''' </summary>
    Private _orders As New Dictionary(Of String, GGCLient.GOrder)

    ''' <summary>
    ''' Returns Nothing for a null, empty or whitespace-only string; otherwise every field of the
    ''' LoginView comes from the decryptor, except the culture, which comes from the login service.
    ''' </summary>
    Friend Function GetLoginFromEncryptedString(ByVal encryptedString As String) As LoginView
        If String.IsNullOrWhiteSpace(encryptedString) Then Return Nothing

        Dim decoder As New GSale.GAutoLogonDecryptor(encryptedString)
        Dim view As New LoginView()

        ' The company is optional, and CompanyId stays unset when the decryptor has none.
        If decoder.Company IsNot Nothing Then
            view.CompanyId = decoder.Company.Code.Value
        End If

        ' Any auto-logon mode not listed here leaves LoginMode at the value a new LoginView starts
        ' with.
        Select Case decoder.LoginMode
            Case GSale.GDeclaration.AutoLogonModeEnum.GuestLogin
                view.LoginMode = LoginModeEnum.AnonymousLogin
            Case GSale.GDeclaration.AutoLogonModeEnum.SaleProfileLogin
                view.LoginMode = LoginModeEnum.SaleProfileLogin
            Case GSale.GDeclaration.AutoLogonModeEnum.UserLogin
                view.LoginMode = LoginModeEnum.UserLogin
        End Select

        If decoder.SaleProfile IsNot Nothing Then
            ' The id joins the profile's company code and code through FormatId, the same format
            ' the other lookups in this module expect.
            view.SaleProfileId = GBasic.GGBasic.FormatId(decoder.SaleProfile.CompanyCode, decoder.SaleProfile.Code)
        End If
        ' The password is copied whether or not a sale profile was decoded.
        view.SaleProfilePassword = decoder.SaleProfilePassword

        'Culture
        'take the first culture (there should be only one culture in GBA/DOS)
        Dim cultures As CultureView() = GLoginService.MyInstance.GetCultures(New LoginView())

        ' A null or empty culture list leaves CultureId unset instead of failing.
        If cultures IsNot Nothing AndAlso cultures.Length > 0 Then
            view.CultureId = cultures(0).Id
        End If

        If decoder.Cashier IsNot Nothing Then
            view.UserId = GBasic.GGBasic.FormatId(decoder.Cashier.CompanyCode, decoder.Cashier.Code)
        End If
        view.UserPassword = decoder.CashierPassword

        Return view
    End Function

    ''' <summary>
    ''' Hands the string straight to the decryptor and returns its shift path as the shift id.
    ''' </summary>
    Friend Function GetShiftIdFromEncryptedString(ByVal encryptedString As String) As String
        Dim decoder As New GSale.GAutoLogonDecryptor(encryptedString)
        Return decoder.ShiftPath
    End Function

	''' <summary>
	''' Thin wrapper over GDataProxy; the other GetG... functions below follow the same one-call
	''' pattern.
	''' </summary>
	Friend Function GetGTicket(ByVal priceCategoryId As String, ByVal productId As String) As GData.GTicket
		Return GData.GDataProxy.GetTicket(priceCategoryId, productId)
	End Function

	''' <summary>
	''' A Nothing product operation yields Nothing instead of a proxy call.
	''' </summary>
	Friend Function GetTicketFrom(ByVal productOperation As ProductOperationView) As GData.GTicket
        If productOperation Is Nothing Then
            Return Nothing
        End If
		Return GetGTicket(productOperation.PriceCategoryId, productOperation.ProductId)
	End Function

    Friend Function GetGPaymentType(ByVal paymentTypeId As String) As GData.GPaymentType
        Return GData.GDataProxy.GetPaymentType(paymentTypeId)
    End Function

    ''' <summary>
    ''' Returns Nothing when the operation or its payment type id is missing.
    ''' </summary>
    Friend Function GetPaymentTypeFrom(ByVal paymentOperation As PaymentOperationView) As GData.GPaymentType
        If paymentOperation Is Nothing OrElse String.IsNullOrEmpty(paymentOperation.PaymentTypeId) Then
            Return Nothing
        End If

        ' Rebuilds the id from only its parent company code and parent code, so any further parts
        ' carried by a compound payment type id are ignored in the lookup.
        Return GetGPaymentType(GBasic.GGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(paymentOperation.PaymentTypeId), GBasic.GGBasic.GetParentCodeFromId(paymentOperation.PaymentTypeId)))
    End Function

    ''' <summary>
    ''' A null or empty currency id formats the amount in the main currency; any other id is
    ''' resolved through GetGCurrency first.
    ''' </summary>
    Friend Function FormatCurrency(ByVal amount As Double, ByVal currencyId As String) As String

        If String.IsNullOrEmpty(currencyId) Then
            Return GGlobal.MyGData.MainCurrency.FormatCurr(amount)
        Else
            Return GetGCurrency(currencyId).FormatCurr(amount)
        End If

    End Function

    Friend Function GetGCurrency(ByVal currencyId As String) As GData.GCurrency
        Return GData.GDataProxy.GetCurrency(currencyId)
    End Function


    ''' <summary>
    ''' On the first call for a payment type, walks every currency of that type's company, skips the
    ''' main currency, builds one view per remaining currency and caches the sorted set. Later calls
    ''' return copies of the cached set, so currencies added afterwards are not picked up.
    ''' </summary>
    Friend Function GetForeignCurrenciesPaymentTypeViews(ByVal login As LoginView, ByVal paymentType As GData.GPaymentType) As PaymentTypeView()
        Dim key As String = GBasic.GGBasic.FormatId(paymentType.CompanyCode, paymentType.Code)

        If Not _foreignCurrenciesPaymentTypeViews.ContainsKey(key) Then
            Dim currenPaymentTypeViews As New SortedDictionary(Of String, PaymentTypeView)

            Dim currency As New GData.GCurrency
            ' FindFirstCurrency fills the currency object passed in and returns whether one was
            ' found, and FindNextCurrency below advances it the same way.
            Dim findResult As Boolean = GGlobal.MyGData.FindFirstCurrency(paymentType.CompanyCode, True, currency)

            While findResult

                ' The main currency is excluded by comparing formatted company-and-code ids, not
                ' object references.
                If GBasic.GGBasic.FormatId(currency.CompanyCode, currency.Code) <> GBasic.GGBasic.FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code) Then

                    ' The view id has four parts: the payment type's company code and code
                    ' followed by the currency's company code and code.
                    Dim paymentTypeView As New PaymentTypeView(GBasic.GGBasic.FormatId(paymentType.CompanyCode, paymentType.Code, currency.CompanyCode, currency.Code),
                                                               GGlobal.MyGData.GetLabel(paymentType, currency),
                                                               GBasic.GGBasic.FormatId(currency.CompanyCode, currency.Code),
                                                               paymentType.UseCashDrawer.Value)

                    ' Assigning through the indexer makes a repeated label-plus-id key overwrite
                    ' the earlier view instead of throwing.
                    currenPaymentTypeViews(paymentTypeView.StringRepresentation & paymentTypeView.Id) = paymentTypeView
                End If
                findResult = GGlobal.MyGData.FindNextCurrency(currency)
            End While
            ' The set is cached even when empty, so a company with only the main currency is not
            ' scanned again.
            _foreignCurrenciesPaymentTypeViews(key) = currenPaymentTypeViews

        End If

        If (_foreignCurrenciesPaymentTypeViews.ContainsKey(key)) Then
            ' The bound is Count - 1, so a set of 3 views gives an array of length 3, and an empty
            ' set gives New PaymentTypeView(-1) {}, an array of length 0.
            Dim ResultArray As PaymentTypeView() = New PaymentTypeView(_foreignCurrenciesPaymentTypeViews(key).Count - 1) {}
            _foreignCurrenciesPaymentTypeViews(key).Values.CopyTo(ResultArray, 0)
            Return ResultArray
        End If

        Return Nothing
    End Function

    Friend Function GetGContractCustomer(ByVal b2bCustomerId As String) As GData.GContractCustomer
        Return GData.GDataProxy.GetContractCustomer(b2bCustomerId)
    End Function

    ''' <summary>
    ''' Memoizes GetGOrder by order id; a null or empty id returns Nothing without touching the
    ''' cache, and a not-found order is cached as Nothing and not searched again.
    ''' </summary>
    Friend Function GetGOrderForTransactionLabel(ByVal orderId As String) As GGCLient.GOrder

        If String.IsNullOrEmpty(orderId) Then
            Return Nothing
        End If

        If Not _orders.ContainsKey(orderId) Then
            _orders(orderId) = GetGOrder(orderId)
        End If

        Return _orders(orderId)

    End Function

    ''' <summary>
    ''' The order id is read in two layers: the parent company code must name the Sale or Return
    ''' order type, the parent code names the status, and the child company code and code identify
    ''' the order. Any other type or status returns Nothing.
    ''' </summary>
    Friend Function GetGOrder(ByVal orderId As String) As GGCLient.GOrder
        If String.IsNullOrEmpty(orderId) _
            OrElse (GBasic.GGBasic.GetParentCompanyCodeFromId(orderId).Value <> GGCLient.GMOrder.TypeEnum.Sale.ToString() _
            And GBasic.GGBasic.GetParentCompanyCodeFromId(orderId).Value <> GGCLient.GMOrder.TypeEnum.Return.ToString()) Then

            Return Nothing
        End If

        ' A fresh GOrder is filled by Find against the work table matching the status, and it is
        ' returned only when Find succeeds.
        Dim order As New GGCLient.GOrder()

        Select Case GBasic.GGBasic.GetParentCodeFromId(orderId).Value
            Case GGCLient.GMOrder.StatusEnum.InProgress.ToString()
                If order.Find(GGCLient.GDeclaration.EOrderWorkTable.InProgress,
                              GBasic.GGBasic.GetChildCompanyCodeFromId(orderId),
                              GBasic.GGBasic.GetChildCodeFromId(orderId)) Then
                    Return order
                End If
            Case GGCLient.GMOrder.StatusEnum.Validated.ToString()
                If order.Find(GGCLient.GDeclaration.EOrderWorkTable.Validated,
                              GBasic.GGBasic.GetChildCompanyCodeFromId(orderId),
                              GBasic.GGBasic.GetChildCodeFromId(orderId)) Then
                    Return order
                End If
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Same id layout and status dispatch as GetGOrder, but only the Payment order type is accepted
    ''' and the payment order work tables are searched.
    ''' </summary>
    Friend Function GetGPaymentOrder(ByVal orderPaymentId As String) As GGCLient.GPaymentOrder
        If String.IsNullOrEmpty(orderPaymentId) OrElse GBasic.GGBasic.GetParentCompanyCodeFromId(orderPaymentId).Value <> GGCLient.GMOrder.TypeEnum.Payment.ToString() Then
            Return Nothing
        End If

        Dim paymentOrder As New GGCLient.GPaymentOrder()

        Select Case GBasic.GGBasic.GetParentCodeFromId(orderPaymentId).Value
            Case GGCLient.GMOrder.StatusEnum.InProgress.ToString()
                If paymentOrder.Find(GGCLient.GDeclaration.EPaymentOrderWorkTable.InProgress,
                              GBasic.GGBasic.GetChildCompanyCodeFromId(orderPaymentId),
                              GBasic.GGBasic.GetChildCodeFromId(orderPaymentId)) Then
                    Return paymentOrder
                End If
            Case GGCLient.GMOrder.StatusEnum.Validated.ToString()
                If paymentOrder.Find(GGCLient.GDeclaration.EPaymentOrderWorkTable.Validated,
                              GBasic.GGBasic.GetChildCompanyCodeFromId(orderPaymentId),
                              GBasic.GGBasic.GetChildCodeFromId(orderPaymentId)) Then
                    Return paymentOrder
                End If
        End Select

        Return Nothing
    End Function

	Friend Function GetGPriceGroup(ByVal priceCategoryId As String) As GData.GPriceGroup
		Return GData.GDataProxy.GetPriceGroup(priceCategoryId)
	End Function

	Friend Function GetGCompany(ByVal companyId As String) As GData.GCompany
		Return GData.GDataProxy.GetCompany(companyId)
	End Function

    Friend Function GetGCashier(ByVal userId As String) As GData.GCashier
        Return GData.GDataProxy.GetCashier(userId)
    End Function

	Friend Function GetGProductType(ByVal productCategoryId As String) As GData.GProductType
		Return GData.GDataProxy.GetProductType(productCategoryId)
	End Function

	Friend Function GetGCustomerType(ByVal consumerCategoryId As String) As GData.GCustomerType
		Return GData.GDataProxy.GetCustomerType(consumerCategoryId)
	End Function

	Friend Function GetGUnit(ByVal validityCategoryId As String) As GData.GUnit
		Return GData.GDataProxy.GetUnit(validityCategoryId)
	End Function

	Friend Function GetGMoreInfo(ByVal attributeId As String) As GData.GMoreInfo
		Return GData.GDataProxy.GetMoreInfo(attributeId)
	End Function

	Friend Function GetGSupport(ByVal mediumId As String) As GData.GSupport
		Return GData.GDataProxy.GetSupport(mediumId)
	End Function

	'Driver
	Friend Function GetGCashDeskModel(ByVal saleProfileId As String) As GData.GCashDeskModel
		Return GData.GDataProxy.GetCashDeskModel(saleProfileId)
	End Function

	Friend Function GetGCashDesk(ByVal cashDeskId As String) As GData.GCashDesk
		Return GData.GDataProxy.GetCashDesk(cashDeskId)
	End Function

	''' <summary>
	''' Only operations of type Transaction are converted, and any other type returns Nothing. The
	''' transaction code becomes both the Id and the string representation.
	''' </summary>
	Friend Function GetTransactionViewFrom(ByVal gsOperation As GSale.GSOperation) As TransactionView
		Dim transactionView As TransactionView

		If gsOperation.OperationType <> GSale.GDeclaration.EOperation.Transaction Then
			Return Nothing
		End If

		transactionView = New TransactionView
		transactionView.Id = gsOperation.TransactionCode.ToString
		transactionView.StringRepresentation = transactionView.Id
		' B2BCustomerId is set only when a contract customer code is present, using the
		' operation's own company code.
		If (gsOperation.ContractCustomerCode.Value.Length > 0) Then
			transactionView.B2BCustomerId = GBasic.GGBasic.FormatId(gsOperation.CompanyCode, gsOperation.ContractCustomerCode)
		End If
		' When both order codes are set, a payment-operation search is opened for the transaction
		' and closed again by the matching EndFind call.
		If Not String.IsNullOrEmpty(gsOperation.OrderCode.Value) AndAlso Not String.IsNullOrEmpty(gsOperation.OrderCompanyCode.Value) Then
			Dim gsPaymentOperation As New GSale.GSOperation
			GGlobal.MyGSale.SCashState.FindFirstPaymentOperationFromTransaction(gsOperation.TransactionCode, gsPaymentOperation)
			GGlobal.MyGSale.SCashState.EndFindPaymentOperationFromTransaction()
		End If
		transactionView.Amount = gsOperation.Amount.Value

		Dim isTransactionModeExists As Boolean = False

		' The first call returns whether the query succeeded and reports through
		' isTransactionModeExists whether the loyalty-miles-card element exists. Values are read
		' only when both are true.
		If GGlobal.MyGSale.IsExistingSSaleMoreInfoFromTransaction(gsOperation.TransactionCode, New GBasic.GBString(_cLoyaltyMilesCard), isTransactionModeExists) Then
			If isTransactionModeExists Then
				Dim loyaltyMilesCardCollection As New GBasic.GCompanyCodeLabelCollection

				' Id was produced by TransactionCode.ToString above, so parsing it back yields the
				' same transaction code.
				If GGlobal.MyGSale.FindAllSSaleMoreInfoValuesFromTransaction(Integer.Parse(transactionView.Id),
							New GBasic.GBString(_cLoyaltyMilesCard), loyaltyMilesCardCollection) Then

					If loyaltyMilesCardCollection IsNot Nothing AndAlso loyaltyMilesCardCollection.Count > 0 Then

						' Only the first collected value is used; its label is treated as a serial
						' number and resolved to badge history under the operation's company.
						Dim gBadgeHisto As GGCLient.GBadgeHisto = GetGBadgeHistoFromSerialNumber(gsOperation.CompanyCode, New GBasic.GBString(loyaltyMilesCardCollection(0).Label))
						' DataCarrierId gets the badge number only for a loyalty card and is
						' explicitly cleared otherwise, while a failed lookup earlier in the chain
						' leaves it untouched.
						If Not gBadgeHisto Is Nothing AndAlso gBadgeHisto.CardType = Global.GData.GDeclaration.ECardType.LoyaltyCard Then
							transactionView.DataCarrierId = gBadgeHisto.NumBadge.Value
						Else
							transactionView.DataCarrierId = Nothing
						End If
					End If
				End If
			End If
		End If
		transactionView.TransactionDate = gsOperation.OperationDate.Value
		Return transactionView
	End Function

	''' <summary>
	''' Builds a new view for a requested product: request fields are copied, category ids and
	''' labels come from the ticket, and the service manager then adjusts deposit, end date and
	''' price against the populated view.
	''' </summary>
	Friend Function GetProductOperationViewFrom(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView,
                 ByVal productOperation As ProductOperationView, ByVal gTicket As GData.GTicket, ByVal usage As Short) As ProductOperationView

		Dim productOperationView As New ProductOperationView

		productOperationView.ProductId = productOperation.ProductId
        productOperationView.B2CCustomerId = productOperation.B2CCustomerId
        productOperationView.PriceCategoryId = productOperation.PriceCategoryId
		productOperationView.ProductCategoryId = GBasic.GGBasic.FormatId(gTicket.ProductType_CompanyCode, gTicket.ProductType_Code)
		productOperationView.ConsumerCategoryId = GBasic.GGBasic.FormatId(gTicket.CustomerType_CompanyCode, gTicket.CustomerType_Code)
		' Usage is appended as a third part, so the same unit with a different usage gives a
		' different validity category id.
		productOperationView.ValidityCategoryId = GBasic.GGBasic.FormatId(gTicket.Unit_CompanyCode, gTicket.Unit_Code, usage)
        productOperationView.CurrencyId = productOperation.CurrencyId
        productOperationView.ApplicationId = productOperation.ApplicationId
        productOperationView.DataCarrierId = productOperation.DataCarrierId
        productOperationView.StringRepresentation = GGlobal.MyGData.GetLabel(gTicket)
		productOperationView.PrimaryShortStringRepresentation = GGlobal.MyGData.GetLabel(gTicket)
		productOperationView.SecondaryShortStringRepresentation = String.Empty
        productOperationView.Quantity = productOperation.Quantity
        productOperationView.QuantityPerMainProduct = productOperation.QuantityPerMainProduct
        productOperationView.SourceId = productOperation.SourceId
        productOperationView.SourceParameterIds = productOperation.SourceParameterIds
        productOperationView.Type = productOperation.Type
        productOperationView.MainProductOperationId = productOperation.MainProductOperationId
        productOperationView.OrderVoucher = productOperation.OrderVoucher
        productOperationView.Deposit = productOperation.Deposit

        Dim validationView As ValidationView
        ' Deposit validation sees the fully copied view; a failing result clears Deposit, while a
        ' Nothing result keeps the requested value.
        validationView = ProductOperationServiceManager.MyInstance.ValidateDeposit(login, shift, transaction, productOperationView)
        If validationView IsNot Nothing Then
            If Not validationView.Value Then
                productOperationView.Deposit = False
            End If
        End If

        ' The start date is copied before SetProductValidityEndDate so that call sees it on the
        ' view.
        productOperationView.ValidityStartDate = productOperation.ValidityStartDate
		ProductOperationServiceManager.MyInstance.SetProductValidityEndDate(login, shift, transaction, productOperationView)

		' Price fields are reset before pricing, so a SetProductUnitPrice call that fails or
		' changes nothing leaves a unit price of 0.
		productOperationView.NoUnitPrice = False
		productOperationView.UnitPrice = 0D

        validationView = ProductOperationServiceManager.MyInstance.SetProductUnitPrice(login, shift, transaction, productOperationView)
        If validationView IsNot Nothing Then
            If Not validationView.Value Then
                productOperationView.UnitPrice = 0D
            End If
        End If

		' The amount is always recomputed from the final unit price, so a failed pricing gives an
		' amount of 0.
		productOperationView.Amount = productOperationView.Quantity * productOperationView.UnitPrice

		' A positive quantity per main product scales the amount again: quantity 2 at unit price
		' 15 with 3 per main product gives 90, and with 0 per main product it stays 30.
		If productOperationView.QuantityPerMainProduct > 0 Then
			productOperationView.Amount *= productOperationView.QuantityPerMainProduct
		End If

		Return productOperationView
	End Function

	''' <summary>
	''' Converts a stored sale operation into a product view; Nothing, payment, reversal and
	''' transaction operations return Nothing. Amount and unit price come from the stored operation
	''' and are not recalculated.
	''' </summary>
	Friend Function GetProductOperationViewFrom(ByVal login As LoginView, ByVal gsOperation As GSale.GSOperation) As ProductOperationView
        If gsOperation Is Nothing OrElse gsOperation.OperationType = GSale.GDeclaration.EOperation.Payment OrElse gsOperation.OperationType = GSale.GDeclaration.EOperation.Reversal OrElse gsOperation.OperationType = GSale.GDeclaration.EOperation.Transaction Then
            Return Nothing
        End If
		Dim productOperationView As New ProductOperationView

		' Cancel operations become DeletedProduct lines and every other accepted operation becomes
		' AddedProduct.
		If GGlobal.MyGSale.IsCancelOperation(gsOperation.OperationType) Then
			productOperationView.Type = ProductOperationTypeEnum.DeletedProduct
		Else
			productOperationView.Type = ProductOperationTypeEnum.AddedProduct
		End If

		productOperationView.OrderVoucher = GGlobal.MyGSale.IsVoucherOperation(gsOperation.OperationType)
		productOperationView.Id = gsOperation.InternalRef.ToString
		If (gsOperation.ClientCode.Value.Length > 0) Then
			productOperationView.B2CCustomerId = GBasic.GGBasic.FormatId(gsOperation.ClientCompanyCode, gsOperation.ClientCode)
		End If
		productOperationView.CurrencyId = GBasic.GGBasic.FormatId(gsOperation.CompanyCode, gsOperation.CurrencyCode)
		productOperationView.StringRepresentation = GGlobal.MyGData.GetLabel(gsOperation)
		productOperationView.PrimaryShortStringRepresentation = GGlobal.MyGData.GetLabel(gsOperation)

		productOperationView.MainProductOperationId = String.Empty
		' A positive main internal reference marks a linked product; otherwise
		' MainProductOperationId stays empty, not Nothing.
		If gsOperation.MainInternalRef > 0 Then
			productOperationView.MainProductOperationId = gsOperation.MainInternalRef.ToString
		End If

        productOperationView.Deposit = gsOperation.Deposit.Value

		productOperationView.Amount = gsOperation.CurrencyAmount.Value
		productOperationView.PriceCategoryId = GBasic.GGBasic.FormatId(gsOperation.CompanyCode, gsOperation.PriceGroupCode)
		productOperationView.Quantity = gsOperation.Quantity
		productOperationView.QuantityPerMainProduct = gsOperation.LinkQuantity
		productOperationView.UnitPrice = gsOperation.TicketPrice.Value
		productOperationView.NoUnitPrice = False

		productOperationView.ValidityStartDate = gsOperation.StartValidityDate.Value
		productOperationView.ValidityEndDate = gsOperation.EndValidityDate.Value
		' ValidityEndDate still receives the raw stored value, so callers must check
		' NoValidityEndDate to tell a missing end date.
		If gsOperation.EndValidityDate.DateIsNull() Then
			productOperationView.NoValidityEndDate = True
		Else
			productOperationView.NoValidityEndDate = False
		End If
		' Without a price group code the key stays Nothing and the ticket is looked up without a
		' price category.
		Dim priceGroupMainKey As String = Nothing
		If Not String.IsNullOrEmpty(gsOperation.PriceGroupCode.Value) Then
			priceGroupMainKey = GBasic.GGBasic.FormatId(gsOperation.CompanyCode, gsOperation.PriceGroupCode)
		End If

        ' The ticket id is built from the operation's ticket company code, code and minimum unit.
        Dim gTicket As GData.GTicket = GetGTicket(priceGroupMainKey, GBasic.GGBasic.FormatId(gsOperation.TicketCompanyCode, gsOperation.TicketCode, gsOperation.TicketMinUnit))
        If Not gTicket Is Nothing Then
			' A linked product that is not a caution gets a six-part ProductId: the main ticket's
			' company code, code and minimum unit, then this ticket's company code, code and
			' usage. If the main operation or its ticket is not found, ProductId stays unset.
			If (gsOperation.MainInternalRef > 0 AndAlso gsOperation.CautionInternalRef = 0) Then
				Dim gsMainOperation As New Global.GSale.GSOperation
				If GGlobal.MyGSale.FindSOperationFromSCashState(gsOperation.CompanyCode, gsOperation.SCashState_InternalRef,
																gsOperation.MainInternalRef, gsMainOperation) Then
					Dim mainTicket As GData.GTicket = GetGTicket(Nothing, GBasic.GGBasic.FormatId(gsMainOperation.TicketCompanyCode, gsMainOperation.TicketCode, gsMainOperation.TicketMinUnit))
					If Not mainTicket Is Nothing Then
						productOperationView.ProductId = GBasic.GGBasic.FormatId(mainTicket.CompanyCode, mainTicket.Code, mainTicket.MinUnit, gTicket.CompanyCode, gTicket.Code, gsOperation.Usage)
					End If
				End If
			Else
				' A stand-alone product gets a three-part id: ticket company code, code and usage.
				productOperationView.ProductId = GBasic.GGBasic.FormatId(gTicket.CompanyCode, gTicket.Code, gsOperation.Usage)
			End If

			productOperationView.ProductCategoryId = GBasic.GGBasic.FormatId(gTicket.ProductType_CompanyCode, gTicket.ProductType_Code)
			productOperationView.ConsumerCategoryId = GBasic.GGBasic.FormatId(gTicket.CustomerType_CompanyCode, gTicket.CustomerType_Code)
			productOperationView.ValidityCategoryId = GBasic.GGBasic.FormatId(gTicket.Unit_CompanyCode, gTicket.Unit_Code, gsOperation.Usage)
		Else
			'deleted product
			productOperationView.ProductId = GBasic.GGBasic.FormatId(gsOperation.TicketCompanyCode, gsOperation.TicketCode, gsOperation.Usage)
			' With no ticket found, the id falls back to the operation's own ticket codes and all
			' category ids are cleared.
			productOperationView.ProductCategoryId = Nothing
			productOperationView.ConsumerCategoryId = Nothing
			productOperationView.ValidityCategoryId = Nothing
		End If

		Return productOperationView
	End Function

    ''' <summary>
    ''' These module fields are shared process-wide; the logo, footer and e-mail body each sit next
    ''' to a Boolean flag that starts False, while the strings start empty and the logo and font
    ''' start as Nothing.
    ''' </summary>
    Private PersonalLogo As Byte() = Nothing
    Private PersonalLogoInitialised As Boolean = False
    Private InvoiceFooterString As String = String.Empty
    Private IsInvoiceFooterLoaded As Boolean = False
    Private MultiLang As Boolean = False
    Private InvoiceEMailBodyString As String = String.Empty
    Private IsInvoiceEMailBodyLoaded As Boolean = False
    Private footerFont As System.Drawing.Font = Nothing

End Module
