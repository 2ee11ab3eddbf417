' Reacts to cash desk attribute edits on access-control permissions of a data carrier. When the
' operator changes one attribute (customer, price category, product, reload unit, validity start
' date or credit), it recomputes and returns the attribute types that depend on it. Results are
' carried between calls in shared fields such as _lastFoundPriceGroup, _lastFoundProduct,
' _lastFoundValidityUnit, _lastFoundUnitPrice and _lastFoundCredit, so the order of edits matters:
' the price group feeds product lookup, and the product and validity unit feed price lookup. Both
' public overrides skip carriers of other applications and resolve the card permission by index
' into the last read permission data. They then dispatch on the action: cancellation, reloading,
' refund or paylater.
Imports GGlobal
Imports System.Windows.Forms
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports GConfiguratorServices
Imports GCashDeskService.Components
Imports GTransmission
Imports Skidata.Internationalization
Imports GBasic
Imports System.Drawing
Imports GCRMService
Imports GSDControl
Imports GCashDeskService.CashDeskServices
Imports System.Data.Common
Imports GBCard
Imports GData
Imports GSale
Imports GDevice


Namespace AccessControl
Partial Public Class GDataCarrierService
    Inherits DataCarrierService

#Region "Id"

#End Region

#Region "Local Variables"

#End Region

#Region "Refund"
    ''' <summary>
    ''' Builds the fixed, single-choice refund product list for the selected price group. The ticket
    ''' on the permission is looked up first. If there is no price group, no such ticket, or the
    ''' group fails the link-ticket check, only the none item is offered. Otherwise the permission
    ''' ticket's refund ticket becomes _lastFoundProduct and the only item. Either way
    ''' _lastFoundValidityUnit is set, so later price lookups use a consistent unit.
    ''' </summary>
    Private Function GetRefundProductAttributeType(ByVal login As LoginView, ByVal permission As PermissionView) As ListAttributeTypeView
        Dim type As New ListAttributeTypeView

        type.Id = _cRefundProductId
        type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.RefundProduct)

        type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed

        ' Stays Nothing when no price category has been chosen yet; GetGTicket receives it
        ' unchanged.
        Dim gPriceGroup As String = Nothing
        If Not _lastFoundPriceGroup Is Nothing Then
            gPriceGroup = GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
        End If

        Dim gDefaultTicket As GData.GTicket = HelperModule.GetGTicket(gPriceGroup, GBasic.GGBasic.FormatId(New GBString(permission.TicketCompanyCode), New GBString(permission.TicketCode), permission.TicketUsage))

        ' The link-ticket test only applies when the price group belongs to a group, meaning
        ' either group key part is non-empty. A standalone price group skips it.
        If _lastFoundPriceGroup Is Nothing OrElse gDefaultTicket Is Nothing OrElse ((_lastFoundPriceGroup.Group_CompanyCode.Value.Length <> 0 OrElse _lastFoundPriceGroup.Group_Code.Value.Length <> 0) AndAlso Not _
           _lastFoundPriceGroup.IsLinkTicketGroup(gDefaultTicket.RefundTicket_Code, gDefaultTicket.RefundTicket_MinUnit.Value)) Then
            ' Clearing the product matters because the unit price and cancellation price lookups
            ' read _lastFoundProduct; keeping an earlier selection would price a product that is
            ' no longer offered.
            _lastFoundProduct = Nothing
            _lastFoundValidityUnit = 1

            Dim noneItem As New ListItemView(_cNoneId, String.Empty)
            type.List = New ListItemView() {noneItem}
            type.DefaultValue = noneItem
        Else
            ' The refund ticket is looked up by its company code, code and minimum unit under the
            ' same price group as the original ticket.
            _lastFoundProduct = HelperModule.GetGTicket(gPriceGroup, GBasic.GGBasic.FormatId(gDefaultTicket.RefundTicket_CompanyCode, gDefaultTicket.RefundTicket_Code, gDefaultTicket.RefundTicket_MinUnit.Value))
            If _lastFoundProduct Is Nothing Then
                _lastFoundValidityUnit = 1

                Dim noneItem As New ListItemView(_cNoneId, String.Empty)
                type.List = New ListItemView() {noneItem}
                type.DefaultValue = noneItem
            Else
                ' The refund product's minimum unit becomes the validity unit used for its price
                ' lookup.
                _lastFoundValidityUnit = _lastFoundProduct.MinUnit

                ' The item id joins company code, code and minimum unit, and the label is built
                ' for that minimum unit.
                Dim productItem As New ListItemView(GGBasic.FormatId(_lastFoundProduct.CompanyCode, _lastFoundProduct.Code, _lastFoundProduct.MinUnit), GGlobal.MyGData.GetLabel(_lastFoundProduct, _lastFoundProduct.MinUnit))
                type.List = New ListItemView() {productItem}
                type.DefaultValue = productItem
            End If
        End If

        Return type
    End Function

    ''' <summary>
    ''' Builds the cancellation price field and records in _unitPriceFound whether a price was
    ''' obtained. A price already known on the permission wins. Otherwise the last product is priced
    ''' in the last price group for the cached validity unit, the main currency and the cached
    ''' validity start date, with 0 as the default when that is impossible. Example: unknown ticket
    ''' price, no price group chosen → default 0 and _unitPriceFound False.
    ''' </summary>
    Private Function GetCancellationPriceAttributeType(ByVal permission As PermissionView) As NumericAttributeTypeView
        Dim type As New NumericAttributeTypeView

        type.Id = _cCancellationPriceId
        type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.Price)

        type.NumericType = NumericAttributeTypeEnum.Decimal

        If Not permission.IsKnownTicketPrice Then
            Dim unitPrice As New GBDouble, unitPriceB As New GBDouble
            ' OrElse short-circuits, so the price lookup only runs when both a price group and a
            ' product are cached; unitPriceB is filled but not used here.
            If _lastFoundPriceGroup Is Nothing OrElse _lastFoundProduct Is Nothing OrElse Not _lastFoundPriceGroup.FindPriceWithDateWithLinkTicket(_lastFoundProduct, _lastFoundValidityUnit, GGlobal.MyGData.MainCurrency.Code, _lastFoundValidityStartDate, _
                                                unitPrice, unitPriceB) Then
                _unitPriceFound = False
                unitPrice.Value = 0
            Else
                _unitPriceFound = True
            End If

            type.DefaultValue = New Decimal(unitPrice.Value)
        Else
            _unitPriceFound = True
            type.DefaultValue = New Decimal(permission.TicketPrice)
        End If

        ' The price is locked when it came from the permission together with a price group code,
        ' or when the product's price mode is not direct. In all other cases the restriction is
        ' left at its default.
        If (permission.IsKnownTicketPrice AndAlso Not String.IsNullOrEmpty(permission.PriceGroupCode)) OrElse
            (Not _lastFoundProduct Is Nothing AndAlso _lastFoundProduct.PriceMode <> GData.GDeclaration.ETicketPriceMode.ctpmDirect) Then
            type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed
        End If

        Return type
    End Function

    ''' <summary>
    ''' Returns a unit price field only when the displayed value must change, comparing against
    ''' _lastFoundUnitPrice from the previous call; Nothing means the caller adds no field. Example:
    ''' cached 12.5 and lookup gives 12.5 → Nothing; lookup gives 15 → field showing 15, cache set
    ''' to 15. It also sets _unitPriceFound.
    ''' </summary>
    Private Function GetUnitPriceAttributeType(ByVal login As LoginView) As StringAttributeTypeView
        If _lastFoundPriceGroup Is Nothing OrElse _lastFoundProduct Is Nothing Then
            _unitPriceFound = False
            ' With no price group or product, a zero field is sent only if a non-zero price was
            ' shown before; otherwise there is nothing to update.
            If _lastFoundUnitPrice <> 0 Then
                _lastFoundUnitPrice = 0
                Dim type As New StringAttributeTypeView

                type.Id = _cUnitPriceId
                type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.UnitPrice)

                type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed
                type.DefaultValue = GCurrencyService.MyInstance.Format(_lastFoundUnitPrice, GCurrencyService.MyInstance.GetMainCurrency(login))

                Return type
            Else
                Return Nothing
            End If

        Else
            Dim unitPrice As New GBDouble, unitPriceB As New GBDouble
            ' Same lookup inputs as the cancellation price: validity unit, main currency and
            ' validity start date.
            If _lastFoundPriceGroup.FindPriceWithDateWithLinkTicket(_lastFoundProduct, _lastFoundValidityUnit, GGlobal.MyGData.MainCurrency.Code, _lastFoundValidityStartDate, unitPrice, unitPriceB) Then
                Dim newUnitPrice As Decimal = New Decimal(unitPrice.Value)
                _unitPriceFound = True

                If newUnitPrice <> _lastFoundUnitPrice Then
                    _lastFoundUnitPrice = newUnitPrice
                    Dim type As New StringAttributeTypeView

                    type.Id = _cUnitPriceId
                    type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.UnitPrice)

                    type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed
                    type.DefaultValue = GCurrencyService.MyInstance.Format(_lastFoundUnitPrice, GCurrencyService.MyInstance.GetMainCurrency(login))

                    Return type
                Else
                    Return Nothing
                End If

            Else
                ' A failed lookup always resets to 0 and returns the zero field, even when 0 is
                ' already cached.
                _unitPriceFound = False
                _lastFoundUnitPrice = 0
                Dim type As New StringAttributeTypeView

                type.Id = _cUnitPriceId
                type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.UnitPrice)

                type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed
                type.DefaultValue = GCurrencyService.MyInstance.Format(_lastFoundUnitPrice, GCurrencyService.MyInstance.GetMainCurrency(login))

                Return type
            End If
        End If
    End Function

    ''' <summary>
    ''' Total price is the cached unit price times the cached credit, formatted in the login's main
    ''' currency; e.g. 12.5 × 3 gives 37.5. It reads _lastFoundUnitPrice, so every caller runs
    ''' GetUnitPriceAttributeType first in the same call to refresh it.
    ''' </summary>
    Private Function GetPriceAttributeType(ByVal login As LoginView) As StringAttributeTypeView
        Dim type As New StringAttributeTypeView

        type.Id = _cPriceId
        type.StringRepresentation = Me.FindMessage(GDataCarrierService.LocalizationEnum.Price)

        type.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Fixed
        type.DefaultValue = GCurrencyService.MyInstance.Format(_lastFoundUnitPrice * _lastFoundCredit, GCurrencyService.MyInstance.GetMainCurrency(login))

        Return type
    End Function
#End Region

    ''' <summary>
    ''' Entry point when one attribute of a permission action changes. It returns Nothing for other
    ''' applications and for actions outside cancellation, reloading, refund and paylater.
    ''' </summary>
    Public Overrides Function SetPermissionActionAttribute(ByVal login As LoginView,
                                                           ByVal shift As ShiftView,
                                                           ByVal transaction As TransactionView,
                                                           ByVal productOperation As ProductOperationView,
                                                           ByVal dataCarrier As DataCarrierView,
                                                           ByVal application As DataCarrierApplicationView,
                                                           ByVal permission As DataCarrierPermissionView,
                                                           ByVal action As DataCarrierActionView,
                                                           ByVal attribute As AttributeView) As AttributeTypeView()

        If dataCarrier Is Nothing OrElse
           application Is Nothing OrElse
           application.Id <> _cApplicationId Then
            Return Nothing
        End If

        Dim pData As IReaderPermission.ReadPermissionData
        ' Permission details come from the data most recently read for this login, product
        ' operation and carrier, not from the view passed in.
        pData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)

        Dim index As Integer
        Dim Gpermission As GSDControl.PermissionView = Nothing

        ' The view's permission id is an index into the read permissions; e.g. id "2" with three
        ' read permissions selects Permissions(2). A non-numeric id or one past the end leaves
        ' Gpermission as Nothing for the handlers.
        If Integer.TryParse(permission.Id, index) AndAlso
           Not pData.Permissions Is Nothing AndAlso
           index < pData.Permissions.Length Then
            Gpermission = pData.Permissions(index)
        End If

        If action.Id = _cCancellationId OrElse
           action.Id = _cReloadingId OrElse
           action.Id = _cRefundId OrElse
           action.Id = _cPaylaterId Then
            Return SetPermissionActionAttributeForAccessControl(login, shift, transaction, productOperation, action, Gpermission, attribute)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Dispatches on which attribute was edited. Each case stores the new choice in its cached
    ''' field, then rebuilds only the fields that depend on it and skips builders that return
    ''' Nothing. If nothing remains, control falls through to the final Return Nothing.
    ''' </summary>
    Private Function SetPermissionActionAttributeForAccessControl(ByVal login As LoginView,
                                                                  ByVal shift As ShiftView,
                                                                  ByVal transaction As TransactionView,
                                                                  ByVal productOperation As ProductOperationView,
                                                                  ByVal action As DataCarrierActionView,
                                                                  ByVal permission As PermissionView,
                                                                  ByVal attribute As AttributeView) As AttributeTypeView()

        Select Case attribute.AttributeTypeId

            Case _cB2CCustomerId
                ' The attribute value is expected to be the selected ListItemView; its id is the
                ' customer key.
                Dim customerId As String = DirectCast(attribute.Value, ListItemView).Id

                Dim gCustomer As New GGCLient.GClient
                ' An empty id, the none id or an unknown client all give Nothing, so the B2B list
                ' is built without a B2C customer.
                If String.IsNullOrEmpty(customerId) OrElse customerId = _cNoneId OrElse Not GGlobal.MyGClient.FindClient(GGBasic.GetCompanyCodeFromId(customerId), GGBasic.GetCodeFromId(customerId), gCustomer) Then
                    gCustomer = Nothing
                End If

                Return {GetB2BCustomerAttributeType(login, shift, transaction, productOperation, gCustomer, permission, action.Id = _cReloadingId)}

            Case _cB2BCustomerId
                ' The contract customer is cached for the price category list built next.
                _lastFoundContractCustomer = HelperModule.GetGContractCustomer(DirectCast(attribute.Value, ListItemView).Id)

                Dim types As New List(Of AttributeTypeView)
                Dim type As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transaction, productOperation, permission, action.Id = _cReloadingId, action.Id = _cRefundId)
                If Not type Is Nothing Then
                    types.Add(type)
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cPriceCategoryId
                ' The chosen price group drives every later product and price lookup; each action
                ' then gets its own dependent fields.
                _lastFoundPriceGroup = HelperModule.GetGPriceGroup(DirectCast(attribute.Value, ListItemView).Id)

                Dim types As New List(Of AttributeTypeView)

                If action.Id = _cCancellationId Then
                    Dim type As DateAttributeTypeView = GetValidityEndDateAttributeType()
                    If Not type Is Nothing Then
                        types.Add(type)
                    End If

                    Dim type2 As NumericAttributeTypeView = GetCancellationPriceAttributeType(permission)
                    If Not type2 Is Nothing Then
                        types.Add(type2)
                    End If

                End If

                If action.Id = _cReloadingId Then
                    Dim type As ListAttributeTypeView = GetReloadingProductAttributeType(login, permission)
                    If Not type Is Nothing Then
                        types.Add(type)
                    End If

                    Dim type2 As DateAttributeTypeView = GetValidityEndDateAttributeType()
                    If Not type2 Is Nothing Then
                        types.Add(type2)
                    End If

                End If

                If action.Id = _cPaylaterId Then
                    Dim type As ListAttributeTypeView = GetPaylaterProductAttributeType(login, permission)
                    If Not type Is Nothing Then
                        types.Add(type)
                    End If
                End If

                If action.Id = _cRefundId Then
                    ' The refund product must be resolved before the unit price, because it sets
                    ' _lastFoundProduct and _lastFoundValidityUnit, which the unit price lookup
                    ' reads.
                    Dim type1 As ListAttributeTypeView = GetRefundProductAttributeType(login, permission)
                    If Not type1 Is Nothing Then
                        types.Add(type1)
                    End If


                    Dim type2 As StringAttributeTypeView = GetUnitPriceAttributeType(login)
                    If Not type2 Is Nothing Then
                        types.Add(type2)
                    End If

                    Dim type3 As StringAttributeTypeView = GetPriceAttributeType(login)
                    If Not type3 Is Nothing Then
                        types.Add(type3)
                    End If
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cReloadingProductId
                Dim gPriceGroup As String = Nothing
                If Not _lastFoundPriceGroup Is Nothing Then
                    gPriceGroup = GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
                End If

                ' The product is resolved under the current price group, so changing the category
                ' afterwards makes this selection stale until it is chosen again.
                _lastFoundProduct = HelperModule.GetGTicket(gPriceGroup, DirectCast(attribute.Value, ListItemView).Id)

                If Not _lastFoundProduct Is Nothing Then
                    ' The validity unit is taken from the selected item's id; a product that
                    ' cannot be found falls back to unit 1.
                    _lastFoundValidityUnit = GGBasic.GetValidityUnitFromId((DirectCast(attribute.Value, ListItemView).Id))
                Else
                    _lastFoundValidityUnit = 1
                End If

                Dim types As New List(Of AttributeTypeView)
                ' Order matters: unit and end date first, then credit, then unit price before
                ' total price, since the total reads the refreshed unit price.
                Dim type As NumericAttributeTypeView = GetReloadUnitAttributeType(permission)
                If Not type Is Nothing Then
                    types.Add(type)
                End If

                Dim type2 As DateAttributeTypeView = GetValidityEndDateAttributeType()
                If Not type2 Is Nothing Then
                    types.Add(type2)
                End If

                Dim type3 As NumericAttributeTypeView = GetReloadCreditAttributeType()
                If Not type3 Is Nothing Then
                    types.Add(type3)
                End If

                Dim type4 As StringAttributeTypeView = GetUnitPriceAttributeType(login)
                If Not type4 Is Nothing Then
                    types.Add(type4)
                End If

                Dim type5 As StringAttributeTypeView = GetPriceAttributeType(login)
                If Not type5 Is Nothing Then
                    types.Add(type5)
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cReloadUnitId
                Dim types As New List(Of AttributeTypeView)

                ' Integer.Parse throws on a value that is not an integer, so the field must
                ' deliver a whole number.
                _lastFoundUnit = Integer.Parse(attribute.Value.ToString)

                Dim type3 As NumericAttributeTypeView = GetReloadCreditAttributeType()
                If Not type3 Is Nothing Then
                    types.Add(type3)
                End If

                Dim type4 As StringAttributeTypeView = GetUnitPriceAttributeType(login)
                If Not type4 Is Nothing Then
                    types.Add(type4)
                End If

                Dim type5 As StringAttributeTypeView = GetPriceAttributeType(login)
                If Not type5 Is Nothing Then
                    types.Add(type5)
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cPaylaterProductId
                Dim gPriceGroup As String = Nothing
                If Not _lastFoundPriceGroup Is Nothing Then
                    gPriceGroup = GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
                End If
                ' Paylater product selection mirrors reloading: same lookup and the same fallback
                ' to unit 1.
                _lastFoundProduct = HelperModule.GetGTicket(gPriceGroup, DirectCast(attribute.Value, ListItemView).Id)


                If Not _lastFoundProduct Is Nothing Then
                    _lastFoundValidityUnit = GGBasic.GetValidityUnitFromId((DirectCast(attribute.Value, ListItemView).Id))
                Else
                    _lastFoundValidityUnit = 1
                End If

                Dim types As New List(Of AttributeTypeView)
                Dim type As DateAttributeTypeView = GetPaylaterTimeReloadAttributeType()
                If Not type Is Nothing Then
                    types.Add(type)
                End If

                Dim type2 As NumericAttributeTypeView = GetPaylaterPriceAttributeType(login)
                If Not type2 Is Nothing Then
                    types.Add(type2)
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cValidityStartDateId
                ' The start date feeds the dated price lookups, so prices are recomputed after it
                ' changes; cancellation recalculates its own price field, while the other actions
                ' refresh unit price and total.
                _lastFoundValidityStartDate.Value = DirectCast(attribute.Value, DateTime)
                Dim types As New List(Of AttributeTypeView)

                Dim type As DateAttributeTypeView = GetValidityEndDateAttributeType()
                If Not type Is Nothing Then
                    types.Add(type)
                End If

                If action.Id = _cCancellationId Then
                    Dim type2 As NumericAttributeTypeView = GetCancellationPriceAttributeType(permission)
                    If Not type2 Is Nothing Then
                        types.Add(type2)
                    End If
                Else
                    Dim type2 As StringAttributeTypeView = GetUnitPriceAttributeType(login)
                    If Not type2 Is Nothing Then
                        types.Add(type2)
                    End If

                    Dim type3 As StringAttributeTypeView = GetPriceAttributeType(login)
                    If Not type3 Is Nothing Then
                        types.Add(type3)
                    End If
                End If


                If types.Count > 0 Then
                    Return types.ToArray()
                End If

            Case _cCreditId
                ' A credit change normally leaves the unit price unchanged, so usually only the
                ' total comes back; e.g. credit 4 at 12.5 shows 50.
                _lastFoundCredit = Integer.Parse(attribute.Value.ToString)
                Dim types As New List(Of AttributeTypeView)

                Dim type2 As StringAttributeTypeView = GetUnitPriceAttributeType(login)
                If Not type2 Is Nothing Then
                    types.Add(type2)
                End If

                Dim type3 As StringAttributeTypeView = GetPriceAttributeType(login)
                If Not type3 Is Nothing Then
                    types.Add(type3)
                End If

                If types.Count > 0 Then
                    Return types.ToArray()
                Else
                    Return Nothing
                End If

        End Select
        ' Reached for attribute ids not listed above and for cases whose dependent list ended up
        ' empty.
        Return Nothing
    End Function



    ''' <summary>
    ''' Turns the finished attribute set into product operations using the same application guard
    ''' and permission lookup, then hands off to one builder per action. Other actions return
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetProductOperationsFromPermissionAction(ByVal login As LoginView,
                                                                       ByVal shift As ShiftView,
                                                                       ByVal transaction As TransactionView,
                                                                       ByVal productOperation As ProductOperationView,
                                                                       ByVal dataCarrier As DataCarrierView,
                                                                       ByVal application As DataCarrierApplicationView,
                                                                       ByVal permission As DataCarrierPermissionView,
                                                                       ByVal action As DataCarrierActionView,
                                                                       ByVal attributes As AttributeView()) As ProductOperationView()

        If dataCarrier Is Nothing OrElse
           application Is Nothing OrElse
           application.Id <> _cApplicationId Then
            Return Nothing
        End If

        Dim pData As IReaderPermission.ReadPermissionData
        pData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)

        Dim index As Integer
        Dim Gpermission As GSDControl.PermissionView = Nothing

        ' When TryParse fails, index is 0, but Gpermission stays Nothing; builders receive both
        ' values.
        If Integer.TryParse(permission.Id, index) AndAlso
           Not pData.Permissions Is Nothing AndAlso
           index < pData.Permissions.Length Then
            Gpermission = pData.Permissions(index)
        End If

        If action.Id = _cCancellationId Then
            Return GetProductOperationsFromAccessControlPermissionCancellation(login, shift, transaction, productOperation, dataCarrier, index, Gpermission, attributes)

        ElseIf action.Id = _cReloadingId Then
            Return GetProductOperationsFromAccessControlPermissionReloading(login, shift, transaction, productOperation, dataCarrier, index, Gpermission, attributes)

        ElseIf action.Id = _cRefundId Then
            Return GetProductOperationsFromAccessControlPermissionRefund(login, shift, transaction, productOperation, dataCarrier, index, Gpermission, attributes)

        ElseIf action.Id = _cPaylaterId Then
            Return GetProductOperationsFromAccessControlPermissionPaylater(login, shift, transaction, productOperation, dataCarrier, index, Gpermission, attributes)
        End If

        Return Nothing
    End Function


End Class
End Namespace
