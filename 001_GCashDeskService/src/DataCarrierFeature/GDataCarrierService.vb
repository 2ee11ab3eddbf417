' Links a scanned data carrier (a badge) to the current cash-desk transaction or to one product
' operation, and derives miles sale lines and miles history from it.
' UpdateTransactionFromDataCarrier looks up the badge record, its client and an optional B2B
' customer. It checks the pending sale operation and any badge already on the transaction, then
' stores the badge, client and miles owner in fields of the shared instance.
' IsCurrentMilesTransaction compares those fields with the transaction's DataCarrierId, and the
' miles discount and miles history methods read them, so the transaction update must run first;
' IntializeInternalDataAfterCrash replays it to rebuild them. GetProductOperationsFromDataCarrier
' separately builds a guarantee-ticket line for a card that is still unpaid.
Imports GBasic
Imports GData
Imports GSale
Imports GGCLient
Imports GBCard
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace DataCarrierFeature
Public Class GDataCarrierService : Inherits Skidata.CashDeskServices.DataCarrierService
#Region "Members"

    ''' <summary>
    ''' Domain passed with every LocalizationEnum value in FindMessage, so all of this class's
    ''' messages come from this single domain.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 35


    ''' <summary>
    ''' Created on first read of MyInstance; the cached badge, client and owner fields below live on
    ''' this object, so every caller that goes through MyInstance shares them.
    ''' </summary>
    Private Shared _myInstance As GDataCarrierService

    'Permet de savoir si cette transaction concerne les miles et où les prendre
    Private _lastTransactionDataCarrier As DataCarrierView = Nothing


    'Utilisé lors de la recherche miles 
    Private _lastTransactionDataCarrierOwner As String = Nothing

    ''' <summary>
    ''' Badge accepted by the last successful UpdateTransactionFromDataCarrier. When a transaction
    ''' already holds a badge, its miles owner key is compared with the new badge's key. A miles
    ''' discount is offered only when both of its miles owner codes are empty.
    ''' </summary>
    Private _gBadgeHisto As GBadgeHisto = Nothing '   champs utilisés pour déclencher les operations gratuites en caisse 
    ''' <summary>
    ''' Client of the cached badge, set and cleared together with _gBadgeHisto.
    ''' </summary>
    Private _gClient As GClient = Nothing '   champs utilisés pour déclencher les operations gratuites en caisse 
    ''' <summary>
    ''' Client whose miles balance is read: the badge's own client when either miles owner code is
    ''' empty, otherwise the client found from the miles owner codes.
    ''' </summary>
    Private _gClientMilesOwner As GClient = Nothing '   champs utilisés pour déclencher les operations gratuites en caisse 

#End Region

#Region "Méthodes d'accés aux données de localisation"


    ''' <summary>
    ''' Returns the text for one localization value within the domain held by _cLocalizationDomain.
    ''' </summary>
    Friend Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String

        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

#End Region

    ''' <summary>
    ''' Members take implicit values by position starting at 0, so inserting one in the middle
    ''' shifts the values of all members after it.
    ''' </summary>
    Friend Enum LocalizationEnum

        ErrorTransaction
        ErrorSelectOld
        ErrorUnselectOld
        ErrorUnselectNotEmpty
        ErrorExistOtherMilesCard
        ErrMilesNotValidOnOrderVoucherTransaction
    End Enum

    ''' <summary>
    ''' Private, so instances can only be obtained through MyInstance.
    ''' </summary>
    Private Sub New()

        MyBase.New
        'Constructeur caché 
    End Sub

#Region "Propriétés"

    ''' <summary>
    ''' Builds the instance on the first read and returns that same object on later reads.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GDataCarrierService
        Get
            If _myInstance Is Nothing Then _myInstance = New GDataCarrierService
            Return _myInstance
        End Get
    End Property

    ''' <summary>
    ''' Data carrier accepted by the last successful transaction update, or Nothing once it was
    ''' cleared because the badge was removed.
    ''' </summary>
    Public ReadOnly Property LastTransactionDataCarrier() As DataCarrierView
        Get
            Return _lastTransactionDataCarrier
        End Get
    End Property

    ''' <summary>
    ''' Holder id, built by FormatId from the badge's company code and client code. It is used as
    ''' the B2C customer of the miles discount line and must be non-empty for
    ''' IsCurrentMilesTransaction to return True.
    ''' </summary>
    Public ReadOnly Property LastTransactionDataCarrierOwner() As String
        Get
            Return _lastTransactionDataCarrierOwner
        End Get
    End Property
#End Region

#Region "Implémentation des méthodes Abstraites"

    ''' <summary>
    ''' Results: False with a message for a rejected case; True when the badge is attached or, with
    ''' a Nothing data carrier, detached; False without a message when an equivalent badge is kept;
    ''' Nothing when the badge does not qualify or there is nothing to clear.
    ''' </summary>
    Public Overrides Function UpdateTransactionFromDataCarrier(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView) As Skidata.Services.ValidationView

        ' With no transaction, nothing can be checked or attached, so the call is rejected at
        ' once.
        If transaction Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))

        'Cette procédure devrait être appelée avant
        'Vérification si la transaction a plusieurs operations 

        Dim sOperation As New GSOperation
        ' A pending operation on another transaction blocks both selecting and removing a badge.
        ' On this transaction, any operation type other than MoveToCaddy forbids removing the
        ' badge.
        If GGlobal.MyGSale.FindNextOperation(sOperation) = True Then


            ' transaction.Id must parse as an Integer; Integer.Parse throws otherwise.
            If sOperation.TransactionCode <> Integer.Parse(transaction.Id) Then
                'Movement new transaction (drag & drop)
                If Not dataCarrier Is Nothing Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSelectOld))
                Else
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorUnselectOld))
                End If
            ElseIf sOperation.OperationType <> GSale.GDeclaration.EOperation.MoveToCaddy Then

                'Teste si le caddy est vide
                If dataCarrier Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorUnselectNotEmpty))
            End If


        End If


        ' Chain of lookups: the badge record by company and serial number, then its client, then
        ' the client's contract customer, then that customer's validation; each step runs only
        ' when the previous one found something.
        If Not dataCarrier Is Nothing Then

            'Find BadgeHisto
            Dim gBadgeHisto As GGCLient.GBadgeHisto
            gBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(dataCarrier.Id))

            'Find Client
            Dim gClient As GGCLient.GClient = Nothing
            If Not gBadgeHisto Is Nothing Then
                gClient = GetGClient(gBadgeHisto.CompanyCode, gBadgeHisto.Client_Code)
            End If

            'Find CRM Customer 
            Dim b2bCustomer As B2BCustomerView = Nothing
            If Not gClient Is Nothing Then
                b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GGBasic.FormatId(gClient.ContractCustomer_CompanyCode, gClient.ContractCustomer_Code))
            End If

            'Find B2bCustomer validation
            Dim b2bCustomerValidation As ValidationView = Nothing
            If Not b2bCustomer Is Nothing Then
                b2bCustomerValidation = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(login, shift, transaction, productOperation, b2bCustomer)
            End If


            ' A missing B2B customer or a missing validation does not block the badge. A
            ' validation with Value False makes the method fall through to its final Return
            ' Nothing.
            If Not gBadgeHisto Is Nothing AndAlso Not gClient Is Nothing AndAlso (b2bCustomer Is Nothing OrElse b2bCustomerValidation Is Nothing OrElse b2bCustomerValidation.Value = True) Then


                ' Badges that are not valid (see BadgeCanBeSelected) or whose card type is not
                ' HomeMiles skip this block and end in Nothing.
                If BadgeCanBeSelected(gBadgeHisto) AndAlso (BadgeIsLoyaltyMiles(gBadgeHisto)) Then

                    'Vérifier si le badge est déjà sur une autre 

                    If gBadgeHisto IsNot Nothing Then

                        'vérifier s'il y a déjà un badge associé à cette transaction

                        If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then

                            ' A transaction already tied to a customer that must use order
                            ' vouchers cannot take a miles badge.
                            Dim b2bCustomerCurrentVoucher As Skidata.CashDeskServices.B2BCustomerView = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, transaction.B2BCustomerId)

                            'verser avec order voucher customer
                            If Not Nothing Is b2bCustomerCurrentVoucher AndAlso b2bCustomerCurrentVoucher.MustUseOrderVoucher = True Then
                                Return (New ValidationView(False, FindMessage(LocalizationEnum.ErrMilesNotValidOnOrderVoucherTransaction)))
                            End If
                        End If

                        ' True when the transaction already holds this same badge; the ownership
                        ' checks below are then skipped and the badge is cached again.
                        Dim skinBadge As Boolean = False


                        'les cas de milesOwner 
                        ' 1] si la transaction est déjà associée à ce même badge
                        If Not String.IsNullOrEmpty(transaction.DataCarrierId) AndAlso String.Compare(transaction.DataCarrierId, dataCarrier.Id) = 0 Then
                            skinBadge = True
                        End If


                        ' 2] si la transaction est deja associée à un autre badge
                        If skinBadge = False Then

                            If Not String.IsNullOrEmpty(transaction.DataCarrierId) Then
                                ' Miles owner key of the new badge. When it has no miles owner,
                                ' the key falls back to the badge's own client, so a guest badge
                                ' and its owner's badge give the same key.
                                Dim milesOnwerCodeFromBadgeHisto As String = FormatId(gBadgeHisto.MilesOwner_CompanyCode, gBadgeHisto.MilesOwner_Code)
                                If String.IsNullOrEmpty(milesOnwerCodeFromBadgeHisto) Then
                                    milesOnwerCodeFromBadgeHisto = FormatId(gBadgeHisto.CompanyCode, gBadgeHisto.Client_Code)
                                End If

                                ' The same key, computed from the badge cached by the earlier
                                ' accepted call, which is the badge the transaction already holds.
                                Dim milesOnwerCodeFromCurrentBadgeTransaction As String = FormatId(_gBadgeHisto.MilesOwner_CompanyCode, _gBadgeHisto.MilesOwner_Code)
                                If String.IsNullOrEmpty(milesOnwerCodeFromCurrentBadgeTransaction) Then
                                    milesOnwerCodeFromCurrentBadgeTransaction = FormatId(_gBadgeHisto.CompanyCode, _gBadgeHisto.Client_Code)
                                End If

                                'donc on compare si le nouveau badge appartient au même Client
                                If String.Compare(milesOnwerCodeFromBadgeHisto, milesOnwerCodeFromCurrentBadgeTransaction) = 0 Then

                                    'on garde le badge déjà associé (on ne demande pas à l'utilisateur de changer)
                                    Return New ValidationView(False)
                                Else
                                    'ce cas ne peut pas être accepté : un autre badge miles est déjà associé
                                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorExistOtherMilesCard))


                                End If

                            Else 'la transaction n'est pas affectée mais miles dans le caddy

                                ' Record mode update:
                                ' get all operations from selected transaction
                                ' for each operation record update

                                Dim sOperations As New List(Of GSOperation)

                                ' The transaction has no badge yet but may already hold operations
                                ' in the caddy. They are read newest first, each one is stamped
                                ' with the buyer and saved, then B2C card attributes are added to
                                ' it.
                                If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Descending, sOperations) Then

                                    If Not sOperations Is Nothing AndAlso sOperations.Count > 0 Then

                                        For Each sOp As GSOperation In sOperations


                                            ' Operations that already have a client keep it. Only
                                            ' operations without one get the badge's client and
                                            ' the client label appended, so a repeated pass does
                                            ' not append the name twice.
                                            If String.IsNullOrEmpty(sOp.ClientCode.Value) Then
                                                sOp.ClientCode.Value = gBadgeHisto.Client_Code.Value
                                                sOp.ClientCompanyCode.Value = gBadgeHisto.CompanyCode.Value

                                                ' add buyer first name and last name
                                                sOp.Label.Value &= " - " & GGlobal.MyGData.GetLabel(gClient)

                                                ' A failed save aborts the whole call with the
                                                ' exception text, before any badge data is cached.
                                                If sOp.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) = False Then Return New ValidationView(False, HelperModule.GetExceptionString)

                                            End If

                                            ' Runs for each operation, including those that
                                            ' already had a client. A result with Value False
                                            ' aborts the call; Nothing or True lets the loop go
                                            ' on.
                                            Dim val As ValidationView = GCashDeskService.GTransactionService.AddB2CCardAdditionalAttributes(login, sOp, Nothing, gBadgeHisto, False)
                                            If Not val Is Nothing Then
                                                If val.Value = False Then
                                                    Return val
                                                End If
                                            End If
                                        Next


                                    End If

                                End If
                            End If
                        End If
                    End If


                    ' variables globales du GBadgeHisto + GClient: 
                    _gBadgeHisto = gBadgeHisto
                    ' Reached by every accepted path, including the same-badge case, so attaching
                    ' the same badge again refreshes the cached records.
                    _gClient = gClient
                    ' Example: a badge with both owner codes filled is a guest badge, and its
                    ' miles come from the owner client. If either code is empty, the holder is its
                    ' own miles owner.
                    If String.IsNullOrEmpty(gBadgeHisto.MilesOwner_Code.Value) OrElse String.IsNullOrEmpty(gBadgeHisto.MilesOwner_CompanyCode.Value) Then
                        _gClientMilesOwner = gClient
                    Else
                        'ici pour le badge invité
                        _gClientMilesOwner = GetGClient(gBadgeHisto.MilesOwner_CompanyCode, gBadgeHisto.MilesOwner_Code)
                    End If


                    ' These two values, together with transaction.DataCarrierId below, are what
                    ' IsCurrentMilesTransaction compares, so later miles calls treat this badge as
                    ' current.
                    _lastTransactionDataCarrier = dataCarrier
                    _lastTransactionDataCarrierOwner = FormatId(gBadgeHisto.CompanyCode, gBadgeHisto.Client_Code)

                    transaction.DataCarrierId = dataCarrier.Id

                    Return New ValidationView(True)

                End If
            End If
        Else
            ' ici on doit effacer l'information miles si on quitte l'ecran
            If IsCurrentMilesTransaction(transaction) = True Then
                ' Clearing happens only when the transaction's badge matches the cached one. A
                ' cache held for another transaction is left untouched, and the call returns
                ' Nothing.
                _gBadgeHisto = Nothing
                _gClient = Nothing
                _gClientMilesOwner = Nothing
                _lastTransactionDataCarrier = Nothing
                _lastTransactionDataCarrierOwner = Nothing

                ' update de la BD 
                transaction.DataCarrierId = Nothing
                Return New ValidationView(True)

            End If

        End If

        ' Reached when a given badge failed a lookup, validation or the miles checks, or when no
        ' badge was given and nothing cached belonged to this transaction.
        Return Nothing

    End Function

    ''' <summary>
    ''' Attaches a badge to a single product operation. It never rejects: every path returns True,
    ''' and any badge that does not qualify leaves productOperation.DataCarrierId cleared.
    ''' </summary>
    Public Overrides Function UpdateProductOperationFromDataCarrier(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView) As Skidata.Services.ValidationView

        If Not dataCarrier Is Nothing Then


            'Find BadgeHisto
            Dim gBadgeHisto As GGCLient.GBadgeHisto
            gBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(dataCarrier.Id))

            'Find Client
            Dim gClient As GGCLient.GClient = Nothing
            If Not gBadgeHisto Is Nothing Then
                gClient = GetGClient(gBadgeHisto.CompanyCode, gBadgeHisto.Client_Code)
            End If


            'Find CRM Customer 
            Dim b2bCustomer As B2BCustomerView = Nothing
            If Not gClient Is Nothing Then
                b2bCustomer = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GGBasic.FormatId(gClient.ContractCustomer_CompanyCode, gClient.ContractCustomer_Code))
            End If

            'Find B2bCustomer validation
            Dim b2bCustomerValidation As ValidationView = Nothing
            If Not b2bCustomer Is Nothing Then
                b2bCustomerValidation = B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(login, shift, transaction, productOperation, b2bCustomer)
            End If



            ' Same lookup chain and B2B gating as UpdateTransactionFromDataCarrier, applied here
            ' to a single line.
            If Not gClient Is Nothing AndAlso Not gBadgeHisto Is Nothing AndAlso (b2bCustomer Is Nothing OrElse b2bCustomerValidation Is Nothing OrElse b2bCustomerValidation.Value = True) Then


                ' BadgeIsLoyalty also accepts HomeMiles cards, so the third condition is what
                ' keeps miles badges off single operations; they are attached to the transaction
                ' instead.
                If BadgeCanBeSelected(gBadgeHisto) AndAlso BadgeIsLoyalty(gBadgeHisto) AndAlso Not BadgeIsLoyaltyMiles(gBadgeHisto) Then
                    productOperation.DataCarrierId = dataCarrier.Id
                    Return New ValidationView(True)

                End If
            End If
        End If


        productOperation.DataCarrierId = Nothing
        Return New ValidationView(True)

    End Function

    ''' <summary>
    ''' Returns at most one extra line: the guarantee ticket for an unpaid card. Nothing is returned
    ''' when an input is missing, the client or badge is not found, the card is paid, or the client
    ''' has no guarantee ticket.
    ''' </summary>
    Public Overrides Function GetProductOperationsFromDataCarrier(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView) As Skidata.CashDeskServices.ProductOperationView()
        Dim gClient As GClient = Nothing
        Dim gGuaranteeTicket As GTicket
        If productOperation Is Nothing OrElse String.IsNullOrEmpty(productOperation.B2CCustomerId) OrElse dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) Then
            Return Nothing
        Else
            ' B2CCustomerId is split into company code and code to look up the client.
            gClient = GetGClient(GetCompanyCodeFromId(productOperation.B2CCustomerId), GetCodeFromId(productOperation.B2CCustomerId))
            If gClient Is Nothing Then Return Nothing

        End If

        Dim gBadgeHisto As New GBadgeHisto
        ' The serial number used for the badge lookup comes from the last reader permission data,
        ' not from dataCarrier.Id.
        Dim readData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        If Not (GGlobal.MyGClient.FindBadgeHistoFromClientAndSerialNumber(gClient.CompanyCode, New GBString(readData.SerialNumberAndChipId), gClient.Code, True, gBadgeHisto)) Then
            Return Nothing
        End If

        ' The badge found becomes the client's current badge before GetGuaranteeTicket runs. The
        ' next line reads UnpaidCard back from it.
        gClient.CurrentBadgeHisto = gBadgeHisto
        gGuaranteeTicket = GGlobal.MyGCard.GetGuaranteeTicket(gClient)
        If Not gClient.CurrentBadgeHisto.UnpaidCard.Value OrElse gGuaranteeTicket Is Nothing Then Return Nothing

        Dim priceCategoryId As String = productOperation.PriceCategoryId

        ' Keeps the operation's own price category when it sells the guarantee ticket; otherwise
        ' scans the categories offered for this operation.
        If Not IsPriceCategoryContainingGTicket(priceCategoryId, gGuaranteeTicket) Then
            priceCategoryId = Nothing

            Dim defaultPriceGroup As GData.GPriceGroup = New GData.GPriceGroup
            ' When there is no default price group, the scan simply takes the first category that
            ' contains the ticket.
            If (Not GGlobal.MyGData.FindDefaultPriceGroup(gGuaranteeTicket.CompanyCode, defaultPriceGroup)) Then
                defaultPriceGroup = Nothing
            End If
            Dim priceCategories As PriceCategoryView() = ProductOperationServiceManager.MyInstance.GetPriceCategories(login, shift, transaction, productOperation)
            If Not priceCategories Is Nothing Then

                For Each pc As PriceCategoryView In priceCategories

                    'aucune PriceCategory trouvée pour l'instant
                    'ou il s'agit de la DefaultPriceGroup 

                    If String.IsNullOrEmpty(priceCategoryId) OrElse (Not defaultPriceGroup Is Nothing AndAlso String.Compare(pc.Id, FormatId(defaultPriceGroup.CompanyCode, defaultPriceGroup.Code)) = 0) Then

                        'tester si le price category contient le ticket-caution
                        If IsPriceCategoryContainingGTicket(pc.Id, gGuaranteeTicket) Then
                            priceCategoryId = pc.Id

                            'test si on a déjà testé le defaultPriceGroup 
                            If Not defaultPriceGroup Is Nothing AndAlso String.Compare(pc.Id, FormatId(defaultPriceGroup.CompanyCode, defaultPriceGroup.Code)) = 0 Then
                                Exit For
                            End If

                        End If


                    End If

                Next
            End If


        End If

        ' No offered category contained the ticket, so the line falls back to the triggering
        ' operation's category.
        If String.IsNullOrEmpty(priceCategoryId) Then priceCategoryId = productOperation.PriceCategoryId

        ' Copies customer, currency, source, validity and variable value from the triggering
        ' operation; it has quantity 1, QuantityPerMainProduct 0 and no main product link.
        Dim guaranteeProductOperation As New ProductOperationView

        guaranteeProductOperation.ApplicationId = productOperation.ApplicationId
        guaranteeProductOperation.B2CCustomerId = productOperation.B2CCustomerId
        guaranteeProductOperation.CurrencyId = productOperation.CurrencyId
        guaranteeProductOperation.DataCarrierId = dataCarrier.Id
        guaranteeProductOperation.Deposit = False
        guaranteeProductOperation.MainProductOperationId = Nothing
        guaranteeProductOperation.OrderVoucher = False
        guaranteeProductOperation.PriceCategoryId = priceCategoryId
        guaranteeProductOperation.Quantity = 1
        guaranteeProductOperation.QuantityPerMainProduct = 0
        guaranteeProductOperation.SourceId = productOperation.SourceId
        guaranteeProductOperation.SourceParameterIds = productOperation.SourceParameterIds
        guaranteeProductOperation.Type = ProductOperationTypeEnum.Product
        guaranteeProductOperation.ValidityStartDate = productOperation.ValidityStartDate
        guaranteeProductOperation.VariableValue = productOperation.VariableValue
        ' Three-part id (company code, code, MinUnit), the same form
        ' IsPriceCategoryContainingGTicket searches for.
        guaranteeProductOperation.ProductId = FormatId(gGuaranteeTicket.CompanyCode, gGuaranteeTicket.Code, gGuaranteeTicket.MinUnit)
        Return New ProductOperationView() {GetProductOperationViewFrom(login, shift, transaction, guaranteeProductOperation, gGuaranteeTicket, gGuaranteeTicket.MinUnit)}

    End Function

#End Region
#Region "Internal Methods"


    ''' <summary>
    ''' False for a Nothing transaction, an empty DataCarrierId, no cached carrier or an empty
    ''' cached owner. String.Compare is case-sensitive here, so ids that differ only in case do not
    ''' match.
    ''' </summary>
    Friend Function IsCurrentMilesTransaction(transaction As TransactionView) As Boolean
        If Not transaction Is Nothing AndAlso Not String.IsNullOrEmpty(transaction.DataCarrierId) AndAlso Not LastTransactionDataCarrier Is Nothing AndAlso (String.Compare(LastTransactionDataCarrier.Id, transaction.DataCarrierId) = 0) AndAlso (Not String.IsNullOrEmpty(LastTransactionDataCarrierOwner)) Then
            Return True
        End If
        Return False

    End Function


    ''' <summary>
    ''' Builds a miles debit line for the current transaction, or returns Nothing. Both miles owner
    ''' codes of the cached badge must be empty, so a guest badge gets no discount here.
    ''' </summary>
    Friend Function GetAllowedMilesDiscountOperationFromCurrentTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, productOperation As ProductOperationView) As ProductOperationView

        Dim productOperationMilesDiscount As ProductOperationView = Nothing

        If IsCurrentMilesTransaction(transaction) = True AndAlso Not Nothing Is _gBadgeHisto AndAlso (String.IsNullOrEmpty(_gBadgeHisto.MilesOwner_Code.Value) AndAlso String.IsNullOrEmpty(_gBadgeHisto.MilesOwner_CompanyCode.Value)) Then


            'ici dans ce cas pas besoin de la carte fidélité 

            Dim milesAmount As Integer = _gClientMilesOwner.GetMilesAmount

            Dim sOperations As New List(Of GSale.GSOperation)
            ' Needs a positive miles balance and at least one sale operation on the transaction.
            ' The balance is taken from the cached miles owner client.
            If milesAmount > 0 AndAlso GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Descending, sOperations) AndAlso Not sOperations Is Nothing AndAlso sOperations.Count > 0 Then

                ' The credit offered is the owner's full balance. The price group is split from
                ' the operation's PriceCategoryId, and validity starts at the operation's start
                ' date.
                Dim debitParameter As New GBCard.GDebitParameter
                Dim soldProduct As GSoldProduct

                debitParameter.SoldProducts = New GBCard.GCollectionSoldProduct
                debitParameter.CreditUnit = milesAmount
                debitParameter.PriceGroupCode.Value = GBasic.GGBasic.GetCodeFromId(productOperation.PriceCategoryId).Value
                debitParameter.PriceGroupCompanyCode.Value = GBasic.GGBasic.GetCompanyCodeFromId(productOperation.PriceCategoryId).Value
                debitParameter.StartValidityDate.Value = productOperation.ValidityStartDate


                ' Cancelled operations are left out so they do not count toward the debit.
                ' Operations with no matching sold product are skipped.
                For Each sop As GSOperation In sOperations

                    'on ne prend pas les opérations déjà annulées
                    If GGlobal.MyGSale.IsCancelOperation(sop.OperationType) = False Then
                        soldProduct = GetGSoldProductFromGSOperation(sop)
                        If Not soldProduct Is Nothing Then
                            debitParameter.SoldProducts.Add(soldProduct, Nothing, Nothing, Nothing)
                        End If
                    End If
                Next

                Dim loyaltyCardDescription As New GBString
                ' All three must hold: the loyalty card is shown for the cached badge, the debit
                ' parameters are computed before payment (filling DebitUnit and the debit ticket),
                ' and DebitUnit is positive.
                If GGlobal.MyGCard.MLoyaltyCard.ShowLoyaltyCard(_gBadgeHisto, loyaltyCardDescription) AndAlso GGlobal.MyGCard.GetDebitParameterBeforePayment(GGlobal.MyGCard.MLoyaltyCard.ManagementModel, GGlobal.MyGCard.MLoyaltyCard.Card, debitParameter) AndAlso debitParameter.DebitUnit > 0 Then

                    ' Example: a balance of 500 and a debit of 320 give 320; a balance of 200 and
                    ' a debit of 320 give 200.
                    Dim milesAmountToUse As Integer = Math.Min(milesAmount, debitParameter.DebitUnit)

                    If milesAmountToUse > 0 Then

                        ' The debit ticket is looked up in the operation's price category, and it
                        ' must be priced in CreditPoint mode for a line to be built.
                        Dim creditTicket As GTicket = GetGTicket(productOperation.PriceCategoryId, FormatId(debitParameter.DebitTicketCompanyCode, debitParameter.DebitTicketCode, debitParameter.DebitTicketMinUnit))

                        If Not creditTicket Is Nothing AndAlso creditTicket.PriceMode = GData.GDeclaration.ETicketPriceMode.CreditPoint Then


                            Dim gProductOp As New ProductOperationView
                            gProductOp.Type = ProductOperationTypeEnum.Product
                            gProductOp.ApplicationId = productOperation.ApplicationId
                            ' The B2C customer is the cached holder id, not the triggering
                            ' operation's customer.
                            gProductOp.B2CCustomerId = MyInstance.LastTransactionDataCarrierOwner
                            gProductOp.CurrencyId = FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)
                            gProductOp.DataCarrierId = transaction.DataCarrierId

                            gProductOp.Deposit = productOperation.Deposit
                            gProductOp.OrderVoucher = False
                            gProductOp.PriceCategoryId = productOperation.PriceCategoryId
                            gProductOp.Quantity = 1
                            gProductOp.QuantityPerMainProduct = 0
                            gProductOp.SourceId = "DebitMiles"
                            gProductOp.SourceParameterIds = productOperation.SourceParameterIds
                            gProductOp.Type = productOperation.Type
                            gProductOp.ValidityStartDate = productOperation.ValidityStartDate
                            ' VariableValue carries the number of miles used on the line.
                            gProductOp.VariableValue = milesAmountToUse
                            gProductOp.ProductId = FormatId(creditTicket.CompanyCode, creditTicket.Code, creditTicket.MinUnit)


                            productOperationMilesDiscount = GetProductOperationViewFrom(login, shift, transaction, gProductOp, creditTicket, creditTicket.MinUnit)
                            productOperationMilesDiscount.VariableValue = gProductOp.VariableValue
                            ' The priced line is scaled by the miles used. Example: a ticket unit
                            ' price of 0.05 with 320 miles gives a UnitPrice of 16, and since
                            ' quantity is 1, Amount is also 16.
                            productOperationMilesDiscount.UnitPrice = productOperationMilesDiscount.VariableValue * productOperationMilesDiscount.UnitPrice
                            productOperationMilesDiscount.Amount = productOperationMilesDiscount.UnitPrice

                        End If

                    End If
                End If


            End If

        End If

        Return productOperationMilesDiscount


    End Function

    ''' <summary>
    ''' Builds miles history entries from the transaction's operations. Returns Nothing when no
    ''' owner is found or no entry has a non-zero quantity.
    ''' </summary>
    Friend Function GetMilesHistoFromCurrentTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As List(Of GGCLient.GMileHisto)

        Dim milesHisto As List(Of GGCLient.GMileHisto) = Nothing

        Dim milesOwner As GGCLient.GClient

        If IsCurrentMilesTransaction(transaction) = False Then
            ' When the transaction is not the cached one, the owner is rebuilt from its badge id
            ' or from the stored sale info.
            milesOwner = GetMilesOwnerOfTransaction(login, shift, transaction)
            If milesOwner Is Nothing Then Return Nothing
        Else
            milesOwner = _gClientMilesOwner
        End If

        'Find SOperations From Transaction
        Dim sOperations As New List(Of GSale.GSOperation)
        If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Descending, sOperations) Then
            Dim milesHistoFromSoperation As GMileHisto = Nothing
            ' The balance is read once, and each negative entry is capped against it on its own,
            ' not against what remains. Example: a balance of 100 with entries -80 and -60 keeps
            ' both, 140 in total.
            Dim miles As Integer = milesOwner.GetMilesAmount

            For Each sOperation As GSOperation In sOperations

                milesHistoFromSoperation = GetGMilesHistoFromSOperation(login, sOperation, milesOwner)

                If Not milesHistoFromSoperation Is Nothing Then

                    If milesHistoFromSoperation.Quantity < 0 Then
                        ' Caps a debit to the balance: -150 with a balance of 100 becomes -100,
                        ' and any debit becomes 0 with a balance of 0. Positive entries keep their
                        ' value.
                        milesHistoFromSoperation.Quantity = -Math.Min(miles, Math.Abs(milesHistoFromSoperation.Quantity))
                    End If

                    If milesHistoFromSoperation.Quantity <> 0 Then
                        ' The list is created on the first kept entry, so a transaction without
                        ' entries yields Nothing rather than an empty list.
                        If milesHisto Is Nothing Then milesHisto = New List(Of GMileHisto)
                        milesHisto.Add(milesHistoFromSoperation)
                    End If

                End If

            Next
        End If

        Return milesHisto

    End Function

    Private Function GetMilesOwnerOfTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As GGCLient.GClient

        Dim badgeIdBD As String
        'Si dans la transaction le badge est null
        If String.IsNullOrEmpty(transaction.DataCarrierId) Then
            ' No badge id on the transaction: it is looked for in the sale info stored on the
            ' transaction's operations.
            badgeIdBD = GetDataCarrierFromAdditionalAttribute(login, shift, transaction)
        Else
            badgeIdBD = transaction.DataCarrierId
        End If

        If String.IsNullOrEmpty(badgeIdBD) Then Return Nothing


        ' On va retrouver les informations du badge 
        Dim gBadgeHisto As GGCLient.GBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(badgeIdBD))

        If gBadgeHisto Is Nothing Then Return Nothing

        ' The card system and card type must both be HomeMiles and a contract code must exist;
        ' otherwise there is no miles owner.
        If gBadgeHisto.CardSystemCode <> GGCardSystem.GDeclaration.ECardSystem.HomeMiles Then Return Nothing

        If gBadgeHisto.CardType <> GData.GDeclaration.ECardType.HomeMiles Then Return Nothing
        If String.IsNullOrEmpty(gBadgeHisto.ContractCode.Value) Then Return Nothing

        Dim gClient As New GGCLient.GClient
        ' Returns the badge's own client; the badge's miles owner codes are not consulted here.
        If GGlobal.MyGClient.FindClient(gBadgeHisto.CompanyCode, gBadgeHisto.Client_Code, gClient) Then Return gClient
        Return Nothing


    End Function

    ''' <summary>
    ''' Scans the transaction's product lines in order and returns the first "LMCRD" sale info at
    ''' index 1. Returns an empty string when there are no lines or no such info.
    ''' </summary>
    Private Function GetDataCarrierFromAdditionalAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As String

        Dim productOperationCurrentTransaction() As ProductOperationView = GCashDeskService.GTransactionService.MyInstance.GetProductFromTransaction(login, shift, transaction)
        If productOperationCurrentTransaction Is Nothing OrElse productOperationCurrentTransaction.Length = 0 Then
            Return String.Empty
        End If

        Dim gSoperation As GSale.GSOperation
        Dim gSaleMoreInfo As GSale.GSSaleMoreInfo
        Dim dataIndex As GBInteger
        Dim dataCode As GBString
        For Each pOperation As ProductOperationView In productOperationCurrentTransaction
            gSoperation = GetGSOperationFrom(login, shift, transaction, pOperation)

            dataIndex = New GBInteger
            dataIndex.Value = 1
            gSaleMoreInfo = New GSale.GSSaleMoreInfo
            dataCode = New GBString("LMCRD")

            ' The first operation that holds the info ends the scan; later lines are not examined.
            If gSoperation.FindSSaleMoreInfo(dataCode, dataIndex, gSaleMoreInfo) Then
                Return gSaleMoreInfo.Info.Value
            End If
        Next

        Return String.Empty


    End Function


    ''' <summary>
    ''' Rebuilds the cached badge data from the transaction's stored data carrier id, which is used
    ''' for both arguments of the new DataCarrierView. Because that id equals
    ''' transaction.DataCarrierId, the same-badge path is taken and no earlier cache is needed. The
    ''' result is ignored, so a failed check leaves the cache empty.
    ''' </summary>
    Friend Sub IntializeInternalDataAfterCrash(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView)
        If transaction IsNot Nothing _
            AndAlso Not String.IsNullOrEmpty(transaction.DataCarrierId) Then

            ' recapturer le caddie via identifiant 
            Dim dataCarrier As New DataCarrierView(transaction.DataCarrierId, transaction.DataCarrierId)

            'remplir les variables globales du badgeHisto attaché à la transaction 
            Me.UpdateTransactionFromDataCarrier(login, shift, transaction, Nothing, dataCarrier)

        End If

    End Sub

    Private Function BadgeCanBeSelected(badge As GBadgeHisto) As Boolean

        ' Valid when no cause date is recorded and the end validity date is not before Date.Now,
        ' which includes the time of day.
        If badge IsNot Nothing AndAlso badge.CauseDate.DateIsNull AndAlso badge.EndValidityDate.Value >= Date.Now Then Return True

        Return False
    End Function

    Private Function BadgeIsLoyaltyMiles(badge As GBadgeHisto) As Boolean

        ' True only for the HomeMiles card type.
        If Not badge Is Nothing AndAlso badge.CardType = GData.GDeclaration.ECardType.HomeMiles Then Return True
        Return False
    End Function


    Private Function BadgeIsLoyalty(badge As GBadgeHisto) As Boolean

        ' True for HomeMiles or LoyaltyCard badges, and for any badge whose contract code is
        ' empty, whatever its card type.
        If Not badge Is Nothing AndAlso (badge.CardType = GData.GDeclaration.ECardType.HomeMiles OrElse badge.CardType = GData.GDeclaration.ECardType.LoyaltyCard OrElse badge.ContractCode.Value = "") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Adds up the "LMAOT" infos that parse as Int16 and skips the rest; for example, "30", "-10"
    ''' and "abc" give 20. Because the sum is Int16, a total beyond that range raises an
    ''' OverflowException under default checked arithmetic.
    ''' </summary>
    Private Function GetGMilesHistoFromSOperation(ByVal login As LoginView, ByVal sOperation As GSOperation, ClientOwner As GClient) As GMileHisto

        If Not sOperation Is Nothing Then

            Dim quantity As Int16 = 0
            Dim additionalMiles As Int16 = 0

            Dim sSaleMoreInfos As New List(Of GSSaleMoreInfo)
            If sOperation.FindAllSSaleMoreInfos(sSaleMoreInfos, False, Nothing, 0) AndAlso Not sSaleMoreInfos Is Nothing AndAlso sSaleMoreInfos.Count > 0 Then

                For Each sSMoreInfo As GSSaleMoreInfo In sSaleMoreInfos
                    If sSMoreInfo.Code.Value = "LMAOT" AndAlso Int16.TryParse(sSMoreInfo.Info.Value, additionalMiles) Then

                        quantity += additionalMiles

                    End If


                Next

            End If

            ' A zero sum yields Nothing, so operations without miles infos produce no history
            ' entry.
            If quantity <> 0 Then
                Dim mileHisto As New GMileHisto
                ' The cash desk fields come from the shared service and the login. The client
                ' fields come from the owner passed in, not from the operation's own client.
                mileHisto.CashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value
                mileHisto.CashDeskCompanyCode.Value = login.CompanyId
                mileHisto.CashDeskModelCode.Value = GBasic.GGBasic.GetCodeFromId(login.SaleProfileId).Value
                mileHisto.CashDeskModelCompanyCode.Value = login.CompanyId
                mileHisto.CashDeskRef.Value = GGlobal.MyGSale.SCashState.InternalRef.Value
                mileHisto.ClientCode.Value = ClientOwner.Code.Value
                mileHisto.CompanyCode.Value = ClientOwner.CompanyCode.Value
                mileHisto.InsertDate.Value = Date.Now
                mileHisto.Label.Value = sOperation.Label.Value
                mileHisto.OperationDate.Value = sOperation.OperationDate.Value
                mileHisto.OperationType = GGCLient.GDeclaration.EMileOperationType.Purchases
                mileHisto.Quantity = quantity
                mileHisto.SaleRef = sOperation.InternalRef
                mileHisto.TransactionCode = sOperation.TransactionCode
                mileHisto.UserCode.Value = GBasic.GGBasic.GetCodeFromId(login.UserId).Value
                mileHisto.UserCompanyCode.Value = GBasic.GGBasic.GetCompanyCodeFromId(login.UserId).Value
                Return mileHisto

            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Determine if current gTicket is into priceCategory
    ''' </summary>
    ''' <param name="priceCategoryId">PriceCategory Identifier</param>
    ''' <param name="gTicket">Ticket to look for</param>
    ''' <returns>True if the gTicket is into price category, else False</returns>
    Private Function IsPriceCategoryContainingGTicket(priceCategoryId As String, gTicket As GTicket) As Boolean

        ' No ticket, no price group for the id, or no product list gives False.
        If gTicket Is Nothing Then Return False

        Dim priceGroup As GPriceGroup = GDataProxy.GetPriceGroup(priceCategoryId)
        If Not priceGroup Is Nothing Then
            Dim gTickets As New GCollectionGTicket
            ' The match uses the three-part id of company code, code and MinUnit, so the same
            ' ticket with another MinUnit does not match.
            If priceGroup.FindProducts(gTickets) AndAlso gTickets.ExistItem(FormatId(gTicket.CompanyCode, gTicket.Code, gTicket.MinUnit)) Then
                Return True

            End If
        End If

        Return False

    End Function
#End Region

End Class


End Namespace
