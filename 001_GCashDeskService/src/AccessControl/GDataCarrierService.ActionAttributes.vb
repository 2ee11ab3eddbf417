' Builds the attribute forms the cash desk shows for blocking, cancelling, reloading, refunding,
' pay-later and recycling actions on an access-control permission of a data carrier, and validates
' such an action against the transaction's B2B customer. GetPermissionActionAttributeTypes is the
' entry point: it resets the cached per-read fields, resolves the permission from the last reader
' data, sets the _canChangeB2B and _canChangeB2C flags, then dispatches by action id to a builder.
' The builders share those fields: the B2C builder hands its found client to the B2B builder,
' which stores the contract customer in _lastFoundContractCustomer. The cancellation builder fills
' the validity and product fields before it builds its end-date and price attributes.
' ResetFoundObjects and InitCanChangeB2BAndB2C therefore have to run before any of these builders.
Imports GCashDeskService.AccessControl.B2BCustomerFeature
Imports GCashDeskService.AccessControl.ClientManagement
Imports GCashDeskService.AccessControl.ContentManagement
Imports GCashDeskService.AccessControl.common.SaleManagementModule
Imports GCashDeskService.AccessControl.PriceListManagement
Imports GCashDeskService.AccessControl.PriceManagement
Imports GCashDeskService.AccessControl.ProductManagement
Imports GCashDeskService.AccessControl.PromotionManagement
Imports GCashDeskService.AccessControl.SeasonTicketService
Imports GCashDeskService.AccessControl.StockDeviceService
Imports GCashDeskService.AccessControl.SurchargeSaleManagement
Imports GCashDeskService.AccessControlFeature

Imports Skidata.CashDeskServices


Imports GBasic
Imports GBasicCS
Imports GData
Imports GSale
Imports GACPermission
Imports SkiData.Windows.Forms
Imports SkiData.Resources


Namespace AccessControl

  Partial Public Class GDataCarrierService
    Inherits Skidata.CashDeskServices.DataCarrierService


#Region "Config Method"

    ''' <summary>
    ''' Returns a failed ValidationView with a localized message when the action conflicts with the
    ''' transaction's B2B customer, voucher or cancellation rules, otherwise a successful one. The
    ''' checks split into two branches, depending on whether the transaction already has a B2B
    ''' customer.
    ''' </summary>
    Private Function ValidateAccessControlPermissionAction(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As Skidata.CashDeskServices.ShiftView, ByVal transaction As Skidata.CashDeskServices.TransactionView, ByVal permission As GSDControl.PermissionView, ByVal action As Skidata.CashDeskServices.DataCarrierActionView) _
      As Skidata.Services.ValidationView


      ' A transaction that already holds operations sets this to False. That blocks the shortcut
      ' at the top of the B2B branch and leads to the "changing B2B customer is not allowed"
      ' result in the other branch.
      Dim lB2BAccessControlValid As Boolean = True
      Dim lProductOperations As Skidata.CashDeskServices.ProductOperationView() = Skidata.CashDeskServices.TransactionServiceManager.MyInstance.GetProductOperations(login, shift, transaction)
      Dim lPaymentOperations As Skidata.CashDeskServices.PaymentOperationView() = Skidata.CashDeskServices.TransactionServiceManager.MyInstance.GetPaymentOperations(login, shift, transaction)
      ' An array that is Nothing or empty counts as no operations; for example, 0 products and 1
      ' payment still set the flag to False.
      If (Not lProductOperations Is Nothing AndAlso lProductOperations.Length > 0) OrElse (Not lPaymentOperations Is Nothing AndAlso lPaymentOperations.Length > 0) Then
        lB2BAccessControlValid = False
      End If

      Dim lB2BCustomer As Skidata.CashDeskServices.B2BCustomerView = Nothing
      ' The permission's B2B customer is looked up only when the permission carries a code;
      ' otherwise Nothing is passed to ValidateB2BCustomer.
      If Not String.IsNullOrEmpty(permission.B2BCustomerCode) Then
        lB2BCustomer = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(New GBasic.GBString(permission.B2BCustomerCompanyCode), New GBasic.GBString(permission.B2BCustomerCode)))
      End If
      ' This is validated once and reused by both branches; a Nothing result counts as neither
      ' pass nor fail in the checks below.
      Dim lCheckB2BResult As Skidata.Services.ValidationView = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.ValidateB2BCustomer(login, shift, transaction, Nothing, lB2BCustomer)

      ' This branch handles a transaction that already has a B2B customer; its id is split into
      ' company code and code to compare with the permission.
      If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then

        ' An empty transaction whose B2B check passes accepts the permission, whichever B2B
        ' customer the permission carries.
        If lB2BAccessControlValid AndAlso lCheckB2BResult IsNot Nothing AndAlso lCheckB2BResult.Value Then

          Return New Skidata.Services.ValidationView(True)

        ElseIf permission.IsKnownB2BCustomer AndAlso permission.B2BCustomerCompanyCode = GBasic.GGBasic.GetCompanyCodeFromId(transaction.B2BCustomerId).Value AndAlso permission.B2BCustomerCode = GBasic.GGBasic.GetCodeFromId(transaction.B2BCustomerId).Value Then


          ' This is reached when the permission belongs to the same B2B customer as the
          ' transaction, so the voucher stored with the transaction must match the permission's
          ' voucher.
          Dim lVoucherNumber As String = B2BCustomerFeature.GTransactionAdditionalDataService.MyInstance.GetVoucherNumberForTransaction(transaction.Id)

          ' A transaction without a stored voucher accepts any permission voucher; e.g. stored "A"
          ' with permission "B" fails, while stored empty with "B" passes.
          If permission.Voucher = lVoucherNumber OrElse String.IsNullOrEmpty(lVoucherNumber) Then
            Return New Skidata.Services.ValidationView(True)
          Else
            Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.VoucherNotCompatible))
          End If

        ElseIf Not permission.IsKnownB2BCustomer Then

          ' A permission without a known B2B customer is not bound to the transaction's customer.
          Return New Skidata.Services.ValidationView(True)

        ElseIf action.Id = _cReloadingId Then

          ' Reloading is allowed even when the permission's B2B customer differs from the
          ' transaction's.
          Return New Skidata.Services.ValidationView(True)

        Else

          ' The remaining case is a permission that names a different B2B customer on an action
          ' that is not reloading.
          Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.B2BCustomerNotCompatible))

        End If

      Else

        ' For a transaction without a B2B customer, a permission that brings its own B2B customer
        ' is checked, unless the action is reloading.
        If permission.IsKnownB2BCustomer AndAlso Not String.IsNullOrEmpty(permission.B2BCustomerCode) AndAlso action.Id <> _cReloadingId Then

          If lCheckB2BResult IsNot Nothing AndAlso Not lCheckB2BResult.Value Then
            ' A failing customer validation is passed back unchanged, so its own message reaches
            ' the caller.
            Return lCheckB2BResult
          ElseIf Not lB2BAccessControlValid Then
            ' The customer is valid, but the transaction already has operations, so adopting the
            ' permission's B2B customer is refused.
            Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ChangingB2BCustomerIsNotAllowed))
          End If
        End If

        ' Cancellation checks run only when the transaction has no B2B customer, because the B2B
        ' branch above always returns before reaching them.
        If action.Id = _cCancellationId Then

          ' A permission whose validity starts before the configured season start cannot be
          ' cancelled.
          If permission.IsKnownStartValididityDate AndAlso permission.StartValididityDate < GGlobal.MyGData.GDConfig.StartDate.Value Then
            Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.TicketOutOfSeasonRange))
          End If

          Dim lMoreInfo As New GData.GMoreInfo
          Dim lSOperations As New GSale.GCollectionGSOperation
          Dim lTransactionLinks As New Dictionary(Of GSale.GSOperation, Integer)
          Dim lFound As Boolean = False

          ' The sale operations behind this permission are searched only when the company's
          ' more-info record for the fixed code is found; otherwise lFound stays False and the
          ' cancel-date check is skipped.
          If lMoreInfo.Find(New GBasic.GBString(login.CompanyId), New GBasic.GBString("UPID")) Then
            lFound = GGlobal.MyGSale.FindSOperationsFromMoreInfo(lMoreInfo, New GBasic.GBString(permission.Id), lSOperations, lTransactionLinks)
          End If

          If lFound AndAlso lSOperations.Count > 0 Then
            ' ValidateCancelDate checks the operation date of the first found operation, at index
            ' 1 of the collection; only an explicit failure is returned.
            Dim lValidationResult As Skidata.Services.ValidationView = GTransactionService.MyInstance.ValidateCancelDate(login, lSOperations.Item(1).OperationDate.Value)
            If lValidationResult IsNot Nothing AndAlso Not lValidationResult.Value Then
              Return lValidationResult
            End If
          End If

        End If

      End If

      ' Every path that did not fail above ends as valid.
      Return New Skidata.Services.ValidationView(True)

    End Function

#End Region

#Region "Permission action Method"

    ''' <summary>
    ''' Returns Nothing for foreign applications and unknown actions, the blocking form for
    ''' blocking, and otherwise a per-action form built from the permission as last read from the
    ''' carrier.
    ''' </summary>
    Public Overrides Function GetPermissionActionAttributeTypes(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As Skidata.CashDeskServices.ShiftView, ByVal transaction As Skidata.CashDeskServices.TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal dataCarrier As Skidata.CashDeskServices.DataCarrierView, ByVal application As Skidata.CashDeskServices.DataCarrierApplicationView, ByVal permission As Skidata.CashDeskServices.DataCarrierPermissionView, ByVal action As Skidata.CashDeskServices.DataCarrierActionView) As Skidata.Services.AttributeTypeView()

      ' Only permissions of the application with id _cApplicationId are handled here; anything
      ' else gets no extra attributes.
      If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then
        Return Nothing
      End If

      If action.Id = _cBlockingId Then

        ' Blocking needs no read permission data, so it skips the reset and the flag setup done
        ' for the other actions.
        Return GetAccessControlAttributeTypesForBlocking(True)

      ElseIf action.Id = _cCancellationId OrElse action.Id = _cReloadingId OrElse action.Id = _cRefundId OrElse action.Id = _cPaylaterId OrElse action.Id = _cRecyclingId Then

        ' Clears the cached customer, product, price and validity values left by an earlier call,
        ' since the builders below read and write them.
        ResetFoundObjects()

        Dim lReaderPermissions As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        Dim lFoundPermission As GSDControl.PermissionView = Nothing
        Dim lPermissionIndex As Integer
        ' permission.Id is used as a zero-based index into the last read permissions. For example,
        ' Id "2" with three read permissions picks the third, while a non-numeric Id or an index
        ' of 3 leaves lFoundPermission Nothing, and the cancellation builder then returns Nothing.
        If Integer.TryParse(permission.Id, lPermissionIndex) Then
          If lReaderPermissions.Permissions IsNot Nothing AndAlso lPermissionIndex < lReaderPermissions.Permissions.Length Then
            lFoundPermission = lReaderPermissions.Permissions(lPermissionIndex)
          End If
        End If

        ' This must run before the builders, because the B2C and B2B list builders read the flags
        ' it sets.
        InitCanChangeB2BAndB2C(login, transaction)
        If action.Id = _cCancellationId Then

          Return GetAccessControlPermissionAttributeTypesForCancellation(login, shift, transaction, productOperation, lFoundPermission)
        ElseIf action.Id = _cReloadingId Then

          Return GetAccessControlPermissionAttributeTypesForReloading(login, shift, transaction, productOperation, lFoundPermission)
        ElseIf action.Id = _cRefundId Then

          Return GetAccessControlPermissionAttributeTypesForRefund(login, shift, transaction, productOperation, lFoundPermission)
        ElseIf action.Id = _cPaylaterId Then


          Return GetAccessControlPermissionAttributeTypesForPaylater(login, shift, transaction, productOperation, lFoundPermission)
        ElseIf action.Id = _cRecyclingId Then

          ' Recycling does not use the resolved permission; it looks up the view support of the
          ' reading medium used last, by its code and company.
          Dim lViewSupport As GData.GViewSupport = GData.GViewSupport.GetViewSupport(GGBasic.GetGCodeAndCompanyFromId(_lastUsedReadingMedium.Id))
          ' A reader that can also write gets a single attribute whose default value is a
          ' GPrintSupport object built from the support, printer and reader source.
          If lViewSupport IsNot Nothing AndAlso lViewSupport.Reader.ReaderType.Code = GDevice.GDeclaration.EReaderType.ReaderWriter Then
            Dim lPrintSupport As GData.GPrintSupport = New GData.GPrintSupport(lViewSupport.Support, lViewSupport.Reader.Printer, lViewSupport.ReaderSource)
            Dim lMediatypeModel As Skidata.Services.AttributeTypeView = New Skidata.Services.AttributeTypeView
            lMediatypeModel.Id = _cRecyclingMediaId
            lMediatypeModel.DefaultValue = lPrintSupport
            Return New Skidata.Services.AttributeTypeView() {lMediatypeModel}
          Else
            ' Other readers, or a missing view support, fall back to GetRecyclingMedia.
            Return New Skidata.Services.AttributeTypeView() {GetRecyclingMedia(login, shift, transaction, productOperation)}
          End If

        End If

      End If
      ' Reached for actions not listed above.
      Return Nothing
    End Function


    ''' <summary>
    ''' Sets _canChangeB2C and _canChangeB2B from the type of the last sale operation, the cash desk
    ''' model of the login's sale profile and the cashier's rights.
    ''' </summary>
    Private Sub InitCanChangeB2BAndB2C(ByVal login As Skidata.CashDeskServices.LoginView, ByVal transaction As Skidata.CashDeskServices.TransactionView)

      'Read user rights from the last operation; the user right is defined at the cashier through the profile
      Dim lLastSOperation As New GSale.GSOperation
      ' The last operation is read into lLastSOperation, and its type decides the rules below.
      GGlobal.MyGSale.FindLastOperation(lLastSOperation)

      ' After a refund, the B2B customer may also change unless the desk model locks contract
      ' customers and the transaction already has one. After any other operation, only the B2C
      ' customer may change.
      If lLastSOperation.OperationType = GSale.GDeclaration.EOperation.Refund Then

        _canChangeB2C = True
        ' This defaults to locked, so a missing cash desk model makes an existing B2B customer
        ' block changes.
        Dim lLockContractCustomer As Boolean = True

        Dim lGCashDeskModel As GData.GCashDeskModel
        lGCashDeskModel = HelperModule.GetGCashDeskModel(login.SaleProfileId) 'cashdeskModell of current shift

        If lGCashDeskModel IsNot Nothing Then
          lLockContractCustomer = lGCashDeskModel.LockContractCustomer.Value
        End If

        ' Example: after a refund, a transaction with a B2B id gets _canChangeB2B True when the
        ' model's LockContractCustomer is False and False when it is True; an empty or Nothing id
        ' gives True either way.
        If lLockContractCustomer = True AndAlso transaction.B2BCustomerId IsNot Nothing AndAlso transaction.B2BCustomerId <> "" Then

          _canChangeB2B = False

        Else

          _canChangeB2B = True

        End If

      Else

        _canChangeB2C = True
        _canChangeB2B = False

      End If

      Dim lCashier As GData.GCashier
      lCashier = HelperModule.GetGCashier(login.UserId)

      If lCashier IsNot Nothing Then
        ' The cashier right can only withdraw the B2C permission, never grant it; without a
        ' cashier record the value from above stays.
        _canChangeB2C = If(_canChangeB2C, lCashier.Allow("SCRMClientManagement"), False)
      End If

    End Sub

    ''' <summary>
    ''' Restores the shared cache to its starting values: no customer, price group, product or
    ''' price, a validity unit of 1, a start date of today, zero credit and unit, and
    ''' _unitPriceFound False.
    ''' </summary>
    Private Sub ResetFoundObjects()
      _lastFoundContractCustomer = Nothing
      _lastFoundPriceGroup = Nothing
      _lastFoundProduct = Nothing
      _lastFoundValidityUnit = 1
      _lastFoundValidityStartDate = New GBasic.GBDate(Date.Today)
      _lastFoundValidityEndDate = Nothing
      _lastFoundUnitPrice = Nothing
      _unitPriceFound = False
      _lastFoundCredit = 0
      _lastFoundUnit = 0
    End Sub

#Region "BLOCKING"   '----------------------------------------------------------------------------

    ''' <summary>
    ''' Builds the three blocking attributes (start date, end date and message, in that order);
    ''' forPermission only selects the default message text.
    ''' </summary>
    Private Function GetAccessControlAttributeTypesForBlocking(ByVal forPermission As Boolean) As Skidata.Services.AttributeTypeView()

      Dim lAttributeTypes As New List(Of Skidata.Services.AttributeTypeView)
      Dim lListChoice As Boolean = False
      Dim lMoreInfo As New GData.GMoreInfo

      Dim lMessageModel As Skidata.Services.AttributeTypeView
      Dim lMessageDefaultValue As String = String.Empty
      ' These are the default message bounds when no blocking-reason more-info is configured: at
      ' most 64 characters and no minimum.
      Dim lMessageMaxLength As Integer = 64
      Dim lMessageMinLength As Integer = 0

      ' Configuration may name a more-info record as the blocking reason; that record's type,
      ' default and length limits then shape the message attribute.
      If Not String.IsNullOrEmpty(GGlobal.MyGData.GDConfig.BlockingReason_Code.Value) AndAlso _
        GGlobal.MyGData.FindMoreInfo(GGlobal.MyGData.GDConfig.BlockingReason_CompanyCode, GGlobal.MyGData.GDConfig.BlockingReason_Code, lMoreInfo) Then

        ' Only the IL more-info type turns the message into a choice from an info list.
        If lMoreInfo.MIType = GData.GDeclaration.EMoreInfoType.IL Then
          lListChoice = True
        End If

        lMessageDefaultValue = lMoreInfo.DefaultValue.Value

        ' MaxLength is capped at 64, and MinLength is kept only while it is below that cap; e.g.
        ' MaxLength 100 with MinLength 70 gives 64 and 0, while MaxLength 40 with MinLength 10
        ' gives 40 and 10.
        lMessageMaxLength = CInt(IIf(lMoreInfo.MaxLength < 64, lMoreInfo.MaxLength, 64))
        lMessageMinLength = CInt(IIf(lMoreInfo.MinLength < lMessageMaxLength, lMoreInfo.MinLength, 0))

      End If


      If lListChoice Then
        Dim lInfoList As List(Of GData.GInfoListItem)
        Dim lListItemViewList As List(Of Skidata.Services.ListItemView)
        Dim lListAttributeTypeModel As Skidata.Services.ListAttributeTypeView

        lInfoList = New List(Of GData.GInfoListItem)
        lListItemViewList = New List(Of Skidata.Services.ListItemView)()

        ' Each info-list item becomes a ListItemView with its code as id and its label as text; if
        ' the list is not found, the choice stays empty.
        If GGlobal.MyGData.FindInfoListItems(lMoreInfo.InfoList_CompanyCode, _
                                             lMoreInfo.InfoListCode, lInfoList) Then
          For Each ls As GData.GInfoListItem In lInfoList
            Dim listItemView As New Skidata.Services.ListItemView(ls.Code.Value, ls.Label.Value)
            lListItemViewList.Add(listItemView)
          Next
        End If

        lListAttributeTypeModel = New Skidata.Services.ListAttributeTypeView()
        'no value to choose
        If lListItemViewList.Count = 1 Then
          lListAttributeTypeModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
        End If

        lListAttributeTypeModel.List = lListItemViewList.ToArray
        ' With free edit on, text outside the list is accepted within the same length bounds as
        ' the plain string form.
        If lMoreInfo.FreeEdit.Value Then
          lListAttributeTypeModel.ValueOutsideList = New Skidata.Services.StringAttributeTypeView()
          lListAttributeTypeModel.ValueOutsideList.MaxLength = lMessageMaxLength
          lListAttributeTypeModel.ValueOutsideList.MinLength = lMessageMinLength
          lListAttributeTypeModel.ValueOutsideListAuthorized = True
        Else
          lListAttributeTypeModel.ValueOutsideListAuthorized = False
        End If

        lMessageModel = lListAttributeTypeModel
      Else
        ' A blocking reason that is not a list, or no configured reason, gives a free-text
        ' attribute with the computed bounds.
        lMessageModel = New Skidata.Services.StringAttributeTypeView _
                            With {
                              .MaxLength = lMessageMaxLength, _
                              .MinLength = lMessageMinLength
                            }
      End If

      lMessageModel.Id = _cBlockingMessageId
      lMessageModel.StringRepresentation = FindMessage(LocalizationEnum.BlockingMessage)
      ' A more-info default wins; otherwise the localized text for a blocked permission or a
      ' blocked application is used.
      If String.IsNullOrEmpty(lMessageDefaultValue) Then
        lMessageModel.DefaultValue = IIf(forPermission, FindMessage(LocalizationEnum.BlockedPermission), FindMessage(LocalizationEnum.BlockedApplication))
      Else
        lMessageModel.DefaultValue = lMessageDefaultValue
      End If


      ' The end date defaults to the season end and the start date to today; both are bounded by
      ' the configured season.
      Dim blockingEndDateModel As Skidata.Services.DateAttributeTypeView = New Skidata.Services.DateAttributeTypeView()
      blockingEndDateModel.Id = _cBlockingEndDateId
      blockingEndDateModel.StringRepresentation = FindMessage(LocalizationEnum.BlockingEndDate)
      blockingEndDateModel.DefaultValue = GGlobal.MyGData.GDConfig.EndDate.Value
      blockingEndDateModel.MinValue = GGlobal.MyGData.GDConfig.StartDate.Value
      blockingEndDateModel.MaxValue = GGlobal.MyGData.GDConfig.EndDate.Value
      blockingEndDateModel.DateType = Skidata.Services.DateAttributeTypeEnum.Full

      Dim blockingStartDateModel As Skidata.Services.DateAttributeTypeView = New Skidata.Services.DateAttributeTypeView()
      blockingStartDateModel.Id = _cBlockingStartDateId
      blockingStartDateModel.StringRepresentation = FindMessage(LocalizationEnum.BlockingStartDate)
      blockingStartDateModel.DefaultValue = Date.Today
      blockingStartDateModel.MinValue = GGlobal.MyGData.GDConfig.StartDate.Value
      blockingStartDateModel.MaxValue = GGlobal.MyGData.GDConfig.EndDate.Value
      blockingStartDateModel.DateType = Skidata.Services.DateAttributeTypeEnum.Full

      ' The order of this list is the order of the returned attributes.
      lAttributeTypes.Add(blockingStartDateModel)
      lAttributeTypes.Add(blockingEndDateModel)
      lAttributeTypes.Add(lMessageModel)
      Return lAttributeTypes.ToArray
    End Function

#End Region

    ''' <summary>
    ''' Builds the cancellation form and returns Nothing when no read permission was resolved.
    ''' </summary>
    Private Function GetAccessControlPermissionAttributeTypesForCancellation(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As Skidata.CashDeskServices.ShiftView, ByVal transaction As Skidata.CashDeskServices.TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal permission As GSDControl.PermissionView) As Skidata.Services.AttributeTypeView()

      If permission Is Nothing Then
        Return Nothing
      End If

      Dim attributeTypes As List(Of Skidata.Services.AttributeTypeView) = New List(Of Skidata.Services.AttributeTypeView)()
      Dim lGClientPC As GGCLient.GClient = Nothing
      ' The B2C builder returns the client it found through lGClientPC, and the B2B builder then
      ' uses that client to look up its contract customer.
      Dim B2CCustomerModel As Skidata.Services.ListAttributeTypeView = GetB2CCustomerAttributeType(login, permission, lGClientPC)
      ' A permission that already carries a B2C customer gets cNotNull while the client connection
      ' is up; the flag is OR-ed in, so existing restrictions stay.
      If B2CCustomerModel IsNot Nothing AndAlso GGlobal.MyGClient.IsConnected AndAlso permission.IsKnownB2CCustomer Then
        B2CCustomerModel.AttributeValueRestrictions = B2CCustomerModel.AttributeValueRestrictions Or Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
      End If
      Dim B2BCustomerModel As Skidata.Services.ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, productOperation, lGClientPC, permission, False)
      ' The price category is built before the product lookup below, which uses
      ' _lastFoundPriceGroup; that field is Nothing after ResetFoundObjects unless something has
      ' set it since.
      Dim PriceCategoryModel As Skidata.Services.ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transaction, productOperation, permission, False, False)


      Dim validityStartDateModel As Skidata.Services.DateAttributeTypeView = New Skidata.Services.DateAttributeTypeView()
      validityStartDateModel.Id = _cValidityStartDateId
      validityStartDateModel.StringRepresentation = FindMessage(LocalizationEnum.ValidityStartDate)
      validityStartDateModel.DateType = Skidata.Services.DateAttributeTypeEnum.Full

      ' Without a start date on the permission, the date is editable within the season and
      ' defaults to the product operation's start date. With one, it takes the permission's date,
      ' is marked cNotNull and has no bounds.
      If Not permission.IsKnownStartValididityDate Then
        _lastFoundValidityStartDate.Value = productOperation.ValidityStartDate
        validityStartDateModel.DefaultValue = _lastFoundValidityStartDate.Value
        validityStartDateModel.MinValue = GGlobal.MyGData.GDConfig.StartDate.Value
        validityStartDateModel.MaxValue = GGlobal.MyGData.GDConfig.EndDate.Value
      Else
        validityStartDateModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
        _lastFoundValidityStartDate.Value = permission.StartValididityDate
        validityStartDateModel.DefaultValue = _lastFoundValidityStartDate.Value
        validityStartDateModel.MinValue = Date.MinValue
        validityStartDateModel.MaxValue = Date.MaxValue
      End If


      ' The validity unit, start date and product are stored in the shared fields before
      ' GetValidityEndDateAttributeType and GetCancellationPriceAttributeType are called.
      _lastFoundValidityUnit = permission.TicketUsage

      Dim lPriceGroupCode As String = Nothing
      If _lastFoundPriceGroup IsNot Nothing Then
        lPriceGroupCode = GBasic.GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
      End If

      ' The ticket id combines company code, code and ticket usage; the price group code is
      ' Nothing when no price group is cached.
      _lastFoundProduct = HelperModule.GetGTicket(lPriceGroupCode, GBasic.GGBasic.FormatId(New GBasic.GBString(permission.TicketCompanyCode), New GBasic.GBString(permission.TicketCode), permission.TicketUsage))

      Dim validityEndDateModel As Skidata.Services.DateAttributeTypeView = GetValidityEndDateAttributeType()
      Dim cancellationPriceModel As Skidata.Services.NumericAttributeTypeView = GetCancellationPriceAttributeType(permission)

      ' The resulting order is cancellation price, end date, start date, price category, B2B
      ' customer, B2C customer; optional entries are left out when their builder returned Nothing.
      attributeTypes.Add(cancellationPriceModel)
      If validityEndDateModel IsNot Nothing Then
        attributeTypes.Add(validityEndDateModel)
      End If
      attributeTypes.Add(validityStartDateModel)

      If PriceCategoryModel IsNot Nothing Then
        attributeTypes.Add(PriceCategoryModel)
      End If
      If B2BCustomerModel IsNot Nothing Then
        attributeTypes.Add(B2BCustomerModel)
      End If
      If B2CCustomerModel IsNot Nothing Then
        attributeTypes.Add(B2CCustomerModel)
      End If

      Return attributeTypes.ToArray()

    End Function

#End Region

    ''' <summary>
    ''' Builds the B2C customer list, which is always non-null, and returns the matching client or
    ''' Nothing through foundClient.
    ''' </summary>
    Private Function GetB2CCustomerAttributeType(ByVal login As Skidata.CashDeskServices.LoginView, ByVal permission As GSDControl.PermissionView, ByRef foundClient As GGCLient.GClient) As Skidata.Services.ListAttributeTypeView

      Dim lClientModel As Skidata.Services.ListAttributeTypeView = Nothing
      ' A permission with a known B2C customer gets a one-item list marked cNotNull: the client if
      ' the client store finds it, else the None item.
      If permission.IsKnownB2CCustomer Then

        lClientModel = New Skidata.Services.ListAttributeTypeView()
        lClientModel.Id = _cB2CCustomerId
        lClientModel.StringRepresentation = FindMessage(LocalizationEnum.B2CCustomer)
        lClientModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
        lClientModel.ValueOutsideListAuthorized = False

        foundClient = New GGCLient.GClient()

        If GGlobal.MyGClient.FindClient(New GBasic.GBString(permission.B2CCustomerCompanyCode), New GBasic.GBString(permission.B2CCustomerCode), foundClient) Then
          ' The item id is the formatted company code and code, the same form the other branch
          ' splits with GetCompanyCodeFromId and GetCodeFromId.
          Dim lClientItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(foundClient.CompanyCode, foundClient.Code), GGlobal.MyGData.GetLabel(foundClient))
          lClientModel.List = New Skidata.Services.ListItemView() {lClientItem}
          lClientModel.DefaultValue = lClientItem
        Else
          ' A permission naming a client that is not found passes no client on to the B2B builder.
          foundClient = Nothing
          Dim lNoneItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(_cNoneId, String.Empty)
          lClientModel.List = New Skidata.Services.ListItemView() {lNoneItem}
          lClientModel.DefaultValue = lNoneItem
        End If

      Else

        ' Without a B2C customer on the permission, the list holds only the None item.
        lClientModel = New Skidata.Services.ListAttributeTypeView()
        lClientModel.Id = _cB2CCustomerId
        lClientModel.StringRepresentation = FindMessage(LocalizationEnum.B2CCustomer)
        lClientModel.ValueOutsideListAuthorized = False
        Dim lB2CCustomerItemsList As List(Of Skidata.Services.ListItemView) = New List(Of Skidata.Services.ListItemView)()
        Dim lNoneItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(_cNoneId, String.Empty)
        lB2CCustomerItemsList.Add(lNoneItem)

        ' A model without a default gets None and passes no client on.
        If lClientModel.DefaultValue Is Nothing Then 'If no default value is defined, set it to None
          lClientModel.DefaultValue = lNoneItem
          foundClient = Nothing
        ElseIf TypeOf lClientModel.DefaultValue Is Skidata.Services.ListItemView Then
          Dim lSelectedClientItem As Skidata.Services.ListItemView = CType(lClientModel.DefaultValue, Skidata.Services.ListItemView)
          foundClient = New GGCLient.GClient()
          If Not GGlobal.MyGClient.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(lSelectedClientItem.Id), GBasic.GGBasic.GetCodeFromId(lSelectedClientItem.Id), foundClient) Then
            foundClient = Nothing
          End If

        End If

        ' With only None in the list there is nothing to pick, so the attribute is marked
        ' cNotNull.
        If lB2CCustomerItemsList.Count = 1 Then
          lClientModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
        End If

        lClientModel.List = lB2CCustomerItemsList.ToArray

      End If

      ' When InitCanChangeB2BAndB2C set _canChangeB2C False, cNotNull is added on top of whatever
      ' restriction the branch chose.
      If Not _canChangeB2C Then
        lClientModel.AttributeValueRestrictions = lClientModel.AttributeValueRestrictions Or Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
      End If

      Return lClientModel

    End Function

    ''' <summary>
    ''' Builds the B2B customer list and records the contract customer in
    ''' _lastFoundContractCustomer; reloadingMode True ignores the B2B customer stored on the
    ''' permission.
    ''' </summary>
    Private Function GetB2BCustomerAttributeType(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As Skidata.CashDeskServices.ShiftView, ByVal transaction As Skidata.CashDeskServices.TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal gClient As GGCLient.GClient, ByVal permission As GSDControl.PermissionView, ByVal reloadingMode As Boolean) As Skidata.Services.ListAttributeTypeView

      Dim lClientModel As Skidata.Services.ListAttributeTypeView = Nothing
      ' Outside reloading, a permission with a known B2B customer gets a one-item list marked
      ' cNotNull: its contract customer if found, else None.
      If Not reloadingMode AndAlso permission.IsKnownB2BCustomer Then
        lClientModel = New Skidata.Services.ListAttributeTypeView()
        lClientModel.Id = _cB2BCustomerId
        lClientModel.StringRepresentation = FindMessage(LocalizationEnum.B2BCustomer)
        lClientModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
        lClientModel.ValueOutsideListAuthorized = False
        _lastFoundContractCustomer = HelperModule.GetGContractCustomer(GBasic.GGBasic.FormatId(New GBasic.GBString(permission.B2BCustomerCompanyCode), New GBasic.GBString(permission.B2BCustomerCode)))
        If _lastFoundContractCustomer IsNot Nothing Then

          Dim lContractCustomerItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(_lastFoundContractCustomer.CompanyCode, _lastFoundContractCustomer.Code), GGlobal.MyGData.GetLabel(_lastFoundContractCustomer))
          lClientModel.List = New Skidata.Services.ListItemView() {lContractCustomerItem}
          lClientModel.DefaultValue = lContractCustomerItem

        Else
          Dim lNoneItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(_cNoneId, String.Empty)
          lClientModel.List = New Skidata.Services.ListItemView() {lNoneItem}
          lClientModel.DefaultValue = lNoneItem

        End If
      Else

        ' The client found by the B2C builder supplies a contract customer; without a client, the
        ' field keeps its value, which is Nothing after ResetFoundObjects.
        If gClient IsNot Nothing Then
          _lastFoundContractCustomer = HelperModule.GetGContractCustomer(GBasic.GGBasic.FormatId(gClient.ContractCustomer_CompanyCode, gClient.ContractCustomer_Code))
        End If

        ' No contract customer, or a permission without a B2B customer, gives a list of None plus
        ' every B2B customer the service offers for this transaction.
        If _lastFoundContractCustomer Is Nothing OrElse Not permission.IsKnownB2BCustomer Then
          lClientModel = New Skidata.Services.ListAttributeTypeView()
          lClientModel.Id = _cB2BCustomerId
          lClientModel.StringRepresentation = FindMessage(LocalizationEnum.B2BCustomer)
          lClientModel.ValueOutsideListAuthorized = False
          Dim lB2BCustomerItemsList As List(Of Skidata.Services.ListItemView) = New List(Of Skidata.Services.ListItemView)()
          Dim lNoneItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(_cNoneId, String.Empty)
          lB2BCustomerItemsList.Add(lNoneItem)

          Dim defB2BCustomer As Skidata.CashDeskServices.B2BCustomerView = Nothing
          ' The preselection prefers the client's contract customer and falls back to the
          ' transaction's B2B customer.
          If _lastFoundContractCustomer IsNot Nothing Then
            defB2BCustomer = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(_lastFoundContractCustomer.CompanyCode, _lastFoundContractCustomer.Code))
          ElseIf Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
            defB2BCustomer = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, transaction.B2BCustomerId)
          End If

          Dim lB2BCustomers As Skidata.CashDeskServices.B2BCustomerView() = Skidata.CashDeskServices.B2BCustomerServiceManager.MyInstance.GetB2BCustomers(login, shift, transaction, productOperation)
          If lB2BCustomers IsNot Nothing AndAlso lB2BCustomers.Length > 0 Then

            For Each lB2BCustomer As Skidata.CashDeskServices.B2BCustomerView In lB2BCustomers
              Dim lListItemView As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(lB2BCustomer.Id, lB2BCustomer.StringRepresentation)
              lB2BCustomerItemsList.Add(lListItemView)

              ' Preselection matches by id; e.g. a transaction B2B id missing from the service
              ' list leaves the default unset, so None is chosen below.
              If Not defB2BCustomer Is Nothing AndAlso lB2BCustomer.Id = defB2BCustomer.Id Then
                lClientModel.DefaultValue = lListItemView
              End If
            Next
          End If

          'If no default value is defined, set it to None
          If lClientModel.DefaultValue Is Nothing Then
            lClientModel.DefaultValue = lNoneItem
          End If

          ' Only None in the list means no B2B customer is available, and the attribute is marked
          ' cNotNull.
          If lB2BCustomerItemsList.Count = 1 Then
            lClientModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
          End If

          lClientModel.List = lB2BCustomerItemsList.ToArray

        Else
          ' When a contract customer is found and the permission has a B2B customer, that customer
          ' is offered preselected, along with None, with cNotConstrained.
          lClientModel = New Skidata.Services.ListAttributeTypeView()
          lClientModel.Id = _cB2BCustomerId
          lClientModel.StringRepresentation = FindMessage(LocalizationEnum.B2BCustomer)
          lClientModel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.cNotConstrained
          lClientModel.ValueOutsideListAuthorized = False
          Dim customerItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(_lastFoundContractCustomer.CompanyCode, _lastFoundContractCustomer.Code), GGlobal.MyGData.GetLabel(_lastFoundContractCustomer))
          Dim lNoneItem As Skidata.Services.ListItemView = New Skidata.Services.ListItemView(_cNoneId, String.Empty)
          lClientModel.List = New Skidata.Services.ListItemView() {customerItem, lNoneItem}
          lClientModel.DefaultValue = customerItem
        End If
      End If

      ' cNotNull is added when InitCanChangeB2BAndB2C forbade B2B changes or, outside reloading,
      ' when the client already has a non-empty contract customer code.
      If (Not _canChangeB2B) OrElse (Not reloadingMode AndAlso gClient IsNot Nothing AndAlso _
                                      gClient.ContractCustomer_Code IsNot Nothing AndAlso _
                                      gClient.ContractCustomer_Code.Value <> "") Then
        lClientModel.AttributeValueRestrictions = lClientModel.AttributeValueRestrictions Or Skidata.Services.AttributeValueRestrictionsEnum.cNotNull
      End If
      Return lClientModel

    End Function

  End Class
End Namespace
