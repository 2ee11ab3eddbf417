' Builds the attribute fields a cash desk shows when an access-control permission is reloaded,
' settled as pay-later, or refunded; each field is an attribute type view with an id, label,
' default, range and restriction. Each of the three entry methods resolves customers, price
' category, product and amounts in a fixed order, because later helpers read the _lastFound fields
' written by earlier ones: price group, product, validity unit, unit count, credit and unit price.
' The entry methods then assemble the fields into an array, adding optional ones only when their
' helper returned a view. Calling a helper out of order makes it work from values left from an
' earlier permission.
Imports GBasic
Imports GData
Imports GGCLient
Imports GSale
Imports GSDControl
Imports Skidata.CashDeskServices
Imports Skidata.Services
Namespace AccessControl
    Partial Public Class GDataCarrierService
        Inherits DataCarrierService

        'LEISTUNGSSCHLÜSSEL

        'STORNIERUNG 

        'RÜCKNAHME

#Region "Reloading Permission"
        ''' <summary>
        ''' Builds the price category field and sets _lastFoundPriceGroup, which the product helpers
        ''' read next. With neither reload nor refund mode and a price group code on the permission,
        ''' the field is a constant holding only that group; otherwise it lists the enabled price
        ''' categories the service offers.
        ''' </summary>
        Private Function GetPriceCategoryAttributeType(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, permission As GSDControl.PermissionView, reloadMode As Boolean, refundMode As Boolean) As ListAttributeTypeView
            Dim attributeTypeView As ListAttributeTypeView = Nothing

            ' Pay-later calls arrive here with both flags False, so a permission carrying a price
            ' group code is pinned to that one group and the operator cannot change it.
            If Not reloadMode AndAlso Not refundMode AndAlso Not String.IsNullOrEmpty(permission.PriceGroupCode) Then
                attributeTypeView = New ListAttributeTypeView()
                attributeTypeView.Id = _cPriceCategoryId
                attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.PriceCategory)
                attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
                attributeTypeView.ValueOutsideListAuthorized = False

                _lastFoundPriceGroup = GetGPriceGroup(GGBasic.FormatId(New GBasic.GBString(permission.PriceGroupCompanyCode), New GBasic.GBString(permission.PriceGroupCode)))

                ' If the group cannot be found, the field keeps no list and no default, and
                ' _lastFoundPriceGroup stays Nothing, so the product lookups run without a price
                ' group.
                If _lastFoundPriceGroup IsNot Nothing Then
                    Dim listItemView As New ListItemView(GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code), GGlobal.MyGData.GetLabel(_lastFoundPriceGroup))

                    attributeTypeView.List = {listItemView}
                    attributeTypeView.DefaultValue = listItemView

                End If
            Else
                Dim tempTransaction As TransactionView = Nothing

                ' When a contract customer was found earlier, categories are fetched for a
                ' temporary transaction carrying only that customer's B2B id, so the list follows
                ' the contract rather than the current transaction.
                If _lastFoundContractCustomer IsNot Nothing Then
                    tempTransaction = New TransactionView()
                    tempTransaction.B2BCustomerId = GGBasic.FormatId(_lastFoundContractCustomer.CompanyCode, _lastFoundContractCustomer.Code)
                Else
                    tempTransaction = transaction
                End If

                ' Cleared so that, if no category ends up as default, no group from a previous
                ' call is used.
                _lastFoundPriceGroup = Nothing

                attributeTypeView = New ListAttributeTypeView()
                attributeTypeView.Id = _cPriceCategoryId
                attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.PriceCategory)
                attributeTypeView.ValueOutsideListAuthorized = False

                Dim selectedPriceCategory As PriceCategoryView = Nothing
                ' In refund mode the preselection is the permission's own price group, which needs
                ' both codes; otherwise, including reload, it is the category already set on the
                ' product operation.
                If refundMode AndAlso Not String.IsNullOrEmpty(permission.PriceGroupCode) AndAlso Not String.IsNullOrEmpty(permission.PriceGroupCompanyCode) Then
                    selectedPriceCategory = ProductOperationServiceManager.MyInstance.GetPriceCategory(login, GGBasic.FormatId(New GBasic.GBString(permission.PriceGroupCompanyCode), New GBasic.GBString(permission.PriceGroupCode)))
                Else
                    selectedPriceCategory = ProductOperationServiceManager.MyInstance.GetPriceCategory(login, productOperation.PriceCategoryId)
                End If

                Dim listItemViews As New List(Of ListItemView)()

                For Each priceCategory In ProductOperationServiceManager.MyInstance.GetPriceCategories(login, shift, tempTransaction, Nothing)

                    ' Disabled categories are skipped entirely, so a preselected category that is
                    ' disabled never becomes the default.
                    If priceCategory.Enabled Then
                        Dim listItemView = New ListItemView(priceCategory.Id, priceCategory.StringRepresentation)
                        listItemViews.Add(listItemView)

                        If selectedPriceCategory IsNot Nothing AndAlso priceCategory.Id = selectedPriceCategory.Id Then
                            attributeTypeView.DefaultValue = listItemView
                            _lastFoundPriceGroup = GetGPriceGroup(listItemView.Id)
                        End If
                    End If
                Next

                ' Fallback: with no match the first enabled category becomes the default, e.g.
                ' enabled categories A and B with preselection C gives default A. If no category
                ' is enabled, the list is empty and both default and price group stay Nothing.
                If attributeTypeView.DefaultValue Is Nothing AndAlso listItemViews.Count > 0 Then
                    attributeTypeView.DefaultValue = listItemViews(0)
                    _lastFoundPriceGroup = GetGPriceGroup(listItemViews(0).Id)
                End If

                ' A single choice is shown as constant; with two or more the restriction is left
                ' at its initial value.
                If listItemViews.Count = 1 Then
                    attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
                End If

                attributeTypeView.List = listItemViews.ToArray()
            End If

            Return attributeTypeView
        End Function

        ''' <summary>
        ''' Returns the validity end date field only when its value has changed since the last call,
        ''' using _lastFoundValidityEndDate as a cache; otherwise it returns Nothing and callers
        ''' leave the field out.
        ''' </summary>
        Private Function GetValidityEndDateAttributeType() As DateAttributeTypeView
            ' Without price group, product or start date no end date can be computed; if one was
            ' shown before, a constant empty field is returned once to clear it.
            If _lastFoundPriceGroup Is Nothing OrElse _lastFoundProduct Is Nothing OrElse _lastFoundValidityStartDate Is Nothing Then
                If _lastFoundValidityEndDate IsNot Nothing Then
                    _lastFoundValidityEndDate = Nothing

                    Dim attributeTypeView = New DateAttributeTypeView()
                    attributeTypeView.Id = _cValidityEndDateId
                    attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ValidityEndDate)
                    attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
                    attributeTypeView.DefaultValue = Nothing
                    attributeTypeView.MinValue = (GGlobal.MyGData.GDConfig.StartDate.Value)
                    attributeTypeView.MaxValue = (GGlobal.MyGData.GDConfig.EndDate.Value)
                    attributeTypeView.DateType = DateAttributeTypeEnum.Date

                    Return attributeTypeView
                End If
            Else
                Dim validityEndDate As GBasic.GBDate = New GBasic.GBDate()
                ' The product computes the end date from the price group, start date and validity
                ' unit into validityEndDate; if it reports failure, Nothing is returned and the
                ' cached end date is kept.
                If _lastFoundProduct.CalculateStopValidityDateInPG(_lastFoundPriceGroup, _lastFoundValidityStartDate, _lastFoundValidityUnit, validityEndDate) Then

                    ' Example: a second call with the same start date yields the same end date, so
                    ' Nothing is returned and the field is not sent again.
                    If _lastFoundValidityEndDate Is Nothing OrElse _lastFoundValidityEndDate.Value <> validityEndDate.Value Then
                        _lastFoundValidityEndDate = validityEndDate
                        Dim attributeTypeView = New DateAttributeTypeView()
                        attributeTypeView.Id = _cValidityEndDateId
                        attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ValidityEndDate)
                        attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
                        attributeTypeView.DefaultValue = (_lastFoundValidityEndDate.Value)
                        attributeTypeView.MinValue = (GGlobal.MyGData.GDConfig.StartDate.Value)
                        attributeTypeView.MaxValue = (GGlobal.MyGData.GDConfig.EndDate.Value)
                        attributeTypeView.DateType = DateAttributeTypeEnum.Date

                        Return attributeTypeView
                    End If
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the reload unit field and sets _lastFoundUnit, which GetReloadCreditAttributeType
        ''' reads afterwards, so this must run first. The field starts as a constant 0, which is
        ''' used as is when no product is known.
        ''' </summary>
        Private Function GetReloadUnitAttributeType(permission As PermissionView) As NumericAttributeTypeView
            Dim attributeTypeView As New NumericAttributeTypeView()
            attributeTypeView.Id = _cReloadUnitId
            attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ReloadUnit)

            attributeTypeView.NumericType = Skidata.Services.NumericAttributeTypeEnum.Integer
            attributeTypeView.MinValue = 0
            attributeTypeView.MaxValue = 0
            attributeTypeView.DefaultValue = 0
            attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            _lastFoundUnit = 0

            If _lastFoundProduct IsNot Nothing Then
                ' Per-unit products let the operator choose the count, starting at 1.
                If _lastFoundProduct.PriceMode = GDeclaration.ETicketPriceMode.PerUnit Then
                    _lastFoundUnit = 1
                    attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Variable
                Else
                    ' For other price modes the default count is the duration of the matching
                    ' access-control product; the field stays constant, and stays 0 when no access
                    ' control is active or no product matches.
                    Dim accessControlProduct As New GSDControl.GProductView

                    Dim productFilter As New GSDControl.GProductFilter() With {
                        .Ticket = _lastFoundProduct,
                        .TicketUsage = permission.TicketUsage
                    }

                    If GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing Then
                        accessControlProduct = GSDControl.GAccessControl.CurrentAccessControl.GetAccessControlProduct(productFilter) 'nur für default Werte!

                        If accessControlProduct IsNot Nothing Then
                            _lastFoundUnit = accessControlProduct.Duration
                        End If
                    End If
                End If

                ' Any nonzero count opens the range 1 to 10000 with that count as default; e.g. a
                ' duration of 3 gives min 1, max 10000, default 3.
                If _lastFoundUnit <> 0 Then
                    attributeTypeView.MinValue = 1
                    attributeTypeView.MaxValue = 10000
                    attributeTypeView.DefaultValue = _lastFoundUnit
                End If
            End If

            Return attributeTypeView
        End Function

        ''' <summary>
        ''' Builds the credit field from the product's price mode: per-ticket and per-day give 1,
        ''' per-unit takes _lastFoundUnit, other modes and a missing product give 0. The field is
        ''' always constant, and _lastFoundCredit keeps the chosen value.
        ''' </summary>
        Private Function GetReloadCreditAttributeType() As NumericAttributeTypeView
            Dim attributeTypeView As New NumericAttributeTypeView()
            attributeTypeView.Id = _cCreditId
            attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.CreditTotalPrice)

            attributeTypeView.NumericType = Skidata.Services.NumericAttributeTypeEnum.Integer
            attributeTypeView.MinValue = 0
            attributeTypeView.MaxValue = 0
            attributeTypeView.DefaultValue = 0
            attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            _lastFoundCredit = 0

            If _lastFoundProduct IsNot Nothing Then
                Select Case _lastFoundProduct.PriceMode
                    Case GDeclaration.ETicketPriceMode.PerTicket, GDeclaration.ETicketPriceMode.PerDay
                        _lastFoundCredit = 1
                    Case GDeclaration.ETicketPriceMode.PerUnit
                        ' Relies on GetReloadUnitAttributeType having run, which sets
                        ' _lastFoundUnit to 1 for per-unit products.
                        _lastFoundCredit = _lastFoundUnit
                End Select

                If _lastFoundCredit <> 0 Then
                    attributeTypeView.MinValue = 1
                    attributeTypeView.MaxValue = 10000
                    attributeTypeView.DefaultValue = _lastFoundCredit
                End If
            End If

            Return attributeTypeView
        End Function

        ''' <summary>
        ''' Collects the fields for reloading a permission; returns Nothing when there is no
        ''' permission.
        ''' </summary>
        Private Function GetAccessControlPermissionAttributeTypesForReloading(login As LoginView,
                                                                              shift As ShiftView,
                                                                              transaction As TransactionView,
                                                                              productOperation As ProductOperationView,
                                                                              permission As GSDControl.PermissionView) As AttributeTypeView()
            If permission Is Nothing Then
                Return Nothing
            End If

            Dim result As New List(Of AttributeTypeView)()

            Dim client As GClient = Nothing
            ' The same client variable is handed first to the B2C customer lookup and then to the
            ' B2B customer lookup.
            Dim b2cCustomerAttributeType As ListAttributeTypeView = GetB2CCustomerAttributeType(login, permission, client)
            ' With the client service connected and a known B2C customer on the permission, the
            ' Constant flag is added to whatever restrictions the customer field already has, so
            ' the customer cannot be changed.
            If b2cCustomerAttributeType IsNot Nothing AndAlso GGlobal.MyGClient.IsConnected AndAlso permission.IsKnownB2CCustomer Then
                b2cCustomerAttributeType.AttributeValueRestrictions = b2cCustomerAttributeType.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.Constant
            End If

            Dim b2BCustomerAttributeType As ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, productOperation, client, permission, True) 'RS 58633
            ' Reload mode: the price category is picked from the available list, which also sets
            ' _lastFoundPriceGroup for the product lookup below.
            Dim priceCategoryAttributeView As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transaction, productOperation, permission, True, False)

            ' Reset before the product lookup so nothing from an earlier permission reaches the
            ' unit, end date and credit helpers; a validity unit of 1 is the neutral value used
            ' when no product is found.
            _lastFoundProduct = Nothing
            _lastFoundValidityUnit = 1
            Dim reloadingProductAttributeType As ListAttributeTypeView = GetReloadingProductAttributeType(login, permission)

            Dim reloadUnitAttributeType As NumericAttributeTypeView = GetReloadUnitAttributeType(permission)

            Dim validityStartDateAttributeType As New DateAttributeTypeView()
            validityStartDateAttributeType.Id = _cValidityStartDateId
            validityStartDateAttributeType.StringRepresentation = FindMessage(LocalizationEnum.ValidityStartDate)
            ' The start date is taken from the product operation and stored, because
            ' GetValidityEndDateAttributeType computes the end date from it.
            _lastFoundValidityStartDate.Value = productOperation.ValidityStartDate
            validityStartDateAttributeType.DefaultValue = _lastFoundValidityStartDate.Value
            validityStartDateAttributeType.MinValue = (GGlobal.MyGData.GDConfig.StartDate.Value)
            validityStartDateAttributeType.MaxValue = (GGlobal.MyGData.GDConfig.EndDate.Value)
            validityStartDateAttributeType.DateType = DateAttributeTypeEnum.Date

            ' The order of these calls matters: the end date needs product, price group and start
            ' date, the credit needs the unit count, and the price helpers run last once all state
            ' is set.
            Dim validityEndtDateAttributeType As DateAttributeTypeView = GetValidityEndDateAttributeType()
            Dim reloadCreditAttributeType As NumericAttributeTypeView = GetReloadCreditAttributeType()
            Dim unitPriceAttributeType As StringAttributeTypeView = GetUnitPriceAttributeType(login)
            Dim priceAttributeType As StringAttributeTypeView = GetPriceAttributeType(login)

            ' Fields are added in roughly reverse order of computation, price first and B2C
            ' customer last; the start date field is always present.
            If priceAttributeType IsNot Nothing Then
                result.Add(priceAttributeType)
            End If

            If unitPriceAttributeType IsNot Nothing Then
                result.Add(unitPriceAttributeType)
            End If

            If reloadCreditAttributeType IsNot Nothing Then
                result.Add(reloadCreditAttributeType)
            End If

            If validityEndtDateAttributeType IsNot Nothing Then
                result.Add(validityEndtDateAttributeType)
            End If

            result.Add(validityStartDateAttributeType)

            If reloadUnitAttributeType IsNot Nothing Then
                result.Add(reloadUnitAttributeType)
            End If

            If reloadingProductAttributeType IsNot Nothing Then
                result.Add(reloadingProductAttributeType)
            End If

            If priceCategoryAttributeView IsNot Nothing Then
                result.Add(priceCategoryAttributeView)
            End If

            If b2BCustomerAttributeType IsNot Nothing Then
                result.Add(b2BCustomerAttributeType)
            End If

            If b2cCustomerAttributeType IsNot Nothing Then
                result.Add(b2cCustomerAttributeType)
            End If

            Return result.ToArray()
        End Function

        ''' <summary>
        ''' Builds the reloading product list from the reload tickets the permission offers for the
        ''' current ticket, price group and contract customer, and sets _lastFoundProduct and
        ''' _lastFoundValidityUnit from the default choice.
        ''' </summary>
        Private Function GetReloadingProductAttributeType(login As LoginView, permission As PermissionView) As ListAttributeTypeView
            Dim priceGroupId As String = Nothing
            If _lastFoundPriceGroup IsNot Nothing Then
                priceGroupId = GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
            End If
            ' The permission's current ticket is looked up by company code, ticket code and usage,
            ' within the price group when one is known.
            Dim ticket As GData.GTicket = GetGTicket(priceGroupId, GGBasic.FormatId(New GBasic.GBString(permission.TicketCompanyCode), New GBasic.GBString(permission.TicketCode), permission.TicketUsage))

            Dim reloadingProductAttributeType As New ListAttributeTypeView()
            reloadingProductAttributeType.Id = _cReloadingProductId
            reloadingProductAttributeType.StringRepresentation = FindMessage(LocalizationEnum.ReloadingProduct)
            reloadingProductAttributeType.ValueOutsideListAuthorized = False

            ' The sale profile code is taken from the login's sale profile id.
            Dim reloadItemList As GItemList = permission.FindReloadTickets(login.CompanyId, GGBasic.GetCodeFromId(login.SaleProfileId).Value, ticket, _lastFoundPriceGroup, _lastFoundContractCustomer)

            If reloadItemList IsNot Nothing AndAlso reloadItemList.Count > 0 Then
                Dim listItemViews As New List(Of ListItemView)

                For Each itemView As GBasic.GItem In reloadItemList
                    ' Each item's Suffix and Code form a ticket code usage, which is turned into
                    ' the id format used by the list and later read back by GetValidityUnitFromId.
                    Dim ticketCodeUsage As New GBasic.GTicketCodeUsage(itemView.Suffix, itemView.Code)
                    listItemViews.Add(New ListItemView(GGBasic.FormatId(New GBasic.GBString(ticketCodeUsage.CompanyCode), New GBasic.GBString(ticketCodeUsage.Code), ticketCodeUsage.Usage), GGlobal.MyGData.GetLabel(itemView)))
                Next

                reloadingProductAttributeType.List = listItemViews.ToArray()
                If listItemViews.Count > 0 Then
                    reloadingProductAttributeType.DefaultValue = listItemViews(0)
                End If
                ' This branch always has at least one item, so the constant restriction applies
                ' only when exactly one product is offered.
                If listItemViews.Count <= 1 Then
                    reloadingProductAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
                End If


                ' The default, always the first product here, decides which product and validity
                ' unit drive the unit, end date and credit fields.
                Dim listItem As ListItemView = CType(reloadingProductAttributeType.DefaultValue, ListItemView)
                If listItem IsNot Nothing Then
                    _lastFoundValidityUnit = GGBasic.GetValidityUnitFromId(listItem.Id)
                    _lastFoundProduct = GetGTicket(priceGroupId, listItem.Id)
                End If


            Else
                ' With nothing to reload, a single empty None entry is shown and the product state
                ' is reset, so the later helpers produce zero and empty values.
                _lastFoundProduct = Nothing
                _lastFoundValidityUnit = 1

                Dim listItemView As New ListItemView(_cNoneId, String.Empty)
                reloadingProductAttributeType.List = {listItemView}
                reloadingProductAttributeType.DefaultValue = listItemView
            End If

            Return reloadingProductAttributeType

        End Function
#End Region

#Region "Paylater Permission"
        ''' <summary>
        ''' Collects the fields for settling a pay-later permission: price, reload time, time over,
        ''' product, price category and customers; returns Nothing when there is no permission.
        ''' </summary>
        Private Function GetAccessControlPermissionAttributeTypesForPaylater(login As LoginView,
                                                                             shift As ShiftView,
                                                                             transaction As TransactionView,
                                                                             productOperation As ProductOperationView,
                                                                             permission As GSDControl.PermissionView) As AttributeTypeView()
            If permission Is Nothing Then
                Return Nothing
            End If

            Dim result As New List(Of AttributeTypeView)()

            Dim client As GClient = Nothing
            Dim b2cCustomerAttributeType As ListAttributeTypeView = GetB2CCustomerAttributeType(login, permission, client)
            If b2cCustomerAttributeType IsNot Nothing AndAlso GGlobal.MyGClient.IsConnected AndAlso permission.IsKnownB2CCustomer Then
                b2cCustomerAttributeType.AttributeValueRestrictions = b2cCustomerAttributeType.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.Constant
            End If

            Dim b2BCustomerAttributeType As ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, productOperation, client, permission, True)
            ' Neither reload nor refund mode: a price group code on the permission pins the
            ' category to that group.
            Dim priceCategoryAttributeView As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transaction, productOperation, permission, False, False)

            ' Pay-later state is reset in full, including unit count and unit price, since
            ' GetPaylaterProductAttributeType sets these only when pay-later data is found.
            _lastFoundProduct = Nothing
            _lastFoundValidityUnit = 1
            _lastFoundUnit = 0
            _lastFoundUnitPrice = 0
            _unitPriceFound = False

            Dim paylaterProductAttributeType As ListAttributeTypeView = GetPaylaterProductAttributeType(login, permission)

            Dim paylaterTimeOverAttributeType As New DateAttributeTypeView()
            paylaterTimeOverAttributeType.Id = _cPaylaterTimeOverId
            paylaterTimeOverAttributeType.StringRepresentation = FindMessage(LocalizationEnum.PaylaterTimeOver)

            paylaterTimeOverAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            ' RemainingCredit is read as minutes with its sign dropped and shown as a time of day
            ' today; e.g. -135 gives 02:15.
            paylaterTimeOverAttributeType.DefaultValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, Math.Abs(permission.RemainingCredit) \ 60, Math.Abs(permission.RemainingCredit) Mod 60, 0)
            paylaterTimeOverAttributeType.MinValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
            paylaterTimeOverAttributeType.MaxValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 23, 59, 59)
            paylaterTimeOverAttributeType.DateType = DateAttributeTypeEnum.DateAndTime

            ' Must follow the product lookup, because the reload time comes from _lastFoundUnit.
            Dim paylaterTimeReloadAttributeType As DateAttributeTypeView = GetPaylaterTimeReloadAttributeType()

            Dim paylaterPriceAttributeType As NumericAttributeTypeView = GetPaylaterPriceAttributeType(login)

            If paylaterPriceAttributeType IsNot Nothing Then
                result.Add(paylaterPriceAttributeType)
            End If

            If paylaterTimeReloadAttributeType IsNot Nothing Then
                result.Add(paylaterTimeReloadAttributeType)
            End If

            result.Add(paylaterTimeOverAttributeType)

            If paylaterProductAttributeType IsNot Nothing Then
                result.Add(paylaterProductAttributeType)
            End If

            If priceCategoryAttributeView IsNot Nothing Then
                result.Add(priceCategoryAttributeView)
            End If

            If b2BCustomerAttributeType IsNot Nothing Then
                result.Add(b2BCustomerAttributeType)
            End If

            If b2cCustomerAttributeType IsNot Nothing Then
                result.Add(b2cCustomerAttributeType)
            End If

            Return result.ToArray()
        End Function

        ''' <summary>
        ''' Builds a constant one-entry product field from the permission's pay-later data and sets
        ''' product, validity unit, unit count and unit price for the time and price fields.
        ''' </summary>
        Private Function GetPaylaterProductAttributeType(login As LoginView, permission As PermissionView) As ListAttributeTypeView
            Dim priceGroupId As String = Nothing
            If _lastFoundPriceGroup IsNot Nothing Then
                priceGroupId = GGBasic.FormatId(_lastFoundPriceGroup.CompanyCode, _lastFoundPriceGroup.Code)
            End If
            Dim ticket As GData.GTicket = GetGTicket(priceGroupId, GGBasic.FormatId(New GBasic.GBString(permission.TicketCompanyCode), New GBasic.GBString(permission.TicketCode), permission.TicketUsage))

            Dim paylaterProductAttributeType As New ListAttributeTypeView()
            paylaterProductAttributeType.Id = _cPaylaterProductId
            paylaterProductAttributeType.StringRepresentation = FindMessage(LocalizationEnum.PaylaterProduct)
            paylaterProductAttributeType.ValueOutsideListAuthorized = False

            Dim paylaterView As GSDControl.PaylaterView = permission.FindPaylaterData(ticket, _lastFoundPriceGroup)

            ' Only pay-later data with a positive unit count is used; otherwise the field shows
            ' the None entry and all pay-later state is zeroed.
            If paylaterView IsNot Nothing AndAlso paylaterView.PermissionNumberOfUnits > 0 Then
                Dim ticketCodeUsage As String = GGBasic.FormatId(New GBasic.GBString(paylaterView.TicketCodeUsage.CompanyCode), New GBasic.GBString(paylaterView.TicketCodeUsage.Code), paylaterView.TicketCodeUsage.Usage)
                _lastFoundProduct = GetGTicket(priceGroupId, ticketCodeUsage)
                _lastFoundValidityUnit = GGBasic.GetValidityUnitFromId(ticketCodeUsage)
                _lastFoundUnit = paylaterView.PermissionNumberOfUnits
                ' The amount is parsed from its string form; if parsing fails the price is 0, and
                ' _unitPriceFound records whether a price was obtained.
                If Not Decimal.TryParse(paylaterView.Amount.ToString(), _lastFoundUnitPrice) Then
                    _lastFoundUnitPrice = 0
                    _unitPriceFound = False
                Else
                    _unitPriceFound = True
                End If

                paylaterProductAttributeType.List = {New ListItemView(ticketCodeUsage, GGlobal.MyGData.GetLabel(_lastFoundProduct))}
                paylaterProductAttributeType.DefaultValue = paylaterProductAttributeType.List(0)
                paylaterProductAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            Else
                _lastFoundProduct = Nothing
                _lastFoundValidityUnit = 1
                _lastFoundUnit = 0
                _lastFoundUnitPrice = 0
                _unitPriceFound = False
                Dim listItemView As New ListItemView(_cNoneId, String.Empty)
                paylaterProductAttributeType.List = {listItemView}
                paylaterProductAttributeType.DefaultValue = listItemView
            End If

            Return paylaterProductAttributeType

        End Function

        ''' <summary>
        ''' Reload time field, constant, midnight today by default; a nonzero _lastFoundUnit is read
        ''' as minutes, e.g. 90 gives 01:30.
        ''' </summary>
        Private Function GetPaylaterTimeReloadAttributeType() As DateAttributeTypeView
            Dim paylaterTimeReloadAttributeType As New DateAttributeTypeView()
            paylaterTimeReloadAttributeType.Id = _cPaylaterTimeReloadId
            paylaterTimeReloadAttributeType.StringRepresentation = FindMessage(LocalizationEnum.Reloading)

            paylaterTimeReloadAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            paylaterTimeReloadAttributeType.DefaultValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
            paylaterTimeReloadAttributeType.MinValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 0, 0, 0)
            paylaterTimeReloadAttributeType.MaxValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, 23, 59, 59)
            paylaterTimeReloadAttributeType.DateType = DateAttributeTypeEnum.DateAndTime

            If _lastFoundUnit <> 0 Then
                paylaterTimeReloadAttributeType.DefaultValue = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day, _lastFoundUnit \ 60, _lastFoundUnit Mod 60, 0)
            End If

            Return paylaterTimeReloadAttributeType

        End Function

        ''' <summary>
        ''' Shows _lastFoundUnitPrice as a constant currency value; it is 0 when no pay-later price
        ''' was found.
        ''' </summary>
        Private Function GetPaylaterPriceAttributeType(login As LoginView) As NumericAttributeTypeView
            Dim attributeTypeView As New NumericAttributeTypeView()
            attributeTypeView.Id = _cCancellationPriceId
            attributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.Price)

            attributeTypeView.NumericType = Skidata.Services.NumericAttributeTypeEnum.Currency
            attributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            attributeTypeView.DefaultValue = CDec(CSng(_lastFoundUnitPrice))

            Return attributeTypeView
        End Function
#End Region

#Region "Refund Permission"
        ''' <summary>
        ''' Collects the fields for refunding a permission, with the refund credit bounded by the
        ''' permission's remaining credit; returns Nothing when there is no permission.
        ''' </summary>
        Private Function GetAccessControlPermissionAttributeTypesForRefund(login As LoginView,
                                                                           shift As ShiftView,
                                                                           transaction As TransactionView,
                                                                           productOperation As ProductOperationView,
                                                                           permission As GSDControl.PermissionView) As AttributeTypeView()
            If permission Is Nothing Then
                Return Nothing
            End If

            Dim result As New List(Of AttributeTypeView)()

            Dim client As GClient = Nothing
            Dim b2cCustomerAttributeType As ListAttributeTypeView = GetB2CCustomerAttributeType(login, permission, client)
            If b2cCustomerAttributeType IsNot Nothing AndAlso GGlobal.MyGClient.IsConnected AndAlso permission.IsKnownB2CCustomer Then
                b2cCustomerAttributeType.AttributeValueRestrictions = b2cCustomerAttributeType.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.Constant
            End If

            Dim b2BCustomerAttributeType As ListAttributeTypeView = GetB2BCustomerAttributeType(login, shift, transaction, productOperation, client, permission, False) 'RS 58633
            ' Refund mode preselects the permission's own price group when both its codes are
            ' present.
            Dim priceCategoryAttributeView As ListAttributeTypeView = GetPriceCategoryAttributeType(login, shift, transaction, productOperation, permission, False, True)

            _lastFoundProduct = Nothing
            _lastFoundValidityUnit = 1
            ' GetRefundProductAttributeType fills product state that the unit price and price
            ' helpers read below.
            Dim refundProductAttributeType As ListAttributeTypeView = GetRefundProductAttributeType(login, permission)

            Dim refundCreditAttributeType As New NumericAttributeTypeView()
            refundCreditAttributeType.Id = _cCreditId
            refundCreditAttributeType.StringRepresentation = FindMessage(LocalizationEnum.RefundCredit)

            refundCreditAttributeType.NumericType = Skidata.Services.NumericAttributeTypeEnum.Integer
            ' The operator may refund between 1 and all of the remaining credit, defaulting to
            ' all; e.g. remaining 5 gives range 1 to 5, default 5.
            refundCreditAttributeType.MinValue = 1
            refundCreditAttributeType.MaxValue = permission.RemainingCredit
            _lastFoundCredit = permission.RemainingCredit
            refundCreditAttributeType.DefaultValue = _lastFoundCredit

            ' Without the partial refund right the minimum equals the maximum and the field is
            ' constant, so only the full remaining credit can be refunded, e.g. 5 to 5.
            If Not GetRight(login, RightEnum.PartialRefund) Then
                refundCreditAttributeType.MinValue = permission.RemainingCredit
                refundCreditAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Constant
            End If

            Dim unitPriceAttributeType As StringAttributeTypeView = GetUnitPriceAttributeType(login)
            Dim priceAttributeType As StringAttributeTypeView = GetPriceAttributeType(login)

            If priceAttributeType IsNot Nothing Then
                result.Add(priceAttributeType)
            End If

            If unitPriceAttributeType IsNot Nothing Then
                result.Add(unitPriceAttributeType)
            End If

            ' The credit field is always added, between the prices and the product.
            result.Add(refundCreditAttributeType)

            If refundProductAttributeType IsNot Nothing Then
                result.Add(refundProductAttributeType)
            End If

            If priceCategoryAttributeView IsNot Nothing Then
                result.Add(priceCategoryAttributeView)
            End If

            If b2BCustomerAttributeType IsNot Nothing Then
                result.Add(b2BCustomerAttributeType)
            End If

            If b2cCustomerAttributeType IsNot Nothing Then
                result.Add(b2cCustomerAttributeType)
            End If

            Return result.ToArray()
        End Function

#End Region

    End Class
End Namespace
