' Builds the product operations that a cash desk adds when an access-control permission on a data
' carrier is cancelled, reloaded or refunded. Each of the three builders copies display and
' deposit data from a template operation, then walks the attribute list to fill in customer, price
' category, product, credit and start date. It then looks up the ticket to derive the product and
' category ids, and hands the operation to GProductOperationService for validity end date and,
' when reloading or refunding, unit price. Every builder first clears the B2B customer and voucher
' held on the DataCarrierFeature singletons and may set them again from a B2B customer attribute,
' so the most recent call decides what they hold. Cancellation can also expand into one entry per
' linked permission, or add a loyalty-miles entry. Reloading and refunding also read class fields
' (_unitPriceFound, _lastFoundProduct, _lastFoundCredit) that must be set before the call.
Imports GBasic
Imports GCard
Imports GData
Imports GGCLient
Imports GSale
Imports GSDControl
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports SkiData.Resources

Namespace AccessControl
    Partial Public Class GDataCarrierService
        Inherits DataCarrierService

#Region "Constants"
#End Region

#Region "Fields"
#End Region

#Region "Methods"

#Region "B2BCustomer"

        ''' <summary>
        ''' Returns one of three results: the linked group of cancellations, Nothing when a linked
        ''' permission does not resolve to exactly one sale operation, or a single cancellation
        ''' optionally followed by a loyalty-miles entry.
        ''' </summary>
        Private Function GetProductOperationsFromAccessControlPermissionCancellation(
               ByVal login As LoginView,
               ByVal shift As ShiftView,
               ByVal transaction As TransactionView,
               ByVal productOperation As ProductOperationView,
               ByVal dataCarrier As DataCarrierView,
               ByVal permissionIndex As Integer,
               ByVal permission As PermissionView,
               ByVal attributes() As AttributeView) As ProductOperationView()
            ' These collections outlive the linked branch: the loyalty check near the end reads
            ' lGCollectionGSOperation, which stays empty when the "UPID" lookup below fails.
            Dim lGCollectionGSOperation As New GCollectionGSOperation
            Dim lDicoOperator As New Dictionary(Of GSOperation, Integer)
            Dim lMoreInfo As New GMoreInfo
            Dim lProductOperationsToAdd As New List(Of ProductOperationView)
            ' The "UPID" more-info record for the company must be found before sale operations can
            ' be matched to the permission id.
            If lMoreInfo.Find(New GBasic.GBString(login.CompanyId), New GBasic.GBString("UPID")) Then
                ' The linked branch needs exactly one matching sale operation, and it must not
                ' itself be a link operation. The collection is indexed from 1, as the Count = 1
                ' check followed by item (1) shows.
                If GGlobal.MyGSale.FindSOperationsFromMoreInfo(lMoreInfo, New GBasic.GBString(permission.Id), lGCollectionGSOperation, lDicoOperator) AndAlso
                lGCollectionGSOperation.Count = 1 AndAlso
             Not GGlobal.MyGSale.IsLinkOperation(lGCollectionGSOperation(1).OperationType) Then
                    Dim lGSOperation As GSOperation = lGCollectionGSOperation(1)
                    ' The first id is the company combined with the operation's price group; the
                    ' second is ticket company, code and minimum unit.
                    Dim lTicket As GTicket = HelperModule.GetGTicket(GGBasic.FormatId(New GBasic.GBString(login.CompanyId), lGSOperation.PriceGroupCode),
                                              GGBasic.FormatId(lGSOperation.TicketCompanyCode, lGSOperation.TicketCode, lGSOperation.TicketMinUnit))
                    ' Only tickets flagged LinkedCancelable expand into a group; any other ticket
                    ' falls through to the single-cancellation path below.
                    If lTicket IsNot Nothing AndAlso lTicket.LinkedCancelable.Value() Then

                        ' One id is shared by the whole group. The entry for the main sale
                        ' operation takes it as its own Id, and every other entry points to it
                        ' through MainProductOperationId.
                        Dim lMainProductOperationId As Guid = Guid.NewGuid
                        ' Keys are data carrier ids, and each maps to the permission ids on that
                        ' carrier that belong to the link.
                        Dim lTicketLinksByUPID As Dictionary(Of String, List(Of String)) = GGlobal.MyGSale.GetTicketAndLinkTicketPermissionInformationFromUPID(login.CompanyId, permission.Id)
                        If lTicketLinksByUPID IsNot Nothing Then
                            For Each lDataCarrierId As String In lTicketLinksByUPID.Keys
                                For Each lPermissionId As String In lTicketLinksByUPID(lDataCarrierId)
                                    Dim lSingleLinkedLCollectionGSOperation As New GCollectionGSOperation
                                    Dim lSingleLinkedLDicoOperator As New Dictionary(Of GSOperation, Integer)
                                    ' A single unresolved linked permission aborts the whole
                                    ' cancellation, so the caller receives Nothing and not a
                                    ' partial list.
                                    If Not GGlobal.MyGSale.FindSOperationsFromMoreInfo(lMoreInfo, New GBasic.GBString(lPermissionId), lSingleLinkedLCollectionGSOperation, lSingleLinkedLDicoOperator) OrElse
                                            lSingleLinkedLCollectionGSOperation.Count <> 1 Then
                                        Return Nothing
                                    End If

                                    Dim lSingleLinkedProductOperationView As ProductOperationView = HelperModule.GetProductOperationViewFrom(login, lSingleLinkedLCollectionGSOperation(1))

                                    ' Example: when the main operation has InternalRef 17, the
                                    ' linked entry with InternalRef 17 gets the shared id, and an
                                    ' entry with InternalRef 18 gets a fresh id plus
                                    ' MainProductOperationId set to the shared id.
                                    If lSingleLinkedLCollectionGSOperation(1).InternalRef = lGSOperation.InternalRef Then
                                        lSingleLinkedProductOperationView.Id = lMainProductOperationId.ToString()
                                    Else
                                        lSingleLinkedProductOperationView.Id = Guid.NewGuid.ToString()
                                        lSingleLinkedProductOperationView.MainProductOperationId = lMainProductOperationId.ToString()
                                    End If

                                    lSingleLinkedProductOperationView.Type = ProductOperationTypeEnum.Cancellation
                                    lSingleLinkedProductOperationView.Quantity = 1
                                    ' Quantity is forced to 1, so Amount equals the unit price
                                    ' taken from the sale operation view.
                                    lSingleLinkedProductOperationView.Amount = lSingleLinkedProductOperationView.Quantity * lSingleLinkedProductOperationView.UnitPrice
                                    lSingleLinkedProductOperationView.NoUnitPrice = False
                                    lSingleLinkedProductOperationView.DataCarrierId = lDataCarrierId
                                    lSingleLinkedProductOperationView.SourceId = "CancellationByCard"
                                    ' Here the parameter is the linked permission id, whereas the
                                    ' single-cancellation path stores the permission index.
                                    lSingleLinkedProductOperationView.SourceParameterIds = New String() {lPermissionId}
                                    lProductOperationsToAdd.Add(lSingleLinkedProductOperationView)
                                Next
                            Next
                        End If

                        ' The values are cleared first so that a customer or voucher from an
                        ' earlier card is not carried over. In this branch only the B2B customer
                        ' attribute is read; B2C, price category and price attributes are ignored.
                        DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing
                        DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing
                        For Each lAttribute As AttributeView In attributes
                            Select Case lAttribute.AttributeTypeId
                                Case _cB2BCustomerId
                                    Dim lB2BCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                                    If lB2BCustomerId IsNot Nothing AndAlso lB2BCustomerId.Id <> _cNoneId Then
                                        DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerFeature.GB2BCustomerService.MyInstance.GetB2BCustomer(login, lB2BCustomerId.Id)
                                        If permission.Voucher IsNot Nothing AndAlso
                                   permission.Voucher.Length > 0 Then
                                            DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = permission.Voucher
                                        End If
                                    End If
                            End Select
                        Next
                        ' Returning here skips the single cancellation and the loyalty-miles
                        ' handling further down.
                        Return lProductOperationsToAdd.ToArray()
                    End If

                End If
            End If

            ' This is the fallback path, taken when UPID is not found, the match count is not 1,
            ' the operation is a link, or the ticket is missing or not linked-cancelable.
            Dim lProductOperation As New ProductOperationView
            lProductOperation.Type = ProductOperationTypeEnum.Cancellation
            ' The class field _unitPriceFound decides this flag; it must be set before this method
            ' runs.
            lProductOperation.NoUnitPrice = Not _unitPriceFound
            lProductOperation.Deposit = productOperation.Deposit
            lProductOperation.OrderVoucher = False
            lProductOperation.NoValidityEndDate = True
            lProductOperation.Quantity = 1
            ' The short representation falls back to the full one when the template has none.
            lProductOperation.PrimaryShortStringRepresentation = CStr(IIf(String.IsNullOrEmpty(productOperation.PrimaryShortStringRepresentation), productOperation.StringRepresentation, productOperation.PrimaryShortStringRepresentation))
            lProductOperation.StringRepresentation = productOperation.StringRepresentation

            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing
            DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing
            ' When an attribute type appears more than once, the later one overwrites the earlier.
            For Each lAttribute As AttributeView In attributes
                Select Case lAttribute.AttributeTypeId
                    Case _cB2CCustomerId
                        Dim lB2CCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2CCustomerId IsNot Nothing AndAlso lB2CCustomerId.Id <> _cNoneId Then
                            lProductOperation.B2CCustomerId = lB2CCustomerId.Id
                        Else
                            lProductOperation.B2CCustomerId = Nothing
                        End If

                    Case _cB2BCustomerId
                        Dim lB2BCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2BCustomerId IsNot Nothing AndAlso lB2BCustomerId.Id <> _cNoneId Then
                            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerFeature.GB2BCustomerService.MyInstance.GetB2BCustomer(login, lB2BCustomerId.Id)
                            If permission.Voucher IsNot Nothing AndAlso
                               permission.Voucher.Length > 0 Then
                                DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = permission.Voucher
                            End If
                        End If
                    Case _cPriceCategoryId
                        Dim lPriceCategoryId As ListItemView = CType(lAttribute.Value, ListItemView)
                        ' A present attribute with a null value falls back to the logged-in
                        ' company's price group. If no price category attribute exists at all,
                        ' PriceCategoryId stays unset for the ticket lookup.
                        If lPriceCategoryId IsNot Nothing Then
                            lProductOperation.PriceCategoryId = lPriceCategoryId.Id
                        Else
                            If login IsNot Nothing Then
                                Dim lCompany As GCompany = HelperModule.GetGCompany(login.CompanyId)
                                If lCompany IsNot Nothing Then
                                    lProductOperation.PriceCategoryId = GGBasic.FormatId(lCompany.PriceGroup_CompanyCode, lCompany.PriceGroup_Code)
                                End If
                            End If
                        End If

                    Case _cValidityStartDateId
                        ' CDate throws when the value cannot be converted to a date.
                        lProductOperation.ValidityStartDate = CDate(lAttribute.Value)

                    Case _cCancellationPriceId
                        ' Amount is only set when this attribute is present; nothing later in this
                        ' path recomputes it.
                        lProductOperation.UnitPrice = CDec(lAttribute.Value)
                        lProductOperation.Amount = lProductOperation.Quantity * lProductOperation.UnitPrice

                End Select
            Next

            ' The ticket id uses the permission's ticket company, code and usage, priced under the
            ' category chosen above.
            Dim lLoadedTicket As GTicket = HelperModule.GetGTicket(lProductOperation.PriceCategoryId, GGBasic.FormatId(New GBasic.GBString(permission.TicketCompanyCode), New GBasic.GBString(permission.TicketCode), permission.TicketUsage))

            If lLoadedTicket IsNot Nothing Then
                ' All four ids are left unset when no ticket is found.
                lProductOperation.ProductId = GGBasic.FormatId(lLoadedTicket.CompanyCode, lLoadedTicket.Code, permission.TicketUsage)
                lProductOperation.ProductCategoryId = GGBasic.FormatId(lLoadedTicket.ProductType_CompanyCode, lLoadedTicket.ProductType_Code)
                lProductOperation.ConsumerCategoryId = GGBasic.FormatId(lLoadedTicket.CustomerType_CompanyCode, lLoadedTicket.CustomerType_Code)
                lProductOperation.ValidityCategoryId = GGBasic.FormatId(lLoadedTicket.Unit_CompanyCode, lLoadedTicket.Unit_Code, permission.TicketUsage)
            End If

            ' This runs after the ticket ids are filled in, so the service sees the complete
            ' product data.
            GProductOperationService.MyInstance.SetProductValidityEndDate(login, shift, transaction, lProductOperation)
            lProductOperation.CurrencyId = GGBasic.FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)
            lProductOperation.DataCarrierId = dataCarrier.Id
            lProductOperation.SourceId = "CancellationByCard"
            ' The permission's position on the carrier is stored as text; for example, index 2
            ' becomes {"2"}.
            lProductOperation.SourceParameterIds = New String() {permissionIndex.ToString()}

            lProductOperationsToAdd.Add(lProductOperation)

            Dim lLoyaltyCardNumber As String = String.Empty
            ' The first matched sale operation is used even when the UPID lookup returned more
            ' than one, because this check only needs Count > 0.
            If lGCollectionGSOperation.Count > 0 AndAlso
               IsLoyaltyMilesOperation(lGCollectionGSOperation(1), lLoyaltyCardNumber) Then
                ' When no loyalty card is shown, or another card is shown, the code tries to load
                ' the card's badge history by serial number and display it. Any error text is
                ' discarded.
                If GGlobal.MyGCard.MLoyaltyCard.Card Is Nothing OrElse
                   CType(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber <> lLoyaltyCardNumber Then
                    Dim lBadgeHisto As New GBadgeHisto
                    If GGlobal.MyGClient.FindBadgeHistoFromSerialNumber(lGCollectionGSOperation(1).CompanyCode, New GBasic.GBString(lLoyaltyCardNumber), True, lBadgeHisto) Then
                        Dim lError As New GBasic.GBString

                        GGlobal.MyGCard.MLoyaltyCard.ShowLoyaltyCard(lBadgeHisto, lError)
                    End If
                End If
                ' Checked again because the display attempt above may not have produced the
                ' expected card. In that case no loyalty entry is added.
                If GGlobal.MyGCard.MLoyaltyCard.Card IsNot Nothing AndAlso
                   CType(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber = lLoyaltyCardNumber Then
                    Dim lDebitParameter As GBCard.GDebitParameter = New GBCard.GDebitParameter()
                    ' The debit request covers one credit unit of the original sale operation, in
                    ' that operation's price group.
                    Dim lSoldProduct As GBCard.GSoldProduct = HelperModule.InitDebitParameterWithSaleOperation(lGCollectionGSOperation(1))
                    lDebitParameter.PriceGroupCode.Value = lGCollectionGSOperation(1).PriceGroupCode.Value
                    lDebitParameter.PriceGroupCompanyCode.Value = lGCollectionGSOperation(1).CompanyCode.Value
                    lDebitParameter.CreditUnit = 1
                    lDebitParameter.SoldProducts.Add(lSoldProduct, Nothing, Nothing, Nothing)
                    ' This changes the caller's transaction, pointing its data carrier at the
                    ' loyalty card number.
                    transaction.DataCarrierId = lLoyaltyCardNumber

                    ' The management model fills in DebitUnit and the debit ticket company, code
                    ' and usage that the code below matches on.
                    CType(GGlobal.MyGCard.MLoyaltyCard.ManagementModel, GBCard.GCardManagementModel).GetDebitParameterBeforePayment(CType(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard), lDebitParameter)

                    Dim lLoyaltyProductOperationView As ProductOperationView = Nothing
                    ' A positive DebitUnit means miles were debited. The code finds the original
                    ' transaction and all of its operations, then picks the one that sold the
                    ' debit ticket.
                    If lDebitParameter.DebitUnit > 0 Then
                        Dim lGSOperation As New GSOperation()
                        GGlobal.MyGSale.FindSOperationTransaction(lGCollectionGSOperation(1).CompanyCode, lGCollectionGSOperation(1).SCashState_InternalRef, lGCollectionGSOperation(1).TransactionCode, lGSOperation)
                        Dim lGSOperations As New List(Of GSOperation)()
                        GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(lGSOperation.CompanyCode, lGSOperation.SCashState_InternalRef, lGSOperation.TransactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.CenterCashStateOrLockKeyOrTransactionNumberRotationOrTerminalCashStateChangeNumberOrTransactionCode, lGSOperations)
                        If lGSOperations IsNot Nothing AndAlso lGSOperations.Count > 0 Then
                            For Each lSOperation As GSOperation In lGSOperations
                                If lSOperation.TicketCompanyCode.Value = lDebitParameter.DebitTicketCompanyCode.Value AndAlso
                               lSOperation.TicketCode.Value = lDebitParameter.DebitTicketCode.Value AndAlso
                               lSOperation.Usage = lDebitParameter.DebitTicketUsage Then
                                    lLoyaltyProductOperationView = HelperModule.GetProductOperationViewFrom(login, lSOperation)
                                    ' Only the first operation matching ticket company, code and
                                    ' usage is used.
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' No entry is added when nothing was debited or no matching operation was
                    ' found.
                    If lLoyaltyProductOperationView IsNot Nothing Then
                        lLoyaltyProductOperationView.Id = Guid.NewGuid().ToString()
                        lLoyaltyProductOperationView.Type = ProductOperationTypeEnum.Cancellation
                        lLoyaltyProductOperationView.Quantity = 1
                        lLoyaltyProductOperationView.Amount = lLoyaltyProductOperationView.Quantity * lLoyaltyProductOperationView.UnitPrice
                        lLoyaltyProductOperationView.NoUnitPrice = False
                        lLoyaltyProductOperationView.DataCarrierId = dataCarrier.Id
                        lLoyaltyProductOperationView.SourceId = "CancellationByCard"
                        ' Unlike the main cancellation, the loyalty entry references the
                        ' permission id and not its index.
                        lLoyaltyProductOperationView.SourceParameterIds = New String() {permission.Id}
                        lProductOperationsToAdd.Add(lLoyaltyProductOperationView)
                    End If
                End If
            End If

            Return lProductOperationsToAdd.ToArray()
        End Function

        ''' <summary>
        ''' Reports whether the sale operation carries a loyalty card number under the "LMCRD" sale
        ''' more-info, and returns that number through the ByRef argument.
        ''' </summary>
        Private Function IsLoyaltyMilesOperation(sope As GSOperation, ByRef LoyaltyCardNumber As String) As Boolean
            ' The argument is reset first, so callers see an empty string whenever False is
            ' returned.
            LoyaltyCardNumber = String.Empty
            ' Operations without a client code are never treated as loyalty operations.
            If String.IsNullOrEmpty(sope.ClientCode.Value) Then Return False
            Dim lListOfGSMoreInfos As New List(Of GSSaleMoreInfo)
            If sope.FindAllSSaleMoreInfos(lListOfGSMoreInfos, False, New GBasic.GBString("LMCRD"), 0S) AndAlso
               lListOfGSMoreInfos.Count > 0 Then
                ' Only the first matching more-info is used when several exist.
                LoyaltyCardNumber = lListOfGSMoreInfos(0).Info.Value
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Builds exactly one reloading operation. The amount is the priced unit times the credit
        ''' stored in _lastFoundCredit.
        ''' </summary>
        Private Function GetProductOperationsFromAccessControlPermissionReloading(
                      ByVal login As LoginView,
                      ByVal shift As ShiftView,
                      ByVal transaction As TransactionView,
                      ByVal productOperation As ProductOperationView,
                      ByVal dataCarrier As DataCarrierView,
                      ByVal permissionIndex As Integer,
                      ByVal permission As PermissionView,
                      ByVal attributes() As AttributeView) As ProductOperationView()
            Dim lProductOperation As New ProductOperationView
            lProductOperation.Type = ProductOperationTypeEnum.Reloading
            lProductOperation.NoUnitPrice = Not _unitPriceFound
            lProductOperation.Deposit = productOperation.Deposit
            lProductOperation.OrderVoucher = False
            lProductOperation.NoValidityEndDate = True
            lProductOperation.Quantity = 1
            lProductOperation.PrimaryShortStringRepresentation = CStr(IIf(String.IsNullOrEmpty(productOperation.PrimaryShortStringRepresentation), productOperation.StringRepresentation, productOperation.PrimaryShortStringRepresentation))
            lProductOperation.StringRepresentation = productOperation.StringRepresentation

            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing
            DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing
            ' This stays Nothing unless a reloading product attribute supplies it, and in that
            ' case the ticket lookup receives Nothing.
            Dim lProductId As String = Nothing
            For Each lAttribute As AttributeView In attributes
                Select Case lAttribute.AttributeTypeId
                    Case _cB2CCustomerId
                        Dim lB2CCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2CCustomerId IsNot Nothing AndAlso lB2CCustomerId.Id <> _cNoneId Then
                            lProductOperation.B2CCustomerId = lB2CCustomerId.Id
                        Else
                            lProductOperation.B2CCustomerId = Nothing
                        End If

                    Case _cB2BCustomerId
                        Dim lB2BCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2BCustomerId IsNot Nothing AndAlso lB2BCustomerId.Id <> _cNoneId Then
                            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerFeature.GB2BCustomerService.MyInstance.GetB2BCustomer(login, lB2BCustomerId.Id)
                            If permission.Voucher IsNot Nothing AndAlso
                               permission.Voucher.Length > 0 Then
                                DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = permission.Voucher
                            End If
                        End If
                    Case _cPriceCategoryId
                        Dim lPriceCategoryId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lPriceCategoryId IsNot Nothing Then
                            lProductOperation.PriceCategoryId = lPriceCategoryId.Id
                        Else
                            If login IsNot Nothing Then
                                Dim lCompany As GCompany = HelperModule.GetGCompany(login.CompanyId)
                                If lCompany IsNot Nothing Then
                                    lProductOperation.PriceCategoryId = GGBasic.FormatId(lCompany.PriceGroup_CompanyCode, lCompany.PriceGroup_Code)
                                End If
                            End If
                        End If
                    Case _cReloadingProductId
                        Dim lProduct As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lProduct IsNot Nothing Then
                            lProductId = lProduct.Id
                        End If
                    Case _cReloadUnitId
                        ' The reload unit is copied only for products priced per unit with a
                        ' multiplicator; it depends on _lastFoundProduct being set before the
                        ' call, not on the order of the attributes.
                        If _lastFoundProduct IsNot Nothing AndAlso
                     _lastFoundProduct.PriceMode = GData.GDeclaration.ETicketPriceMode.UnitPrice_WithMultiplicator_DirectOrder Then
                            lProductOperation.VariableValue = CInt(lAttribute.Value)
                        End If
                    Case _cValidityStartDateId
                        lProductOperation.ValidityStartDate = CDate(lAttribute.Value)

                End Select
            Next

            Dim lLoadedTicket As GTicket = HelperModule.GetGTicket(lProductOperation.PriceCategoryId, lProductId)

            If lLoadedTicket IsNot Nothing Then
                ' The validity unit comes from the selected product id, not from the permission's
                ' ticket usage as in cancellation.
                lProductOperation.ProductId = GGBasic.FormatId(lLoadedTicket.CompanyCode, lLoadedTicket.Code, GGBasic.GetValidityUnitFromId(lProductId))
                lProductOperation.ProductCategoryId = GGBasic.FormatId(lLoadedTicket.ProductType_CompanyCode, lLoadedTicket.ProductType_Code)
                lProductOperation.ConsumerCategoryId = GGBasic.FormatId(lLoadedTicket.CustomerType_CompanyCode, lLoadedTicket.CustomerType_Code)
                lProductOperation.ValidityCategoryId = GGBasic.FormatId(lLoadedTicket.Unit_CompanyCode, lLoadedTicket.Unit_Code, GGBasic.GetValidityUnitFromId(lProductId))
            End If
            lProductOperation.CurrencyId = GGBasic.FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)

            GProductOperationService.MyInstance.SetProductValidityEndDate(login, shift, transaction, lProductOperation)
            ' The unit price is set after the validity end date, which in turn comes after all ids
            ' and the currency are filled in.
            GProductOperationService.MyInstance.SetProductUnitPrice(login, shift, transaction, lProductOperation)
            ' Amount uses _lastFoundCredit instead of Quantity; for example, unit price 2.50 with
            ' a credit of 4 gives 10.00.
            lProductOperation.Amount = lProductOperation.UnitPrice * _lastFoundCredit
            lProductOperation.DataCarrierId = dataCarrier.Id
            lProductOperation.SourceId = "ReloadingByCard"
            lProductOperation.SourceParameterIds = New String() {permissionIndex.ToString()}

            Return New ProductOperationView() {lProductOperation}
        End Function

        ''' <summary>
        ''' Builds exactly one refund operation. Its unit price and amount are negative multiples of
        ''' the catalog price, scaled by the credit attribute.
        ''' </summary>
        Private Function GetProductOperationsFromAccessControlPermissionRefund(
                      ByVal login As LoginView,
                      ByVal shift As ShiftView,
                      ByVal transaction As TransactionView,
                      ByVal productOperation As ProductOperationView,
                      ByVal dataCarrier As DataCarrierView,
                      ByVal permissionIndex As Integer,
                      ByVal permission As PermissionView,
                      ByVal attributes() As AttributeView) As ProductOperationView()
            Dim lProductOperation As New ProductOperationView
            lProductOperation.Type = ProductOperationTypeEnum.Refund
            lProductOperation.NoUnitPrice = Not _unitPriceFound
            lProductOperation.Deposit = productOperation.Deposit
            lProductOperation.OrderVoucher = False
            lProductOperation.NoValidityEndDate = True
            lProductOperation.Quantity = 1
            lProductOperation.PrimaryShortStringRepresentation = CStr(IIf(String.IsNullOrEmpty(productOperation.PrimaryShortStringRepresentation), productOperation.StringRepresentation, productOperation.PrimaryShortStringRepresentation))
            lProductOperation.StringRepresentation = productOperation.StringRepresentation

            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing
            DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing
            Dim lProductId As String = Nothing
            For Each lAttribute As AttributeView In attributes
                Select Case lAttribute.AttributeTypeId
                    Case _cB2CCustomerId
                        Dim lB2CCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2CCustomerId IsNot Nothing AndAlso lB2CCustomerId.Id <> _cNoneId Then
                            lProductOperation.B2CCustomerId = lB2CCustomerId.Id
                        Else
                            lProductOperation.B2CCustomerId = Nothing
                        End If

                    Case _cB2BCustomerId
                        Dim lB2BCustomerId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lB2BCustomerId IsNot Nothing AndAlso lB2BCustomerId.Id <> _cNoneId Then
                            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerFeature.GB2BCustomerService.MyInstance.GetB2BCustomer(login, lB2BCustomerId.Id)
                            If permission.Voucher IsNot Nothing AndAlso
                               permission.Voucher.Length > 0 Then
                                DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = permission.Voucher
                            End If
                        End If
                    Case _cPriceCategoryId
                        Dim lPriceCategoryId As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lPriceCategoryId IsNot Nothing Then
                            lProductOperation.PriceCategoryId = lPriceCategoryId.Id
                        Else
                            If login IsNot Nothing Then
                                Dim lCompany As GCompany = HelperModule.GetGCompany(login.CompanyId)
                                If lCompany IsNot Nothing Then
                                    lProductOperation.PriceCategoryId = GGBasic.FormatId(lCompany.PriceGroup_CompanyCode, lCompany.PriceGroup_Code)
                                End If
                            End If
                        End If
                    Case _cRefundProductId
                        Dim lProduct As ListItemView = CType(lAttribute.Value, ListItemView)
                        If lProduct IsNot Nothing Then
                            lProductId = lProduct.Id
                        End If
                    Case _cCreditId
                        ' The credit is stored as a negative value, so a credit of 3 becomes -3
                        ' and turns the later price into a refund.
                        lProductOperation.VariableValue = -1 * CDbl(lAttribute.Value)
                End Select
            Next

            Dim lLoadedTicket As GTicket = HelperModule.GetGTicket(lProductOperation.PriceCategoryId, lProductId)

            If lLoadedTicket IsNot Nothing Then
                lProductOperation.ProductId = GGBasic.FormatId(lLoadedTicket.CompanyCode, lLoadedTicket.Code, GGBasic.GetValidityUnitFromId(lProductId))
                lProductOperation.ProductCategoryId = GGBasic.FormatId(lLoadedTicket.ProductType_CompanyCode, lLoadedTicket.ProductType_Code)
                lProductOperation.ConsumerCategoryId = GGBasic.FormatId(lLoadedTicket.CustomerType_CompanyCode, lLoadedTicket.CustomerType_Code)
                lProductOperation.ValidityCategoryId = GGBasic.FormatId(lLoadedTicket.Unit_CompanyCode, lLoadedTicket.Unit_Code, GGBasic.GetValidityUnitFromId(lProductId))
            End If
            ' The refund is always valid from today; no start-date attribute is read here.
            lProductOperation.ValidityStartDate = Date.Today

            lProductOperation.CurrencyId = GGBasic.FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)

            GProductOperationService.MyInstance.SetProductValidityEndDate(login, shift, transaction, lProductOperation)
            ' This amount uses the price from before SetProductUnitPrice and is replaced at the
            ' end of the method.
            lProductOperation.Amount = lProductOperation.Quantity * lProductOperation.UnitPrice
            lProductOperation.DataCarrierId = dataCarrier.Id
            lProductOperation.SourceId = "RefundByCard"
            lProductOperation.SourceParameterIds = New String() {permissionIndex.ToString()}
            GProductOperationService.MyInstance.SetProductUnitPrice(login, shift, transaction, lProductOperation)

            ' Example: a catalog unit price of 5 with a credit of 3 gives VariableValue -3, so
            ' UnitPrice becomes -15 and Amount becomes -15, since Quantity is 1.
            lProductOperation.UnitPrice = lProductOperation.VariableValue * lProductOperation.UnitPrice
            lProductOperation.Amount = lProductOperation.UnitPrice

            Return New ProductOperationView() {lProductOperation}
        End Function

#End Region

#End Region

    End Class
End Namespace
