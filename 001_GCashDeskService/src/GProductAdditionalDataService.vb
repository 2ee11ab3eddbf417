Imports System.IO
Imports GBasic
Imports GData
Imports GGCLient
Imports GSale
Imports GSDControl
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports GCashDeskService.AccessControl

''' <summary>
''' Contains function for the CashDeskServices GetMandatoryAdditionalProducts(withPricesInitialization)
''' </summary>
Public Class GProductAdditionalDataService
    Inherits ProductAdditionalDataService

#Region "Declaration"

    ''' <summary>
    ''' Domain number to find message in GMessage by GLocalize class.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 7

    ''' <summary>
    ''' These ids name attributes with no GMoreInfo behind them. They are matched in
    ''' ValidateProductAttribute, SetProductUnitPriceVariation and
    ''' AddProductOperationTypeAttribute, so renaming one means changing every place that uses
    ''' it.
    ''' </summary>
    Private Const _cDiscountPrice As String = "DiscountPrice"

    Private Const _cManualPrice As String = "ManualPrice"

    Private Const _cManualUnit As String = "ManualUnit"

    Private Const _cCancellationId As String = "CancellationId"

    Private Const _cCancellationCashDesk As String = "CancellationCashDesk"

    Private Enum RightEnum
        NegativeTariff = 0
    End Enum

    ''' <summary>
    ''' The values are message numbers inside domain 7 and must keep their numbering.
    ''' </summary>
    Private Enum LocalizationEnum
        DiscountPriceName = 0
        ManualPriceName = 1
        ManualUnitName = 2
        MediumName = 3
        ErrorProductOperation = 4
        ErrorAttribute = 5
        ErrorOperation = 6
        ErrorFindMoreInfo = 7
        ErrorValidateProductAttribute = 8
        AttributeValueIsNotUnique = 9
        ErrorMedium = 10
        ErrorSetUnitPriceVariation = 11
        ErrorAttributeValueOutsideListIsACodeInList = 12
        CancellationId = 13
        CancellationCaskDesk = 14
        UnableToControlUnicity = 15
        ManualDiscountMilesUnit = 16
    End Enum

    ''' <summary>
    ''' retreive message from GMessage
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String

        Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)

    End Function

    ''' <summary>
    ''' Gets right for user defined with login
    ''' </summary>
    ''' <param name="login">Login of user</param>
    ''' <returns>True if access for right is granted, false otherwise</returns>
    Private Shared Function GetRight(ByVal login As LoginView, ByVal right As RightEnum) As Boolean

        ' Without a login or a known cashier the right is refused.
        If login Is Nothing Then Return False

        Dim cashier As GCashier = HelperModule.GetGCashier(login.UserId)
        If cashier Is Nothing Then Return False

        Select Case (right)
            Case RightEnum.NegativeTariff
                ' An enum value without a Case falls off the end of the function and returns
                ' False.
                Return cashier.Allow("SSNegativeTariff")
        End Select

    End Function

    ''' <summary>
    ''' Checks that a file path lies inside the temporary photo folder
    ''' </summary>
    ''' <param name="filePath">Path of the photo file</param>
    ''' <returns>True if the path is inside the temporary photo folder, false otherwise</returns>
    Private Function IsInTempPhotoFolder(ByVal filePath As String) As Boolean

        Try
            ' GetFullPath resolves "." and ".." segments, so the test is made on the real
            ' target.
            Dim baseFolder As String = Path.GetFullPath(GetPathTempPhoto & "\")
            ' The trailing separator keeps sibling folders out. With a base of
            ' "C:\Temp\Photo\", the path "C:\Temp\Photo2\a.jpg" does not start with it.
            If Not baseFolder.EndsWith("\") Then baseFolder &= "\"
            ' Windows paths are case-insensitive, hence the ordinal ignore-case comparison.
            Return Path.GetFullPath(filePath).StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ' Any path that GetFullPath cannot handle, such as one with invalid characters,
            ' counts as outside.
            Return False
        End Try

    End Function

#End Region

#Region "Sigleton"

    ''' <summary>
    ''' Singleton Design Pattern
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GProductAdditionalDataService
        Get
            ' The instance is created on first access.
            If _myInstance Is Nothing Then
                _myInstance = New GProductAdditionalDataService
            End If
            Return _myInstance
        End Get
    End Property
    Private Shared _myInstance As GProductAdditionalDataService

    ''' <summary>
    ''' Singleton pattern: private constructor
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Additional Products"

    ''' <summary>
    ''' Returns the mandatory additional products
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation on which additional products must be added</param>
    ''' <param name="withPricesInitialization">False if returned price amounts must not be initialized</param>
    ''' <returns>Mandatory additional products</returns>
    Public Overrides Function GetMandatoryAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                             ByVal productOperation As ProductOperationView, ByVal withPricesInitialization As Boolean) As ProductOperationView()


        ' Refund and pay-later by card get no additional products of any type. The recommended
        ' and optional variants apply the same guard.
        If productOperation IsNot Nothing AndAlso (productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "PaylaterByCard") Then
            Return Nothing
        End If

        ' Reloading by card gets additional products only when the current access control
        ' supports that feature.
        If productOperation IsNot Nothing AndAlso productOperation.SourceId = "ReloadingByCard" AndAlso Not GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GAccessControl.AccessControlFeaturesEnum.ReloadingByCard) Then
            Return Nothing
        End If

        ' Specific process for modification of product attribute
        Dim sop As GSOperation = HelperModule.GetSOperationFromDatabase(login, shift, transaction, productOperation)
        ' When the attributes of an existing sale are modified, the three link types are
        ' merged here and only products already sold are returned. In that mode the
        ' recommended and optional calls return Nothing, since their products are already part
        ' of this merge.
        If HelperModule.IsProductAttributesModification(productOperation) AndAlso sop IsNot Nothing Then

            ' Retrieve all additional products
            Dim mandAddProdOps As ProductOperationView() = GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Mandatory)
            Dim recAddProdOps As ProductOperationView() = GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Recommended)
            Dim optAddProdOps As ProductOperationView() = GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Optional)
            ' The counter starts at -1 because a Visual Basic array is declared by its upper
            ' bound, not its length. With 2 mandatory, 1 recommended and 0 optional products
            ' it ends at 2, and the array below gets 3 slots. With no product of any kind it
            ' stays at -1 and the array is empty.
            Dim nbAllAdditionalPdt As Integer = -1
            If mandAddProdOps IsNot Nothing Then
                nbAllAdditionalPdt += mandAddProdOps.GetLength(0)
            End If
            If recAddProdOps IsNot Nothing Then
                nbAllAdditionalPdt += recAddProdOps.GetLength(0)
            End If
            If optAddProdOps IsNot Nothing Then
                nbAllAdditionalPdt += optAddProdOps.GetLength(0)
            End If

            Dim allAddPdtOp(nbAllAdditionalPdt) As ProductOperationView
            Dim index As Integer = 0
            If mandAddProdOps IsNot Nothing AndAlso mandAddProdOps.GetLength(0) > 0 Then
                For Each addPO As ProductOperationView In mandAddProdOps
                    allAddPdtOp(index) = addPO
                    index += 1
                Next
            End If
            If recAddProdOps IsNot Nothing AndAlso recAddProdOps.GetLength(0) > 0 Then
                For Each addPO As ProductOperationView In recAddProdOps
                    allAddPdtOp(index) = addPO
                    index += 1
                Next
            End If
            If optAddProdOps IsNot Nothing AndAlso optAddProdOps.GetLength(0) > 0 Then
                For Each addPO As ProductOperationView In optAddProdOps
                    allAddPdtOp(index) = addPO
                    index += 1
                Next
            End If

            Dim result As New List(Of ProductOperationView)

            ' Retrieve all additional Sale ticket from existing sale
            Dim sopLinkTicket As New List(Of GSOperation)
            sop.FindAllSOperationsLinkTicket(sopLinkTicket, True)
            ' Try to add info of additional Products that change of price category
            For Each lopLinkTicket In sopLinkTicket
                ' Retrieve product Operation from link ticket
                If lopLinkTicket.LinkQuantity <> 0 Then
                    ' Turns the total quantity of the sold link ticket back into a quantity
                    ' per main product: 6 with a LinkQuantity of 3 becomes 2. A LinkQuantity
                    ' of 0 leaves the quantity unchanged and avoids a division by zero. The
                    ' value is changed on the object read from the sale before the view is
                    ' built from it.
                    lopLinkTicket.Quantity /= lopLinkTicket.LinkQuantity
                End If

                Dim copLinkTicket As ProductOperationView = HelperModule.GetProductOperationViewFrom(login, lopLinkTicket)

                If allAddPdtOp IsNot Nothing AndAlso allAddPdtOp.Length > 0 AndAlso copLinkTicket IsNot Nothing Then

                    ' Search if product operation has already an additional product
                    For Each add As ProductOperationView In allAddPdtOp
                        ' An additional product is kept only when an already sold link ticket
                        ' has the same price category and product. Its id, main operation id
                        ' and text are then taken from the sold one. Products with no sold
                        ' counterpart are left out of the result, and Exit For makes the first
                        ' match win.
                        If add IsNot Nothing AndAlso add.PriceCategoryId = copLinkTicket.PriceCategoryId AndAlso add.ProductId = copLinkTicket.ProductId Then

                            add.Id = copLinkTicket.Id
                            add.MainProductOperationId = copLinkTicket.MainProductOperationId
                            add.StringRepresentation = copLinkTicket.StringRepresentation
                            ' The source parameters come from the edited main operation, so
                            ' its parameters, including any marker appended by
                            ' StartProductAttributesEdition, are passed on to the additional
                            ' products.
                            add.SourceParameterIds = productOperation.SourceParameterIds
                            result.Add(add)
                            Exit For
                        End If
                    Next

                End If

            Next

            ' result is a new list here, so this path returns an array that is empty when
            ' nothing matched, and never Nothing.
            If result IsNot Nothing Then
                Return result.ToArray
            End If
        Else
            ' Outside attribute modification, the mandatory links are computed from the
            ' product configuration, as for recommended and optional.
            Return GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Mandatory)
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Returns the recommended additional products
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation on which additional products must be added</param>
    ''' <param name="withPricesInitialization">False if returned price amounts must not be initialized</param>
    ''' <returns>Recommended additional products</returns>
    Public Overrides Function GetRecommendedAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                             ByVal productOperation As ProductOperationView, ByVal withPricesInitialization As Boolean) As ProductOperationView()

        If productOperation IsNot Nothing AndAlso (productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "PaylaterByCard") Then
            Return Nothing
        End If

        If productOperation IsNot Nothing AndAlso productOperation.SourceId = "ReloadingByCard" AndAlso Not GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GAccessControl.AccessControlFeaturesEnum.ReloadingByCard) Then
            Return Nothing
        End If

        ' Specific process for modification of product attribute
        Dim sop As GSOperation = HelperModule.GetSOperationFromDatabase(login, shift, transaction, productOperation)
        If HelperModule.IsProductAttributesModification(productOperation) AndAlso sop IsNot Nothing Then
            Return Nothing
        End If

        Return GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Recommended)

    End Function

    ''' <summary>
    ''' Returns the optional additional products
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation on which additional products must be added</param>
    ''' <param name="withPricesInitialization">False if returned price amounts must not be initialized</param>
    ''' <returns>Optional additional products</returns>
    Public Overrides Function GetOptionalAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                             ByVal productOperation As ProductOperationView, ByVal withPricesInitialization As Boolean) As ProductOperationView()

        If productOperation IsNot Nothing AndAlso (productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "PaylaterByCard") Then
            Return Nothing
        End If

        If productOperation IsNot Nothing AndAlso productOperation.SourceId = "ReloadingByCard" AndAlso Not GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GAccessControl.AccessControlFeaturesEnum.ReloadingByCard) Then
            Return Nothing
        End If

        ' Specific process for modification of product attribute
        Dim sop As GSOperation = HelperModule.GetSOperationFromDatabase(login, shift, transaction, productOperation)
        If HelperModule.IsProductAttributesModification(productOperation) AndAlso sop IsNot Nothing Then
            Return Nothing
        End If

        Return GetAdditionalProducts(login, shift, transaction, productOperation, ELinkTicketType.Optional)

    End Function

    ''' <summary>
    ''' Returns the additional products of specified type of a product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation on which additional products must be added</param>
    ''' <param name="searchedLinkType">Type of the searched additional products</param>
    ''' <returns>Additional products of the specified type</returns>
    Private Function GetAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                           ByVal productOperation As ProductOperationView, ByVal searchedLinkType As ELinkTicketType) As ProductOperationView()


        ' Search the current product operation ticket
        Dim aMainTicket As GTicket = HelperModule.GetTicketFrom(productOperation)
        ' Without a ticket for the product no link can be searched, so Nothing is returned,
        ' the same as when no link matches.
        If aMainTicket Is Nothing Then Return Nothing

        ' Retrieve the price category
        Dim pg As GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)

        ' Initialize the result
        Dim linkedTickets As New List(Of GTicket)

        ' Initializes dictionaries that will control for each link ticket:
        Dim canChangePriceInSOp As New Dictionary(Of GTicket, Boolean)
        Dim isUnitPriceSetToZero As New Dictionary(Of GTicket, Boolean)
        Dim quantity As New Dictionary(Of GTicket, Short)
        Dim controlledOnPay As New Dictionary(Of GTicket, Boolean)

        ' Initializes tiket's variables
        Dim aLinkTicket As New GTicket
        Dim myLinkType As ELinkTicketType = ELinkTicketType.Mandatory
        Dim canChangePriceInSO As New GBBoolean
        Dim quantityOneTime As New GBBoolean
        Dim isUnitPriceSetToZeroInSale As New GBBoolean
        Dim quantityInSale As Short
        Dim controlled As New GBBoolean
        Dim isControlledOnPay As New GBBoolean

        ' Check if it is a Product Price Group. If so, search link ticket in the price group
        Dim retFirst As Boolean
        ' With a price category the links are read at price group level, otherwise at ticket
        ' level. The loop below must call the matching Next function.
        If pg IsNot Nothing Then
            retFirst = aMainTicket.FindFirstLinkTicketInPG(pg, aLinkTicket, myLinkType, isControlledOnPay, quantityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZeroInSale, controlled)
        Else
            retFirst = aMainTicket.FindFirstLinkTicket(aLinkTicket, myLinkType, isControlledOnPay, quantityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZeroInSale, controlled)
        End If

        ' Every Find call refills the same output variables, so the values of a link must be
        ' copied into the dictionaries before the next call.
        Do While retFirst
            If myLinkType = searchedLinkType Then

                '---------------------------------------------------
                ' Manage the specific case of cancellation by card:
                ' in this case, additional tickets are selected only if they are not controlled.
                '------------------------------------------------
                If productOperation.Type <> ProductOperationTypeEnum.Cancel OrElse _
                    (productOperation.Type = ProductOperationTypeEnum.Cancel AndAlso productOperation.SourceId = "CancellationByCard" AndAlso Not GAccessControl.IsTicketControlled(New GTicketCodeUsage(aLinkTicket.CompanyCode.Value, aLinkTicket.Code.Value, CShort(IIf(canChangePriceInSO.Value, GGBasic.GetValidityUnitFromId(productOperation.ProductId), aLinkTicket.MinUnit))))) OrElse _
                    (productOperation.Type = ProductOperationTypeEnum.Cancel AndAlso (productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0)) Then

                    linkedTickets.Add(aLinkTicket)
                    canChangePriceInSOp.Add(aLinkTicket, canChangePriceInSO.Value)
                    isUnitPriceSetToZero.Add(aLinkTicket, isUnitPriceSetToZeroInSale.Value)
                    quantity.Add(aLinkTicket, quantityInSale)
                    controlledOnPay.Add(aLinkTicket, isControlledOnPay.Value)

                    ' A fresh GTicket replaces the stored one so the next Find call does not
                    ' overwrite the ticket already used as a list entry and dictionary key. A
                    ' skipped link keeps the same instance, which is simply refilled.
                    aLinkTicket = New GTicket
                End If
            End If

            If pg IsNot Nothing Then
                retFirst = aMainTicket.FindNextLinkTicketInPG(aLinkTicket, myLinkType, isControlledOnPay, quantityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZeroInSale, controlled)
            Else
                retFirst = aMainTicket.FindNextLinkTicket(aLinkTicket, myLinkType, isControlledOnPay, quantityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZeroInSale, controlled)
            End If

        Loop

        Dim result As New List(Of ProductOperationView)

        For Each link As GTicket In linkedTickets
            ' Fill link products with main product fields 
            Dim productOperationLink As New ProductOperationView
            ' Each link inherits the context of the main operation, and MainProductOperationId
            ' ties it to the main line. QuantityPerMainProduct comes from the link
            ' configuration.
            productOperationLink.ApplicationId = productOperation.ApplicationId
            productOperationLink.B2CCustomerId = productOperation.B2CCustomerId
            productOperationLink.CurrencyId = productOperation.CurrencyId
            productOperationLink.DataCarrierId = productOperation.DataCarrierId
            productOperationLink.Deposit = productOperation.Deposit
            productOperationLink.MainProductOperationId = productOperation.Id
            productOperationLink.OrderVoucher = productOperation.OrderVoucher
            productOperationLink.PriceCategoryId = productOperation.PriceCategoryId
            productOperationLink.Quantity = productOperation.Quantity
            productOperationLink.QuantityPerMainProduct = quantity(link)
            productOperationLink.SourceId = productOperation.SourceId
            productOperationLink.SourceParameterIds = productOperation.SourceParameterIds
            productOperationLink.Type = productOperation.Type
            productOperationLink.ValidityStartDate = productOperation.ValidityStartDate
            productOperationLink.VariableValue = productOperation.VariableValue

            ' The link is sold in its minimum unit unless its price may change in sale and the
            ' main product's unit falls within the link's range. For a link range of 1 to 7, a
            ' main unit of 3 gives 3 and a main unit of 10 gives 1.
            Dim unit As Short = link.MinUnit

            If canChangePriceInSOp(link) Then

                If GGBasic.GetValidityUnitFromId(productOperation.ProductId) >= link.MinUnit AndAlso GGBasic.GetValidityUnitFromId(productOperation.ProductId) <= link.MaxUnit Then
                    unit = GGBasic.GetValidityUnitFromId(productOperation.ProductId)
                End If
            End If


            ' The product id combines main ticket, main unit, link ticket and chosen unit. It
            ' is set on the input and again on the returned view, so both carry the same id.
            productOperationLink.ProductId = GGBasic.FormatId(aMainTicket.CompanyCode, aMainTicket.Code, GGBasic.GetValidityUnitFromId(productOperation.ProductId), link.CompanyCode, link.Code, unit)
            Dim productOperationLinkView As ProductOperationView = HelperModule.GetProductOperationViewFrom(login, shift, transaction, productOperationLink, link, unit)

            ' Manage the specific case of exchange additional ticket printing
            If productOperation.SourceId = "CancellationByCard" OrElse productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "ReloadingByCard" OrElse productOperation.SourceId = "PaylaterByCard" Then
                If Not controlledOnPay(link) Then
                    productOperationLinkView.SourceId = String.Empty
                    productOperationLinkView.SourceParameterIds = Nothing
                End If
            End If

            productOperationLinkView.ProductId = GGBasic.FormatId(aMainTicket.CompanyCode, aMainTicket.Code, GGBasic.GetValidityUnitFromId(productOperation.ProductId), link.CompanyCode, link.Code, unit)

            ' If unit price must be set to 0
            If isUnitPriceSetToZero(link) = True Then
                productOperationLinkView.UnitPrice = 0D
                productOperationLinkView.Amount = 0D
            End If

            result.Add(productOperationLinkView)

        Next

        ' An empty result is returned as Nothing, not as an empty array.
        If result.Count > 0 Then Return result.ToArray

        Return Nothing

    End Function

#End Region

#Region "Product Attributes"

    ''' <summary>
    ''' Retrieves the types of the attributes associated with a product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which attributes must be retrieved</param>
    ''' <returns>Types of attributes associated with the product operation</returns>
    Public Overrides Function GetProductAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                       ByVal productOperation As ProductOperationView) As AttributeTypeView()

        ' When the company has automatic cancellation attributes enabled, a cancellation
        ' proposes none. Without a login this check is skipped.
        If productOperation.Type = ProductOperationTypeEnum.Cancel Then
            If login IsNot Nothing AndAlso HelperModule.GetGCompany(login.CompanyId).AutomaticMoreInfoCancel.Value Then
                Return Nothing
            End If
        End If

        ' Initialize the result
        Dim moreInfos As New SortedList(Of String, AttributeTypeView)


        ' Search the current product operation ticket
        Dim aMainTicket As GTicket = HelperModule.GetTicketFrom(productOperation)
        If aMainTicket Is Nothing Then Return Nothing

        ' Retrieve the price category
        Dim pg As GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)

        ' Add more info from parent
        Dim retFirst As Boolean
        ' For a parent/child product, the parent's links are scanned for the entry matching
        ' this ticket: same company and code, and either a changeable price or the same
        ' minimum unit. A match with the unit price set to zero goes on to list attributes,
        ' and a match without it returns Nothing. When no entry matches, attributes are listed
        ' as for a normal product.
        If GGBasic.IsParentChildId(productOperation.ProductId) Then
            ' Find parent more info
            Dim pgId As String = Nothing
            If pg IsNot Nothing Then pgId = GGBasic.FormatId(pg.CompanyCode, pg.Code)
            Dim parentTicket As GTicket = HelperModule.GetGTicket(pgId, GGBasic.FormatId(GGBasic.GetParentCompanyCodeFromId(productOperation.ProductId), _
                                                        GGBasic.GetParentCodeFromId(productOperation.ProductId), GGBasic.GetParentValidityUnitFromId(productOperation.ProductId)))

            If parentTicket IsNot Nothing Then
                Dim aLinkTicket As New GTicket
                Dim myLinkType As ELinkTicketType = ELinkTicketType.Mandatory
                Dim canChangePriceInSO As New GBBoolean
                Dim unicityOneTime As New GBBoolean
                Dim isUnitPriceSetToZero As New GBBoolean
                Dim quantityInSale As Short
                Dim controlled As New GBBoolean
                Dim isControledOnPay As New GBBoolean

                If pg IsNot Nothing Then
                    retFirst = parentTicket.FindFirstLinkTicketInPG(pg, aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                Else
                    retFirst = parentTicket.FindFirstLinkTicket(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                End If

                Do While retFirst
                    If (aLinkTicket.CompanyCode.Value = aMainTicket.CompanyCode.Value AndAlso aLinkTicket.Code.Value = aMainTicket.Code.Value AndAlso (canChangePriceInSO.Value Or aLinkTicket.MinUnit = aMainTicket.MinUnit)) Then
                        If isUnitPriceSetToZero.Value Then
                            Exit Do
                        Else
                            Return Nothing
                        End If
                    End If
                    If pg IsNot Nothing Then
                        retFirst = parentTicket.FindNextLinkTicketInPG(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                    Else
                        retFirst = parentTicket.FindNextLinkTicket(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                    End If
                Loop

            End If
        End If

        ' Retrieve the tickets more info associated with GTicket and PriceGroup
        Dim aMoreInfo As New GMoreInfo
        Dim isStored As New GBBoolean
        Dim isRequired As New GBBoolean
        Dim isEditable As New GBBoolean
        Dim validationStartDate As New GBDate
        Dim validationEndDate As New GBDate
        Dim order As Short
        Dim minUnit As Short

        If pg IsNot Nothing Then
            retFirst = aMainTicket.FindFirstLinkMoreInfoInPG(pg, aMoreInfo, isStored, isRequired, validationStartDate, validationEndDate, minUnit, order, isEditable)
        Else
            retFirst = aMainTicket.FindFirstLinkMoreInfo(aMoreInfo, isStored, isRequired, validationStartDate, validationEndDate, minUnit, order, isEditable)
        End If


        Do While retFirst

            ' In cancellation, photo attributes are not proposed
            If productOperation.Type <> ProductOperationTypeEnum.Cancel OrElse _
                (productOperation.Type = ProductOperationTypeEnum.Cancel AndAlso aMoreInfo.MIType <> EMoreInfoType.Photo) Then

                ' MoreInfo depends on unit of operation
                If Not aMoreInfo.InfoSys.Value AndAlso GGBasic.GetValidityUnitFromId(productOperation.ProductId) >= minUnit Then
                    ' MoreInfo depends on operation time validation
                    If (validationStartDate.DateTimeIsNull OrElse (Not validationStartDate.DateTimeIsNull AndAlso validationStartDate.Value <= Now)) AndAlso _
                        (validationEndDate.DateTimeIsNull OrElse (Not validationEndDate.DateTimeIsNull AndAlso Now <= validationEndDate.Value)) Then
                        ' Add attribute
                        Dim attributeTypeView As New AttributeTypeView

                        If aMoreInfo.MIType <> EMoreInfoType.Performance Then

                            attributeTypeView = HelperModule.GetAttributeTypeViewFrom(login, aMoreInfo, isRequired.Value, isEditable.Value)
                        Else
                            ' A performance attribute is limited to the validity period
                            ' widened to whole days, from the start of the first day to the
                            ' end of the last.
                            attributeTypeView = HelperModule.GetAttributeTypeViewPerformanceFrom(login, aMoreInfo, New GBDate(New GBDate(productOperation.ValidityStartDate).StartOfDay()), New GBDate(New GBDate(productOperation.ValidityEndDate).EndOfDay()), isRequired.Value, isEditable.Value)

                        End If
                        If attributeTypeView IsNot Nothing Then
                            If HelperModule.IsProductAttributesModification(productOperation) Then
                                ' In product attributes modification add only attributes linked to ticket
                                If isStored.Value Then moreInfos(order.ToString("00000000000") & attributeTypeView.StringRepresentation & attributeTypeView.Id) = attributeTypeView

                                ' Set read only mode
                                If aMoreInfo.MIType = EMoreInfoType.Photo Then
                                    ' Photos are read-only when the attributes of an existing
                                    ' sale are modified.
                                    attributeTypeView.AttributeValueRestrictions = attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsReadOnly
                                End If
                            Else
                                moreInfos(order.ToString("00000000000") & attributeTypeView.StringRepresentation & attributeTypeView.Id) = attributeTypeView

                                ' When the access control does not support gift attributes by
                                ' card, the attribute is flagged to bypass the view. With no
                                ' access control the flag is not set.
                                If GAccessControl.CurrentAccessControl IsNot Nothing AndAlso Not GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GAccessControl.AccessControlFeaturesEnum.GifGiftAttributeByCard) Then
                                    attributeTypeView.AttributeValueRestrictions = attributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsByPassView
                                End If

                            End If
                        End If
                    End If
                End If
            End If

            If pg IsNot Nothing Then
                retFirst = aMainTicket.FindNextLinkMoreInfoInPG(aMoreInfo, isStored, isRequired, validationStartDate, validationEndDate, minUnit, order, isEditable)
            Else
                retFirst = aMainTicket.FindNextLinkMoreInfo(aMoreInfo, isStored, isRequired, validationStartDate, validationEndDate, minUnit, order, isEditable)

            End If
        Loop

        ' No attribute gives Nothing rather than an empty array.
        If moreInfos.Values.Count = 0 Then Return Nothing

        Dim products(moreInfos.Values.Count - 1) As AttributeTypeView
        moreInfos.Values.CopyTo(products, 0)

        Return products

    End Function

    ''' <summary>
    ''' Adds an attribute in the list of the attributes of the the product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation associated with the attribute</param>
    ''' <param name="productIndex">The index of the nth product operation for which the attribute must be added</param>
    ''' <param name="attribute">Attribute to add</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function AddProductAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                  ByVal productOperation As ProductOperationView, ByVal productIndex As Integer, ByVal attribute As AttributeView) As ValidationView

        If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))
        If attribute Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        Dim operationNumber As Double
        ' The product operation id is the sale operation number and must parse as a Double.
        ' Anything else is rejected before any database access.
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        ' Find SOperation / SSaleMoreInfo in database
        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        ' Find More Info 
        Dim moreInfo As GMoreInfo = HelperModule.GetGMoreInfo(attribute.AttributeTypeId)
        If moreInfo Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorFindMoreInfo))

        ' Try to find SSaleMoreInfo in database
        Dim saleMoreInfo As New GSSaleMoreInfo
        Dim num As New GBInteger()
        ' CShort throws OverflowException for an index above 32767 or below -32768.
        num.Value = CShort(productIndex)

        ' Retrieve product attribute
        If operation.FindSSaleMoreInfo(GGBasic.GetCodeFromId(attribute.AttributeTypeId), num, saleMoreInfo) Then

            ' Set value to more info and update it
            saleMoreInfo.Info.Value = HelperModule.FormatMoreInfoValueToString(moreInfo, attribute.Value)
            ' The value is compared after formatting, so a value that formats to an empty
            ' string removes the existing row instead of storing it.
            If saleMoreInfo.Info.Value = String.Empty Then
                ' Delete SSaleMoreInfo if value is empty
                If Not operation.DeleteSSaleMoreInfo(saleMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)
            Else
                ' Update
                If Not operation.UpdateSSaleMoreInfo(saleMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)
            End If

        Else
            saleMoreInfo.CompanyCode = GGBasic.GetCompanyCodeFromId(attribute.AttributeTypeId)
            saleMoreInfo.Code = GGBasic.GetCodeFromId(attribute.AttributeTypeId)
            saleMoreInfo.Info.Value = HelperModule.FormatMoreInfoValueToString(moreInfo, attribute.Value)
            saleMoreInfo.NumOrder = CShort(productIndex)
            ' A new row always counts one unit. productIndex says which of the products of the
            ' operation it belongs to.
            saleMoreInfo.Quantity = 1


            ' Define if more info must be stored
            ' Retrieve price group
            Dim pg As GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)

            ' Find more info Link to 
            Dim rangeMoreInfo As New GMoreInfo
            Dim storeControl As New GBBoolean
            Dim storeInfoSys As New GBBoolean
            Dim requiredControl As New GBBoolean
            Dim validationStartDate As New GBDate
            Dim validationEndDate As New GBDate
            Dim order As Short
            Dim minUnit As Short
            Dim pgId As String = Nothing

            If pg IsNot Nothing Then pgId = GGBasic.FormatId(pg.CompanyCode, pg.Code)
            Dim aTicket As GTicket = HelperModule.GetGTicket(pgId, productOperation.ProductId)

            ' Store is decided only when both the price group and the ticket are found. The
            ' price group setting wins when the attribute is linked there; otherwise the
            ' attribute is stored. When either is missing, Store keeps the value of a new
            ' GSSaleMoreInfo.
            If pg IsNot Nothing AndAlso aTicket IsNot Nothing Then
                If aTicket.FindLinkMoreInfoInPG(pg, GGBasic.GetCompanyCodeFromId(attribute.AttributeTypeId), GGBasic.GetCodeFromId(attribute.AttributeTypeId), _
                                               rangeMoreInfo, storeControl, storeInfoSys, validationStartDate, validationEndDate, order, minUnit, requiredControl) Then
                    ' Attribute defined at price group level
                    saleMoreInfo.Store.Value = storeControl.Value
                Else
                    ' Attribute defined at ticket/family/department ( in case of basket)/ global level
                    ' If not given at pricegroup level, there is automatically store at ticket level. forced by service. No difference at application level
                    saleMoreInfo.Store.Value = True
                End If
            End If

            ' Manage the specific case of photo associated to ticket
            If saleMoreInfo.Store.Value Then
                ' Retrieve more info
                Dim moreInfoAttribute As GMoreInfo = HelperModule.GetGMoreInfo(GGBasic.FormatId(saleMoreInfo.CompanyCode, saleMoreInfo.Code))
                If moreInfoAttribute IsNot Nothing Then
                    ' Copy photo to its actual place
                    If moreInfoAttribute.MIType = EMoreInfoType.Photo Then
                        ' A stored photo value is a file name in the temporary photo folder.
                        ' It is copied only when the combined path stays inside that folder
                        ' and the file exists, so a value such as "..\a.jpg" is not copied.
                        Dim pathFilePhoto As String = (GetPathTempPhoto & "\" & saleMoreInfo.Info.Value)
                        If IsInTempPhotoFolder(pathFilePhoto) AndAlso File.Exists(pathFilePhoto) Then
                            SavePhotoShared(pathFilePhoto, saleMoreInfo.Info.Value)
                        End If
                    End If
                End If
            End If

            ' Add more info
            If saleMoreInfo.Info.Value <> String.Empty Then
                If Not operation.AddNewSSaleMoreInfo(saleMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)
            End If
        End If

        Return New ValidationView(True)

    End Function

    ''' <summary>
    ''' Retrieves the more info value associated with a product operation
    ''' </summary>
    Public Overrides Function GetProductAttributes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                   ByVal productOperation As ProductOperationView, ByVal productIndex As Integer) As AttributeView()

        If productOperation Is Nothing Then Return Nothing
        Dim operationNumber As Double
        ' An id that is not a number gives Nothing, not an empty array.
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return Nothing

        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return Nothing

        ' Store all attibutes in a list and dictionary
        Dim result As New List(Of AttributeView)
        Dim dict As New Dictionary(Of String, AttributeView)

        ' Retrieve all boMoreInfo according to the operation
        Dim saleMoreInfos As New List(Of GSSaleMoreInfo)
        Dim lIntNumberOperationText As GBString = Nothing

        If operation.FindAllSSaleMoreInfos(saleMoreInfos, False, lIntNumberOperationText, CShort(productIndex)) Then
            For Each saleMoreInfo As GSSaleMoreInfo In saleMoreInfos

                ' Retrieve value
                Dim value As Object = HelperModule.FormatMoreInfoValueToObject(HelperModule.GetGMoreInfo(GGBasic.FormatId(saleMoreInfo.CompanyCode, saleMoreInfo.Code)), saleMoreInfo.Info.Value)

                ' Create attribute
                Dim attributeView As New AttributeView(Guid.NewGuid.ToString, saleMoreInfo.Code.Value, _
                                                    GGBasic.FormatId(saleMoreInfo.CompanyCode, saleMoreInfo.Code), value, CInt(saleMoreInfo.NumOrder))

                ' Add attribute to the list of attributes
                result.Add(attributeView)

                ' Add attribute to the dictionary of attributes to keep track of attributes in which ther are values
                If Not dict.ContainsKey(attributeView.AttributeTypeId) Then dict.Add(attributeView.AttributeTypeId, attributeView)

            Next
        End If

        ' Add all mandatory attribute without values
        Dim attributeTypeViews As AttributeTypeView() = GetProductAttributeTypes(login, shift, transaction, productOperation)

        ' Every proposed attribute type without a stored value is added as a blank with index
        ' 0, so callers see the full set and not just the filled ones.
        If attributeTypeViews IsNot Nothing AndAlso attributeTypeViews.Length > 0 Then

            For Each attributeTypeView As AttributeTypeView In attributeTypeViews

                If Not dict.ContainsKey(attributeTypeView.Id) Then
                    ' Create attribute
                    Dim attributeView As New AttributeView(Guid.NewGuid.ToString, attributeTypeView.StringRepresentation, _
                                                        attributeTypeView.Id, Nothing, 0)
                    ' Manage the specific case
                    If (TypeOf attributeTypeView Is StringAttributeTypeView) Then

                        ' Free-text types get an empty string, and list types get one only
                        ' when free values are allowed. Other types keep Nothing.
                        attributeView.Value = String.Empty

                    ElseIf (TypeOf attributeTypeView Is ListAttributeTypeView) Then
                        If (DirectCast(attributeTypeView, ListAttributeTypeView).ValueOutsideListAuthorized) Then

                            attributeView.Value = String.Empty

                        End If
                    End If

                    ' Add attribute to the list of attributes
                    result.Add(attributeView)
                End If
            Next
        End If

        Return result.ToArray

    End Function

    ''' <summary>
    ''' Retrieves the type of a product attribute
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="attributeTypeId">Unique identifier of the type of the searched attribute</param>
    ''' <returns>Type of the attribute</returns>
    Public Overrides Function GetProductAttributeType(ByVal login As LoginView, ByVal attributeTypeId As String) As AttributeTypeView

        Dim mo As GMoreInfo = HelperModule.GetGMoreInfo(attributeTypeId)
        If mo Is Nothing Then Return Nothing

        ' Outside a product context, the type is built as not required and editable.
        Return HelperModule.GetAttributeTypeViewFrom(login, mo, False, True)

    End Function

    ''' <summary>
    ''' Removes an attribute from the list of the attributes of the the product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation associated with the attribute</param>
    ''' <param name="productIndex">The index of the nth product operation for which the attribute must be removed</param>
    ''' <param name="attribute">Attribute to remove</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function RemoveProductAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                   ByVal productOperation As ProductOperationView, ByVal productIndex As Integer, ByVal attribute As AttributeView) As ValidationView

        If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))
        If attribute Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        Dim operationNumber As Double
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        ' Find SOperation / SSaleMoreInfo in database
        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        ' Try to find SSaleMoreInfo in database
        Dim saleMoreInfo As New GSSaleMoreInfo
        Dim num As New GBInteger()
        num.Value = CShort(productIndex)

        ' Retrieve product attribute
        If Not operation.FindSSaleMoreInfo(GGBasic.GetCodeFromId(attribute.AttributeTypeId), num, saleMoreInfo) Then Return New ValidationView(True)

        ' Manage the specific case of photo associated to ticket
        If saleMoreInfo.Store.Value Then
            ' Retrieve more info
            Dim moreInfoAttribute As GMoreInfo = HelperModule.GetGMoreInfo(GGBasic.FormatId(saleMoreInfo.CompanyCode, saleMoreInfo.Code))
            If moreInfoAttribute IsNot Nothing Then
                ' Delete photo 
                If moreInfoAttribute.MIType = EMoreInfoType.Photo Then
                    ' The photo file is removed only when its path stays inside the temporary
                    ' photo folder. An error while deleting the file does not stop removal of
                    ' the row.
                    Dim pathFilePhoto As String = (GetPathTempPhoto & "\" & saleMoreInfo.Info.Value)
                    Try
                        If IsInTempPhotoFolder(pathFilePhoto) Then
                            File.Delete(pathFilePhoto)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If

        ' Delete SSaleMoreInfo
        If Not MyGSale.DeleteSSaleMoreInfo(saleMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        Return New ValidationView(True)

    End Function


    ''' <summary>
    ''' Validates a product attribute
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation associated with the attribute</param>
    ''' <param name="productIndex">The index of the nth product operation for which the attribute must be validated</param>
    ''' <param name="attribute">Attribute to validate</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function ValidateProductAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                        ByVal productOperation As ProductOperationView, ByVal productIndex As Integer, ByVal attribute As AttributeView) As ValidationView

        If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))
        If attribute Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))

        ' Avoid to validate attribute not linked to more info like media, manual discount or price, manual unit price or discount
        If attribute.AttributeTypeId = "Media" OrElse _
            attribute.AttributeTypeId = _cDiscountPrice OrElse attribute.AttributeTypeId = _cManualPrice OrElse attribute.AttributeTypeId = _cManualUnit OrElse _
            attribute.AttributeTypeId = _cCancellationId OrElse attribute.AttributeTypeId = _cCancellationCashDesk Then

            Return New ValidationView(True)
        End If

        ' Search SOperation
        Dim operation As GSOperation = HelperModule.GetGSOperationFrom(login, shift, transaction, productOperation)
        If operation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOperation))

        ' Find MoreInfo
        Dim moreInfo As GMoreInfo = HelperModule.GetGMoreInfo(attribute.AttributeTypeId)
        If moreInfo Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorFindMoreInfo))

        ' Manage specific case of Value Outside of list that could be a tag item and nothing has to be verified
        Dim info As New GInfoListItem
        ' A free value typed for an information list is refused when it equals a code of that
        ' list, so a list entry cannot be entered as free text.
        If moreInfo.MIType = EMoreInfoType.InformationList AndAlso TypeOf attribute.Value Is String AndAlso _
             MyGData.FindInfoListItem(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, New GBString(CStr(attribute.Value)), info) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttributeValueOutsideListIsACodeInList))
        End If

        Dim resultValidateValue As ValidationView
        ' A Nothing value skips the format check but still reaches the unicity check below.
        If attribute.Value IsNot Nothing Then
            resultValidateValue = HelperModule.ValidateAttributeValue(moreInfo, attribute.Value)
            If resultValidateValue IsNot Nothing AndAlso resultValidateValue.Value = False Then
                Return resultValidateValue
            End If
        End If

        ' Validate unicity of the value
        If moreInfo.ProcessType <> EMoreInfoProcess.None Then
            ' Convert value
            Dim value As String = HelperModule.FormatMoreInfoValueToString(moreInfo, attribute.Value)

            ' Use GSAle method to do the checking
            Dim inUse As Boolean = False
            If MyGSale.DoIsInUseChecking(operation, moreInfo, productIndex, New GBString(value), inUse) Then
                If inUse Then
                    ' The value is already used
                    Return New ValidationView(False, FindMessage(LocalizationEnum.AttributeValueIsNotUnique))
                End If
            Else
                ' Impossible to control unicity
                Return New ValidationView(False, FindMessage(LocalizationEnum.UnableToControlUnicity) & " " & HelperModule.GetExceptionString)
            End If

        End If

        Return New ValidationView(True)

    End Function

#End Region

#Region "Media"

    ''' <summary>
    ''' Retrieve the media attribute type of the current product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which the media type must be retrieved</param>
    ''' <returns>Type of media for the given product operation</returns>
    Public Overrides Function GetProductMedia(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                    ByVal productOperation As ProductOperationView) As ListAttributeTypeView

        ' If it is a modification of product attribute, do not propose medium edition
        If HelperModule.IsProductAttributesModification(productOperation) Then
            Return Nothing
        End If

        ' Do not propose Media in cashdesk mode
        If login Is Nothing OrElse login.LoginMode = LoginModeEnum.CashDeskMode Then Return Nothing

        ' Do not propose media for product operation with no specified quantity
        If productOperation.Quantity <= 0 Then Return Nothing

        ' Retrieve medium
        Dim supportsView As GIssuingService.GetSupportsView = GIssuingService.GetSupportsForProductOperation(login, productOperation)
        ' No medium is proposed when the issuing service reports it as not permitted.
        If supportsView.Status = OnlineServiceStatusEnum.NoPermitted Then Return Nothing

        ' Define medium attribute type view
        Dim mediumAttributeTypeView As New ListAttributeTypeView
        ' "Media" is the id that ValidateProductAttribute accepts without lookup.
        mediumAttributeTypeView.Id = "Media"
        mediumAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.MediumName)
        mediumAttributeTypeView.ValueOutsideListAuthorized = False
        mediumAttributeTypeView.AttributeValueRestrictions = AttributeValueRestrictionsEnum.IsMandatory

        ' Retrieve all media for products and fill list view
        Dim sortedListOfListItemViewOfSupport As New SortedList(Of String, ListItemView)(supportsView.Supports.Length)
        Dim defaultMediumView As ListItemView = Nothing
        For Each support As GSupport In supportsView.Supports
            Dim supportView As New ListItemView(GGBasic.FormatId(support.CompanyCode, support.Code), MyGData.GetLabel(support))
            sortedListOfListItemViewOfSupport(supportView.StringRepresentation & supportView.Id) = supportView

            ' Check if the currently returned medium is the configured one
            If support Is supportsView.DefaultSupport Then
                defaultMediumView = supportView
            End If

            ' Manage the specific case where the medium is defined from session / step medium
            If mediumAttributeTypeView.DefaultValue Is Nothing Then
                If productOperation.SourceId = "CancellationByCard" OrElse productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "ReloadingByCard" OrElse productOperation.SourceId = "PaylaterByCard" Then
                    If supportView.Id = GDataCarrierService.MyInstance._lastUsedReadingMedium.Id Then

                        mediumAttributeTypeView.DefaultValue = supportView

                    End If

                End If
            End If
        Next

        ' Fill default medium in list view has default value
        If mediumAttributeTypeView.DefaultValue Is Nothing AndAlso defaultMediumView IsNot Nothing Then
            ' The configured default applies only when no read medium was matched.
            mediumAttributeTypeView.DefaultValue = defaultMediumView
        End If

        ' Create list attribute type view
        Dim supports(sortedListOfListItemViewOfSupport.Count - 1) As ListItemView
        sortedListOfListItemViewOfSupport.Values.CopyTo(supports, 0)

        mediumAttributeTypeView.List = supports

        Return mediumAttributeTypeView

    End Function


    ''' <summary>
    ''' Get the medium of the current product operation
    ''' </summary>
    Public Overrides Function GetProductMedium(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                              ByVal productOperation As ProductOperationView) As AttributeView

        If productOperation Is Nothing Then Return Nothing
        Dim operationNumber As Double
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return Nothing

        ' Find Sale operation
        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return Nothing

        ' Retrieve support
        Dim saleSupport As New GSSaleSupport
        Dim support As GSupport
        ' Only the support with order 1 is read, which is the row SetProductMedium writes.
        If Not operation.FindSSaleSupport(1, saleSupport) Then
            Return Nothing
        Else
            ' Retrieve support information
            support = HelperModule.GetGSupport(GGBasic.FormatId(saleSupport.CompanyCode, saleSupport.SupportCode))
            If support Is Nothing Then Return Nothing
        End If

        ' Create view
        Return New AttributeView With {.Value = New ListItemView(GGBasic.FormatId(support.CompanyCode, support.Code), MyGData.GetLabel(support))}

    End Function

    ''' <summary>
    ''' Set the medium of the current product operation
    ''' </summary>
    Public Overrides Function SetProductMedium(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                               ByVal productOperation As ProductOperationView, ByVal medium As AttributeView) As ValidationView


        ' Only a ListItemView value names a medium, and its Id is a support id.
        If medium Is Nothing OrElse medium.Value Is Nothing OrElse medium.Value.GetType IsNot GetType(ListItemView) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorMedium))
        Dim listItemView As ListItemView = DirectCast(medium.Value, ListItemView)

        ' Find ticket
        Dim ticket As GTicket = HelperModule.GetTicketFrom(productOperation)
        ' Find support
        Dim support As GSupport = HelperModule.GetGSupport(listItemView.Id)
        If support Is Nothing Then Return New ValidationView(False, HelperModule.GetExceptionString)

        Dim operationNumber As Double
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        ' Find Sale operation
        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        ' Create Sale support
        Dim saleSupport As New GSSaleSupport
        With saleSupport
            .CompanyCode = GGBasic.GetCompanyCodeFromId(listItemView.Id)
            .SupportCode = GGBasic.GetCodeFromId(listItemView.Id)
            ' CShort throws OverflowException for a quantity outside the Short range.
            .Quantity = CShort(productOperation.Quantity)
            ' Duplicate is set when either the ticket or the support asks for it.
            ' Cancellations read the ticket's cancellation flag instead of the sale one.
            If productOperation.Type = ProductOperationTypeEnum.Cancel Then
                .Duplicate.Value = ticket.CDuplicate.Value Or support.Duplicate.Value
            Else
                .Duplicate.Value = ticket.Duplicate.Value Or support.Duplicate.Value
            End If
            ' Order 1 is the row GetProductMedium reads back.
            .NumOrder = 1

            .SCashState_InternalRef = MyGSale.SCashState.InternalRef
            .SOperation_InternalRef = operation.InternalRef

            ' Define correctly printing information
            Dim supportType As GDevice.GDeclaration.SupportTypeEnum
            ' A cancellation is issued on the ticket support type and a sale on paper. The
            ' printer and paper are resolved for that type.
            If productOperation.Type = ProductOperationTypeEnum.Cancel Then
                supportType = GDevice.GDeclaration.SupportTypeEnum.Ticket
            Else
                supportType = GDevice.GDeclaration.SupportTypeEnum.Paper
            End If
            Dim printerAndPaper As GIssuingService.PrinterAndPaperStruct = GIssuingService.FindPrinterAndPaper(.CompanyCode.Value, .SupportCode.Value, supportType)
            ' Nothing is written when no printer or paper is found, and the lookup message is
            ' returned.
            If Not printerAndPaper.Valid Then
                Return New ValidationView(False, printerAndPaper.ErrorMessage)
            End If
            .PaperSource = printerAndPaper.PaperSource
            .PrinterTypeCode = CByte(printerAndPaper.Printer.PrinterTypeCode)
            .LocalPrinterCode = printerAndPaper.Printer.LocalPrinterCode
            .DistantPrinterCode = printerAndPaper.Printer.DistantPrinterCode
        End With

        ' The operation is updated before the support row is added. Both writes follow the
        ' BeginPersistence state of the cash desk service.
        operation.NumberOfPrinted = -1
        If Not operation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        If Not operation.AddNewSSaleSupport(saleSupport, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        Return New ValidationView(True)

    End Function


    ''' <summary>
    ''' Returns additional products that many be associated to the product operation when the media is set
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation on which additional products must be added</param>
    ''' <param name="medium">Medium attribute</param>
    ''' <returns>Additional products or nothing</returns>
    Public Overrides Function GetProductMediumMandatoryAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                                          ByVal productOperation As ProductOperationView, ByVal medium As AttributeView) As ProductOperationView()

        If medium Is Nothing OrElse medium.Value Is Nothing OrElse medium.Value.GetType IsNot GetType(ListItemView) Then Return Nothing

        ' If it is a modification of product attribute, do not propose media additional product
        If HelperModule.IsProductAttributesModification(productOperation) Then
            Return Nothing
        End If

        ' Find the support from the medium
        Dim support As GData.GSupport = HelperModule.GetGSupport(CType(medium.Value, ListItemView).Id)
        If support Is Nothing Then Return Nothing

        ' Create ProductOperationView
        Dim ticket As GTicket = HelperModule.GetGTicket(Nothing, GGBasic.FormatId(support.Ticket_CompanyCode, support.Ticket_Code, support.Ticket_MinUnit.Value))

        ' The support's ticket is looked up without a price group, in its configured minimum
        ' unit.
        If ticket Is Nothing Then Return Nothing

        ' create an ProductOperatioView to add all information about the support
        Dim fIP As New ProductOperationView

        ' fill ProductOperationView with values about operation
        fIP.ApplicationId = productOperation.ApplicationId
        fIP.B2CCustomerId = productOperation.B2CCustomerId
        fIP.CurrencyId = productOperation.CurrencyId
        fIP.DataCarrierId = productOperation.DataCarrierId
        ' The medium product is one unit without deposit, with QuantityPerMainProduct 0 rather
        ' than the per-main quantity that link tickets carry.
        fIP.Deposit = False
        fIP.MainProductOperationId = productOperation.Id
        fIP.OrderVoucher = productOperation.OrderVoucher
        fIP.PriceCategoryId = productOperation.PriceCategoryId
        fIP.Quantity = 1
        fIP.QuantityPerMainProduct = 0
        fIP.SourceId = productOperation.SourceId
        fIP.SourceParameterIds = productOperation.SourceParameterIds
        fIP.Type = productOperation.Type
        fIP.ValidityStartDate = productOperation.ValidityStartDate
        fIP.VariableValue = productOperation.VariableValue

        fIP.ProductId = GGBasic.FormatId(ticket.CompanyCode, ticket.Code, ticket.MinUnit)

        ' transform to ProductOperationView
        Dim fIPV As ProductOperationView = HelperModule.GetProductOperationViewFrom(login, shift, transaction, fIP, ticket, ticket.MinUnit)

        Return New ProductOperationView() {fIPV}

    End Function

#End Region

#Region "Unit Price"

    ''' <summary>
    ''' Returns the type of the attribute that may be associated to a product operation to modify its unit price at application level
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which the unit price can be modified</param>
    ''' <returns>Attribute type or nothing of unit price cannot be modified</returns>
    Public Overrides Function GetProductUnitPriceVariationType(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, _
                                                               ByVal productOperation As ProductOperationView) As NumericAttributeTypeView

        ' No variation is offered without an operation or for a cancellation by card.
        If productOperation Is Nothing OrElse productOperation.SourceId = "CancellationByCard" Then
            Return Nothing
        End If

        ' If it is a modification of product attribute, do not propose unit price variation type
        If HelperModule.IsProductAttributesModification(productOperation) Then
            Return Nothing
        End If

        Dim priceGroup As GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)

        Dim aMainTicket As GTicket = HelperModule.GetTicketFrom(productOperation)
        ' Define the price
        If aMainTicket IsNot Nothing Then
            Dim numericAttributeTypeView As NumericAttributeTypeView = Nothing

            ' For a normal product the ticket's price mode decides. A manual price ticket in a
            ' price-type group gets a percentage discount, and in any other group a manual
            ' price. A manual unit ticket gets a unit count, and other modes get nothing.
            If Not GGBasic.IsParentChildId(productOperation.ProductId) Then
                ' Use of discount according to the price group type
                If aMainTicket.PriceMode = ETicketPriceMode.ManualPrice AndAlso priceGroup.PGType = EPriceGroupType.Price Then
                    numericAttributeTypeView = New NumericAttributeTypeView
                    numericAttributeTypeView.Id = _cDiscountPrice
                    numericAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.DiscountPriceName)
                    numericAttributeTypeView.NumericType = NumericAttributeTypeEnum.Discount
                    ' The discount is a percentage from 0 to 100.
                    numericAttributeTypeView.MinValue = 0
                    numericAttributeTypeView.MaxValue = 100
                    numericAttributeTypeView.DefaultValue = 0

                    ' Retrieve default value
                    Dim price As New GPrice
                    Dim periodType As New GPeriodType

                    ' The default discount is the configured discount of the price for the
                    ' period type at the validity start date. When no price exists for that
                    ' calendar, the base calendar of the price group is tried. Without a
                    ' period type the default stays 0.
                    If priceGroup.FindPeriodType(New GBDate(productOperation.ValidityStartDate), periodType) Then
                        If Not MyGData.FindPrice(priceGroup.CompanyCode, priceGroup.Code, aMainTicket.CompanyCode, aMainTicket.Code, aMainTicket.MinUnit, periodType.CompanyCode, _
                                                 periodType.Calendar_Code, periodType.Calendar_Type, periodType.Code, GGBasic.GetCompanyCodeFromId(productOperation.CurrencyId), GGBasic.GetCodeFromId(productOperation.CurrencyId), price) Then

                            'Find the calendar in the PG’s country
                            Dim c As New GCalendar
                            MyGData.FindCalendar(priceGroup.Calendar_CompanyCode, priceGroup.Calendar_Code, ECalendarType.Base, c)
                            MyGData.FindPrice(priceGroup.CompanyCode, priceGroup.Code, aMainTicket.CompanyCode, aMainTicket.Code, aMainTicket.MinUnit, periodType.CompanyCode, _
                                                c.Code, c.CType, c.PeriodType_Code, GGBasic.GetCompanyCodeFromId(productOperation.CurrencyId), GGBasic.GetCodeFromId(productOperation.CurrencyId), price)

                        End If

                        ' Set default value
                        numericAttributeTypeView.DefaultValue = price.DiscountPrice.Value

                    End If

                ElseIf aMainTicket.PriceMode = ETicketPriceMode.ManualPrice Then
                    ' Use of manual price is the ticket has manual price 
                    numericAttributeTypeView = New NumericAttributeTypeView
                    numericAttributeTypeView.Id = _cManualPrice
                    numericAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ManualPriceName)
                    numericAttributeTypeView.NumericType = NumericAttributeTypeEnum.Money
                    ' Without the negative tariff right the price cannot go below 0. With it,
                    ' the minimum is left as constructed.
                    If Not GetRight(login, RightEnum.NegativeTariff) Then
                        numericAttributeTypeView.MinValue = 0
                    End If
                    numericAttributeTypeView.MaxValue = Decimal.MaxValue
                    ' NoUnitPrice starts the entry at 0 rather than at the current unit price.
                    numericAttributeTypeView.DefaultValue = IIf(productOperation.NoUnitPrice, 0, productOperation.UnitPrice)

                    ' Check defined value is in allowed value
                    If CType(numericAttributeTypeView.DefaultValue, Decimal) > numericAttributeTypeView.MaxValue Then
                        numericAttributeTypeView.DefaultValue = numericAttributeTypeView.MaxValue
                    End If

                    If CType(numericAttributeTypeView.DefaultValue, Decimal) < numericAttributeTypeView.MinValue Then
                        numericAttributeTypeView.DefaultValue = numericAttributeTypeView.MinValue
                    End If


                ElseIf aMainTicket.PriceMode = ETicketPriceMode.ManualUnit Then
                    ' Use of manual unit if the ticket has manual unit
                    numericAttributeTypeView = New NumericAttributeTypeView
                    numericAttributeTypeView.Id = _cManualUnit
                    numericAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ManualUnitName)
                    numericAttributeTypeView.NumericType = NumericAttributeTypeEnum.Integer
                    ' The unit count is an integer from 1 to 32767, the Short range.
                    numericAttributeTypeView.MinValue = 1D
                    numericAttributeTypeView.MaxValue = CDec(Short.MaxValue)
                    numericAttributeTypeView.DefaultValue = 1

                End If
            Else
                ' Manage the specific cas of search in parent
                Dim pgId As String = Nothing
                If priceGroup IsNot Nothing Then pgId = GGBasic.FormatId(priceGroup.CompanyCode, priceGroup.Code)
                Dim parentTicket As GTicket = HelperModule.GetGTicket(pgId, GGBasic.FormatId(GGBasic.GetParentCompanyCodeFromId(productOperation.ProductId), _
                                                            GGBasic.GetParentCodeFromId(productOperation.ProductId), GGBasic.GetParentValidityUnitFromId(productOperation.ProductId)))

                If parentTicket IsNot Nothing Then
                    Dim aLinkTicket As New GTicket
                    Dim myLinkType As ELinkTicketType = ELinkTicketType.Mandatory
                    Dim canChangePriceInSO As New GBBoolean
                    Dim unicityOneTime As New GBBoolean
                    Dim isUnitPriceSetToZero As New GBBoolean
                    Dim quantityInSale As Short
                    Dim controlled As New GBBoolean
                    Dim isControledOnPay As New GBBoolean


                    Dim retFirst As Boolean
                    If priceGroup IsNot Nothing Then
                        retFirst = parentTicket.FindFirstLinkTicketInPG(priceGroup, aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                    Else
                        retFirst = parentTicket.FindFirstLinkTicket(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                    End If

                    Do While retFirst
                        ' A child product can get only a manual price. It gets one only when
                        ' its entry in the parent's links matches, unicityOneTime is false and
                        ' the ticket is in manual price mode. The first matching entry ends
                        ' the search either way.
                        If (aLinkTicket.CompanyCode.Value = aMainTicket.CompanyCode.Value AndAlso aLinkTicket.Code.Value = aMainTicket.Code.Value AndAlso (canChangePriceInSO.Value Or aLinkTicket.MinUnit = aMainTicket.MinUnit)) Then
                            If unicityOneTime.Value = False AndAlso aMainTicket.PriceMode = ETicketPriceMode.ManualPrice Then
                                ' Use of manual price is the ticket has manual price 
                                numericAttributeTypeView = New NumericAttributeTypeView
                                numericAttributeTypeView.Id = _cManualPrice
                                numericAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ManualPriceName)
                                numericAttributeTypeView.NumericType = NumericAttributeTypeEnum.Money
                                If Not GetRight(login, RightEnum.NegativeTariff) Then
                                    numericAttributeTypeView.MinValue = 0
                                End If
                                numericAttributeTypeView.MaxValue = Decimal.MaxValue
                                numericAttributeTypeView.DefaultValue = IIf(productOperation.NoUnitPrice, 0, productOperation.UnitPrice)

                                ' Check defined value is in allowed value
                                If CType(numericAttributeTypeView.DefaultValue, Decimal) > numericAttributeTypeView.MaxValue Then
                                    numericAttributeTypeView.DefaultValue = numericAttributeTypeView.MaxValue
                                End If

                                If CType(numericAttributeTypeView.DefaultValue, Decimal) < numericAttributeTypeView.MinValue Then
                                    numericAttributeTypeView.DefaultValue = numericAttributeTypeView.MinValue
                                End If

                            End If

                            Exit Do
                        End If
                        If priceGroup IsNot Nothing Then
                            retFirst = parentTicket.FindNextLinkTicketInPG(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                        Else
                            retFirst = parentTicket.FindNextLinkTicket(aLinkTicket, myLinkType, isControledOnPay, unicityOneTime, canChangePriceInSO, quantityInSale, isUnitPriceSetToZero, controlled)
                        End If
                    Loop

                End If
            End If


            ' Any variation that is offered must be filled in.
            If numericAttributeTypeView IsNot Nothing Then
                ' The unit price variation is mandatory
                numericAttributeTypeView.AttributeValueRestrictions = numericAttributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsMandatory
            End If

            If numericAttributeTypeView IsNot Nothing Then
                ' For reloading, refund and pay-later by card, the default becomes
                ' VariableValue after range clamping, and the field is made read-only.
                If productOperation.SourceId = "ReloadingByCard" OrElse productOperation.SourceId = "RefundByCard" OrElse productOperation.SourceId = "PaylaterByCard" Then
                    numericAttributeTypeView.DefaultValue = productOperation.VariableValue
                    ' Force readonly property in amount refound case, after initialization by CashDeskServices 
                    numericAttributeTypeView.AttributeValueRestrictions = numericAttributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsReadOnly
                End If
            End If


            ' A debit of miles with at least 1 mile replaces label and range. VariableValue
            ' 500 gives a range of 1 to 500 with 500 as default. Because this step runs last,
            ' it overrides the card defaults above.
            If numericAttributeTypeView IsNot Nothing AndAlso productOperation.SourceId = "DebitMiles" AndAlso _
                productOperation.VariableValue >= 1 Then
                ' Retrun message that contain miles unit
                numericAttributeTypeView.StringRepresentation = FindMessage(LocalizationEnum.ManualDiscountMilesUnit)
                numericAttributeTypeView.DefaultValue = productOperation.VariableValue
                numericAttributeTypeView.MinValue = 1
                numericAttributeTypeView.MaxValue = productOperation.VariableValue
            End If


            Return numericAttributeTypeView
        End If


        ' Without a ticket there is no variation.
        Return Nothing

    End Function

    ''' <summary>
    ''' Update the prices of the current product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which the unit price must be set</param>
    ''' <param name="unitPriceVariation">New unit price variation</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function SetProductUnitPriceVariation(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal unitPriceVariation As AttributeView) As ValidationView

        Dim decimalValue As Decimal
        If TypeOf (unitPriceVariation.Value) Is Decimal Then

            decimalValue = DirectCast(unitPriceVariation.Value, Decimal)

        Else

            ' Decimal.Parse reads the text with the current culture and throws FormatException
            ' when the text is not a number.
            decimalValue = Decimal.Parse(unitPriceVariation.Value.ToString)

        End If

        ' A linked product (QuantityPerMainProduct not 0) accepts only a manual price.
        If productOperation IsNot Nothing AndAlso productOperation.QuantityPerMainProduct <> 0 AndAlso unitPriceVariation.AttributeTypeId <> _cManualPrice Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSetUnitPriceVariation))

        Select Case unitPriceVariation.AttributeTypeId
            Case _cDiscountPrice
                ' First Set unit price to normal price
                ' Then apply the discount
                If decimalValue < 0 Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSetUnitPriceVariation))
                End If

                ' Set unit price to price without discount 
                Dim currency As GData.GCurrency = HelperModule.GetGCurrency(productOperation.CurrencyId)
                If currency Is Nothing Then Return New ValidationView(False, HelperModule.GetExceptionString)
                If productOperation Is Nothing Then Return Nothing
                ' The unit price is first reset to the normal price, so the discount applies
                ' to the normal price and not to an already discounted one.
                Dim returnValue As ValidationView = GProductOperationService.MyInstance.SetProductUnitPrice(login, shift, transaction, productOperation)
                If returnValue IsNot Nothing AndAlso Not returnValue.Value Then Return returnValue

                ' Retrieve discount price
                Dim price As New GPrice
                Dim periodType As New GPeriodType
                Dim priceGroup As GPriceGroup = HelperModule.GetGPriceGroup(productOperation.PriceCategoryId)
                Dim aMainTicket As GTicket = HelperModule.GetTicketFrom(productOperation)

                ' The price of the base price group is used when found, with a fallback to the
                ' base group's base calendar. If neither is found, the price set by the reset
                ' above stays.
                Dim resultBool As Boolean = priceGroup.FindPeriodType(New GBDate(productOperation.ValidityStartDate), periodType)
                If resultBool Then
                    resultBool = MyGData.FindPrice(priceGroup.BPriceGroup_CompanyCode, priceGroup.BPriceGroup_Code, aMainTicket.CompanyCode, aMainTicket.Code, aMainTicket.MinUnit, _
                                         periodType.CompanyCode, periodType.Calendar_Code, periodType.Calendar_Type, periodType.Code, _
                                         GGBasic.GetCompanyCodeFromId(productOperation.CurrencyId), GGBasic.GetCodeFromId(productOperation.CurrencyId), price)
                    If Not resultBool Then
                        Dim pgBase As New GPriceGroup
                        resultBool = MyGData.FindPriceGroup(priceGroup.BPriceGroup_CompanyCode, priceGroup.BPriceGroup_Code, pgBase)
                        Dim calendarBase As New GCalendar
                        If resultBool Then resultBool = MyGData.FindCalendar(pgBase.Calendar_CompanyCode, pgBase.Calendar_Code, ECalendarType.Base, calendarBase)
                        If resultBool Then resultBool = MyGData.FindPrice(pgBase.CompanyCode, pgBase.Code, aMainTicket.CompanyCode, aMainTicket.Code, aMainTicket.MinUnit, _
                                          periodType.CompanyCode, calendarBase.Code, calendarBase.CType, calendarBase.PeriodType_Code, _
                                          GGBasic.GetCompanyCodeFromId(productOperation.CurrencyId), GGBasic.GetCodeFromId(productOperation.CurrencyId), price)
                    End If
                    If resultBool Then
                        productOperation.UnitPrice = price.Price.Value
                    End If
                End If


                ' Calculate price with discount
                productOperation.UnitPrice = CDec(currency.CalculateBusinessAmount(Convert.ToDouble(productOperation.UnitPrice - (productOperation.UnitPrice * decimalValue / 100D)), ERoundMode.Commercial))


                ' By now UnitPrice is the normal price less the percentage, rounded by the
                ' currency's commercial rounding. 50 with 20 gives 40, and 33.33 with 15 gives
                ' 28.3305, which becomes 28.33 for a currency with two decimals.
                Return New ValidationView(True)

            Case _cManualPrice
                ' The manual price is taken as is; its range is enforced only by the attribute
                ' type.
                productOperation.UnitPrice = decimalValue
                Return New ValidationView(True)

            Case _cManualUnit
                ' The count multiplies whatever UnitPrice holds at this point and is kept in
                ' VariableValue, so 12 with 3 units gives 36.
                productOperation.UnitPrice = productOperation.UnitPrice * decimalValue
                productOperation.VariableValue = decimalValue
                Return New ValidationView(True)

            Case Else
                Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSetUnitPriceVariation))

        End Select

    End Function

#End Region

#Region "Operation"
    ''' <summary>
    ''' Returns the operation type attribute types supported by the service associated with a product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which operation type attribute types must be retrieved</param>
    Public Overrides Function GetProductOperationTypeAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As AttributeTypeView()

        ' If it is a modification of product attribute, do not propose operation type attribute
        If HelperModule.IsProductAttributesModification(productOperation) Then
            Return Nothing
        End If

        ' Only cancellations get the cash desk and ticket number attributes.
        If productOperation.Type <> ProductOperationTypeEnum.Cancel Then Return Nothing

        Dim ticketpermission As PermissionView = Nothing

        ' Check if data carrier has product operation on it to show the cancel cashdesk that are different from current ticket
        GDataCarrierService.MyInstance.GetDataCarrierInformationFromProductOperation(login, productOperation, Nothing, ticketpermission)

        ' A card-based cancellation whose ticket is not found on the carrier gets no
        ' attributes. A manual one, with an empty source, is offered the list with the current
        ' cash desk as default.
        If ticketpermission Is Nothing And Not String.IsNullOrEmpty(productOperation.SourceId) Then
            Return Nothing
        End If

        ' retrieve cashdesk
        Dim cashdecks As New SortedList(Of String, ListItemView)
        Dim mainCashdesk As New GCashDesk
        ' All cash desks of the current cash desk's company are listed, sorted by label then
        ' id.
        Dim ret As Boolean = MyGData.FindFirstCashDesk(GGCashDeskService.MyInstance.CashDesk.CompanyCode, mainCashdesk)
        Dim activeSelectedLine As Boolean = False
        Dim defaultCashdesk As ListItemView = Nothing

        Do While ret
            Dim listItemView As New ListItemView(GGBasic.FormatId(mainCashdesk.CompanyCode, mainCashdesk.Code), MyGData.GetLabel(mainCashdesk))
            cashdecks(listItemView.StringRepresentation & listItemView.Id) = listItemView

            ' Set default cashdesk
            If ticketpermission IsNot Nothing Then
                ' The match is on the code only. The default becomes the ticket's cash desk
                ' and locks the choice.
                If mainCashdesk.Code.Value = ticketpermission.CashDeskCode Then
                    defaultCashdesk = listItemView
                    activeSelectedLine = True
                End If
            Else
                If mainCashdesk.Code.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value Then
                    defaultCashdesk = listItemView

                End If
            End If

            ret = MyGData.FindNextCashDesk(mainCashdesk)
        Loop

        ' With no cash desk, the list is empty.
        Dim cashDesks(cashdecks.Count - 1) As ListItemView
        cashdecks.Values.CopyTo(cashDesks, 0)

        Dim productAttributeListView As New ListAttributeTypeView(_cCancellationCashDesk, FindMessage(LocalizationEnum.CancellationCaskDesk), _
                                      defaultCashdesk, AttributeValueRestrictionsEnum.IsMandatory, cashDesks, False, Nothing)

        ' Read only if the cash desk of the ticket is known or if the product is a parent/child product
        If activeSelectedLine Or GGBasic.IsParentChildId(productOperation.ProductId) Then
            productAttributeListView.AttributeValueRestrictions = productAttributeListView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsReadOnly
        End If


        Dim productAttributeNumericView As NumericAttributeTypeView
        ' Manage specific case of ticket number known from the data carrier
        If activeSelectedLine AndAlso ticketpermission.TicketNumber <> 0 Then
            productAttributeNumericView = New NumericAttributeTypeView(_cCancellationId, FindMessage(LocalizationEnum.CancellationId), Nothing, AttributeValueRestrictionsEnum.IsMandatory, 0, Int32.MaxValue, NumericAttributeTypeEnum.Integer)

            ' Fill default with ticketNumber that is in use 
            productAttributeNumericView.DefaultValue = ticketpermission.TicketNumber
            productAttributeNumericView.AttributeValueRestrictions = productAttributeNumericView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsReadOnly
        Else
            ' Initialisation will not be done in Mixed card case - multiple Id on card and impossible to do init with minimum data when the ticket is not the first
            If GGBasic.IsParentChildId(productOperation.ProductId) AndAlso Not HelperModule.IsLinkTicketPrintApart(productOperation) Then
                productAttributeNumericView = New NumericAttributeTypeView(_cCancellationId, FindMessage(LocalizationEnum.CancellationId), Nothing, AttributeValueRestrictionsEnum.IsMandatory, 0, Int32.MaxValue, NumericAttributeTypeEnum.Integer)
                ' fill default value with 0 value
                productAttributeNumericView.DefaultValue = 0
                productAttributeNumericView.AttributeValueRestrictions = productAttributeNumericView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.IsReadOnly
            Else
                productAttributeNumericView = New NumericAttributeTypeView(_cCancellationId, FindMessage(LocalizationEnum.CancellationId), Nothing, AttributeValueRestrictionsEnum.IsMandatory, 0, Int32.MaxValue, NumericAttributeTypeEnum.Integer)
            End If
        End If


        ' The order is fixed: cash desk first, ticket number second.
        Return {productAttributeListView, productAttributeNumericView}

    End Function

    ''' <summary>
    ''' Updates the properties of an operation type attribute in a product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation for which operation type attribute properties must be updated</param>
    ''' <param name="attribute">Attribute that must be updated</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function AddProductOperationTypeAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal attribute As AttributeView) As ValidationView

        If productOperation Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))
        If attribute Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))

        ' Find SOperation in database
        Dim operationNumber As Double
        If Not Double.TryParse(productOperation.Id, operationNumber) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))
        Dim operation As New GSOperation
        If Not MyGSale.FindSOperation(operationNumber, operation) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        Dim minidentifiercancelticket As Integer
        If attribute.AttributeTypeId = _cCancellationId Then
            ' A Nothing value leaves the number at 0.
            If attribute.Value IsNot Nothing AndAlso Not Integer.TryParse(attribute.Value.ToString, minidentifiercancelticket) Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
            End If
            Dim saleOperationOverload As New GSOperation
            Dim maindoubleoperationvalue As Double
            ' A value of 0 with a main operation that can be found copies that operation's
            ' control number. Otherwise the given number is stored, 0 included.
            If minidentifiercancelticket = 0 And Double.TryParse(productOperation.MainProductOperationId, maindoubleoperationvalue) AndAlso MyGSale.FindSOperation(maindoubleoperationvalue, saleOperationOverload) Then
                ' Use the control number of the main product operation
                operation.NumControlTicket = saleOperationOverload.NumControlTicket
            Else
                operation.NumControlTicket = minidentifiercancelticket
            End If
        ElseIf attribute.AttributeTypeId = _cCancellationCashDesk Then

            ' Manage specific case of Cancel CashDesk, that allow a navigation in ticket produced by one cash desk as main ticket ( and decale main ticket cashdesk
            Dim saleOperationCashDeskTemp As New GSOperation
            Dim maindoubleoperationvalue As Double

            ' A link line whose main operation can be found always takes the main operation's
            ' cash desk, whatever value was chosen.
            If Double.TryParse(productOperation.MainProductOperationId, maindoubleoperationvalue) AndAlso MyGSale.FindSOperation(maindoubleoperationvalue, saleOperationCashDeskTemp) Then
                ' main product operation id saved, this product operation is not main product operation but link ticket, nothing could be modify
                operation.CashDeskCode = saleOperationCashDeskTemp.CashDeskCode

            ElseIf TypeOf (attribute.Value) Is ListItemView AndAlso attribute.Value IsNot Nothing AndAlso DirectCast(attribute.Value, ListItemView).Id IsNot Nothing AndAlso DirectCast(attribute.Value, ListItemView).Id <> String.Empty Then
                ' Only the code part of the id is stored; the company part is dropped.
                operation.CashDeskCode.Value = GGBasic.GetCodeFromId(DirectCast(attribute.Value, ListItemView).Id).Value
            Else
                Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
            End If

        Else
            ' Any other attribute id is refused.
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        End If

        ' Update SaleOperation
        If Not operation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then Return New ValidationView(False, HelperModule.GetExceptionString)

        Return New ValidationView(True)

    End Function

#End Region

    ''' <summary>
    ''' Prepares the edition of the product attributes of the product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation of which attributes will be modified</param>
    ''' <param name="mode">Edition mode of the attribute</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function StartProductAttributesEdition(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal mode As AttributeEditionModeEnum) As ValidationView

        ' Editing of the sale more infos is started before the marker is added. If starting
        ' fails, the operation is left unchanged.
        If Not MyGSale.StartEditingSSaleMoreInfos Then Return New ValidationView(False, HelperModule.GetExceptionString)
        If mode = AttributeEditionModeEnum.ProductAttributeModification AndAlso productOperation IsNot Nothing Then

            ' Add parameter in product operation
            If productOperation.SourceParameterIds Is Nothing Then
                ' The marker "ProductAttributesModification" is appended to the source
                ' parameters. ReDim Preserve grows the array by one, so 2 entries become 3 and
                ' the marker goes to index 2.
                productOperation.SourceParameterIds = {"ProductAttributesModification"}
            Else
                ReDim Preserve productOperation.SourceParameterIds(productOperation.SourceParameterIds.GetLength(0))
                productOperation.SourceParameterIds(productOperation.SourceParameterIds.GetLength(0) - 1) = "ProductAttributesModification"
            End If
        End If

        Return New ValidationView(True)

    End Function

    ''' <summary>
    ''' Finishes the edition of the product attributes of the product operation
    ''' </summary>
    ''' <param name="login">Login of the current cashier</param>
    ''' <param name="shift">Current shift</param>
    ''' <param name="transaction">Current transaction</param>
    ''' <param name="productOperation">Product operation of which attributes have been modified</param>
    ''' <param name="mode">Edition mode of the attribute</param>
    ''' <returns>Validation status and message</returns>
    Public Overrides Function StopProductAttributesEdition(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal mode As AttributeEditionModeEnum) As ValidationView

        If Not MyGSale.StopEditingSSaleMoreInfos Then Return New ValidationView(False, HelperModule.GetExceptionString)
        If mode = AttributeEditionModeEnum.ProductAttributeModification AndAlso productOperation IsNot Nothing AndAlso productOperation.SourceParameterIds IsNot Nothing AndAlso productOperation.SourceParameterIds.GetLength(0) > 0 Then

            For Each val As String In productOperation.SourceParameterIds
                If val = "ProductAttributesModification" Then
                    productOperation.SourceParameterIds = Array.FindAll(productOperation.SourceParameterIds, Function(p) p <> val)
                    Exit For
                End If
            Next

        End If

        Return New ValidationView(True)

    End Function

End Class
