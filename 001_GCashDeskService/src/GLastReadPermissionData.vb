' Keeps the permission data of the most recently read data carrier and, whenever it is set,
' rebuilds the customer, voucher and pricing state held by the data carrier feature services.
' GetLastReadPermissionData reuses the cached data when the carrier id matches its serial number,
' and otherwise LoadPermissionData fetches it. Both paths go through SetLastReadPermissionData,
' which stores the data and then calls UpdateDataCarrierData. That update resets the derived
' values and resolves a client code from the personalization data or from badge history. It then
' loads the B2C and B2B customers and, for a cashier holding a loyalty right, fills price and
' consumer categories from the loyalty card's sale parameters.
Imports GDevice
Imports GSDControl.IReaderPermission
Imports GSDControl.IReaderPermission.ReadPermissionData
Imports GCashDeskService.DataCarrierFeature
Imports Skidata.Services
Imports Skidata.CashDeskServices
Module GLastReadPermissionData

    ''' <summary>
    ''' Rights checked by GetRight, each mapped to a cashier permission name.
    ''' </summary>
    Private Enum RightEnum
        LoyaltyOnKeycard
        LoyaltyOnBarcode
    End Enum
    ''' <summary>
    ''' One cached entry shared by every caller of the module. It holds Nothing after a read without
    ''' a carrier id.
    ''' </summary>
    Private _lastReadPermissionData As ReadPermissionData

    ''' <summary>
    ''' Returns False for a missing login, a user id that resolves to no cashier, or an unmatched
    ''' right. Otherwise it returns the cashier's Allow result for the mapped permission name.
    ''' </summary>
    Private Function GetRight(login As Skidata.CashDeskServices.LoginView, right As RightEnum) As Boolean
        If login Is Nothing Then
            Return False
        End If
        Dim cashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
        If cashier Is Nothing Then
            Return False
        End If
        Select Case right
            Case RightEnum.LoyaltyOnKeycard
                Return cashier.Allow("SEPLoyaltyCardG7Keycard")
            Case RightEnum.LoyaltyOnBarcode
                Return cashier.Allow("SEPLoyaltyCardG7Barcode")
        End Select
        Return False
    End Function

    Public Sub SetLastReadPermissionData(
    login As Skidata.CashDeskServices.LoginView,
    productOperation As ProductOperationView,
    dataCarrier As Skidata.CashDeskServices.DataCarrierView,
    readPermissionData As ReadPermissionData)
        ' The field must be stored before the update, because UpdateDataCarrierData reads it
        ' rather than taking it as an argument.
        _lastReadPermissionData = readPermissionData
        UpdateDataCarrierData(login, productOperation, dataCarrier)
    End Sub

    Public Function GetLastReadPermissionData(
    login As Skidata.CashDeskServices.LoginView,
    productOperation As ProductOperationView,
    dataCarrier As Skidata.CashDeskServices.DataCarrierView) As ReadPermissionData
        ' A cache hit needs a carrier id equal to the cached SerialNumberAndChipId. If carrier A
        ' was read last, reading A again returns the cached data without touching the services,
        ' while carrier B, an empty id or no carrier forces a reload.
        If (dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) OrElse _lastReadPermissionData Is Nothing OrElse dataCarrier.Id <> _lastReadPermissionData.SerialNumberAndChipId) Then
            LoadPermissionData(login, productOperation, dataCarrier)
        End If
        Return _lastReadPermissionData
    End Function

    Public Sub LoadPermissionData(
    login As Skidata.CashDeskServices.LoginView,
    productOperation As ProductOperationView,
    dataCarrier As Skidata.CashDeskServices.DataCarrierView)
        ' Without a carrier id, nothing is fetched. Nothing is stored, and the dependent services
        ' are still reset to match.
        If dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) Then
            SetLastReadPermissionData(login, productOperation, dataCarrier, Nothing)
            Exit Sub
        End If
        ' Permissions are looked up with the login's company and the carrier id.
        Dim readPermissionData = GACPermission.GGACPermission.GetPermissions(login.CompanyId, dataCarrier.Id, True)
        SetLastReadPermissionData(login, productOperation, dataCarrier, readPermissionData)
    End Sub


    Private Sub UpdateDataCarrierData(
    login As Skidata.CashDeskServices.LoginView,
    productOperation As ProductOperationView,
    dataCarrier As Skidata.CashDeskServices.DataCarrierView)

        ' *************************************************************************
        ' MAINTENANCE: ADD NEW FEATURE: Multiple datacarriers attached to a client
        ' *************************************************************************
        DataCarrierFeature.GB2CCustomerService.MyInstance.DataCarrier = dataCarrier
        ' Each service receives the new carrier and has its derived value cleared before anything
        ' is recomputed. If a lookup below fails, no value from a previous carrier survives.
        DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier = Nothing

        DataCarrierFeature.GB2BCustomerService.MyInstance.DataCarrier = dataCarrier
        DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing

        DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.DataCarrier = dataCarrier
        DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing

        DataCarrierFeature.GProductOperationService.MyInstance.DataCarrier = dataCarrier
        DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePriceCategories = Nothing
        DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePreferredPriceCategory = Nothing
        DataCarrierFeature.GProductOperationService.MyInstance.ConsumerCategories = Nothing

        ' The client code comes first from the personalization data on the read permissions, when
        ' that data is present.
        Dim clientCode As New GBasic.GBString
        If _lastReadPermissionData IsNot Nothing AndAlso _lastReadPermissionData.PersoClient IsNot Nothing Then
            clientCode.Value = _lastReadPermissionData.PersoClient.ClientCode
            Dim cardType = _lastReadPermissionData.PersoClient.CardType
            Dim contractCode = _lastReadPermissionData.PersoClient.ContractCode
        End If

        Dim badgeHisto As GGCLient.GBadgeHisto = Nothing
        ' Badge history is looked up only for non-virtual chips and only while the client
        ' connection is up.
        If _lastReadPermissionData IsNot Nothing AndAlso (Not _lastReadPermissionData.ChipId = GDeclaration.EChipType.VirtualCard And GGlobal.MyGClient.IsConnected) Then
            badgeHisto = New GGCLient.GBadgeHisto
            ' The first lookup passes True. If it finds nothing and NVCClientSelection is enabled,
            ' a second lookup passes False. A failed lookup resets badgeHisto to Nothing, so later
            ' checks only need to test for Nothing.
            If Not GGlobal.MyGClient.FindBadgeHistoFromSerialNumber(New GBasic.GBString(login.CompanyId), New GBasic.GBString(_lastReadPermissionData.SerialNumberAndChipId), True, badgeHisto) Then
                badgeHisto = Nothing
            End If
            If badgeHisto Is Nothing Then
                If GGlobal.MyGClient.CConfig.NVCClientSelection.Value Then
                    badgeHisto = New GGCLient.GBadgeHisto
                    If Not GGlobal.MyGClient.FindBadgeHistoFromSerialNumber(New GBasic.GBString(login.CompanyId), New GBasic.GBString(_lastReadPermissionData.SerialNumberAndChipId), False, badgeHisto) Then
                        badgeHisto = Nothing
                    End If
                End If
            End If
        End If

        ' Badge history supplies the client code only when the personalization data gave none, so
        ' personalization takes precedence.
        If String.IsNullOrEmpty(clientCode.Value) AndAlso badgeHisto IsNot Nothing Then
            clientCode.Value = badgeHisto.Client_Code.Value
            Dim cardType = badgeHisto.CardType
            Dim contractCode = badgeHisto.ContractCode.Value
        End If

        Dim client As New GGCLient.GClient
        ' The client is loaded only with a non-empty code and a live connection. Any failure
        ' leaves client Nothing, and both customer values keep the Nothing set above.
        If String.IsNullOrEmpty(clientCode.Value) OrElse Not GGlobal.MyGClient.IsConnected OrElse Not GGlobal.MyGClient.FindClient(New GBasic.GBString(login.CompanyId), clientCode, client) Then
            client = Nothing
        End If
        If client IsNot Nothing Then
            ' *************************************************************************
            ' MAINTENANCE: ADD NEW FEATURE: Multiple datacarriers attached to a client
            ' *************************************************************************
            DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, GBasic.GGBasic.FormatId(client.CompanyCode, client.Code))
            ' The B2B customer comes from the client's contract customer company and code,
            ' separate from the B2C customer built from the client's own company and code.
            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerServiceManager.MyInstance.GetB2BCustomer(login, GBasic.GGBasic.FormatId(client.ContractCustomer_CompanyCode, client.ContractCustomer_Code))
        End If

        Dim pricegroupCode As New GBasic.GBString
        ' Loyalty pricing needs the keycard or barcode right, a badge history, a client and
        ' ShowLoyaltyCard returning True. pricegroupCode is passed to ShowLoyaltyCard and later
        ' compared to pick the preferred category.
        If GetRight(login, RightEnum.LoyaltyOnKeycard) OrElse GetRight(login, RightEnum.LoyaltyOnBarcode) Then
            If badgeHisto IsNot Nothing AndAlso client IsNot Nothing AndAlso GGlobal.MyGCard.MLoyaltyCard.ShowLoyaltyCard(badgeHisto, pricegroupCode) Then
                Dim sp As New GBCard.GSaleParameterCard
                sp.BirthDate = client.BirthDate
                ' The sale parameters are computed from the client's birth date and the product
                ' operation's validity start date.
                sp.StartValidityDate = New GBasic.GBDate(productOperation.ValidityStartDate)
                If GGlobal.MyGCard.GetSaleParameter(GGlobal.MyGCard.MLoyaltyCard.ManagementModel, GGlobal.MyGCard.MLoyaltyCard.Card, sp) Then

                    Dim privilegePriceCategories As New SortedDictionary(Of String, PriceCategoryView)
                    For Each pricegroupCode1 As String In sp.PriceGroupCodes
                        Dim pricegroup = HelperModule.GetGPriceGroup(GBasic.GGBasic.FormatId(GGlobal.MyGData.CompanyCode, New GBasic.GBString(pricegroupCode1)))
                        If pricegroup IsNot Nothing Then
                            Dim privilegePriceCategory = GProductOperationService.MyInstance.GetPriceCategory(login, GBasic.GGBasic.FormatId(pricegroup.CompanyCode, pricegroup.Code))
                            If privilegePriceCategory IsNot Nothing Then
                                ' Copies the category with the same id and text, passing True as
                                ' the third argument when the price group is flagged Sale or
                                ' Loyalty.
                                Dim privilegePriceCategoryWithoutCDC As New PriceCategoryView(privilegePriceCategory.Id, privilegePriceCategory.StringRepresentation, (pricegroup.Sale.Value OrElse pricegroup.Loyalty.Value))
                                ' The key joins display text and id, so categories sort by text
                                ' and then id. A price group that appears twice overwrites its
                                ' earlier entry instead of being listed twice.
                                privilegePriceCategories(privilegePriceCategoryWithoutCDC.StringRepresentation & privilegePriceCategoryWithoutCDC.Id) = privilegePriceCategoryWithoutCDC
                                ' The category whose id matches the card's price group code
                                ' becomes the preferred one.
                                If privilegePriceCategory.Id = GBasic.GGBasic.FormatId(GGlobal.MyGData.CompanyCode, pricegroupCode) Then
                                    DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePreferredPriceCategory = privilegePriceCategoryWithoutCDC
                                End If
                            End If
                        End If
                    Next

                    If privilegePriceCategories.Count > 0 Then
                        Dim privilegePriceCategoryArray(0 To privilegePriceCategories.Count - 1) As PriceCategoryView
                        privilegePriceCategories.Values.CopyTo(privilegePriceCategoryArray, 0)
                        DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePriceCategories = privilegePriceCategoryArray
                        If DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePreferredPriceCategory Is Nothing Then
                            ' Without such a match, the first category in sorted order is
                            ' preferred. With texts Child and Adult, for example, the Adult entry
                            ' is chosen.
                            DataCarrierFeature.GProductOperationService.MyInstance.PrivilegePreferredPriceCategory = privilegePriceCategoryArray(0)
                        End If
                    End If

                    Dim consumerCategory = GProductOperationService.MyInstance.GetConsumerCategory(login, GBasic.GGBasic.FormatId(GGlobal.MyGData.CompanyCode, sp.CustomerTypeCode))
                    If consumerCategory IsNot Nothing Then
                        ' A single consumer category derived from the sale parameters' customer
                        ' type. When none is found, the value is Nothing.
                        DataCarrierFeature.GProductOperationService.MyInstance.ConsumerCategories = {consumerCategory}
                    Else
                        DataCarrierFeature.GProductOperationService.MyInstance.ConsumerCategories = Nothing
                    End If
                End If
            End If
        End If
    End Sub

End Module
