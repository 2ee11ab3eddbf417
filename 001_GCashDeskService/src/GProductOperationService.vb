' Serves a cash desk as a single shared instance that guides a product sale through nested
' choices: price category, then product category, validity category, consumer category and finally
' the product. It also prices the product, computes its validity end date, builds its printed
' report and supplies quantity and start-date input filters. InitPriceCategories and InitProducts
' seed the state first; InitProducts only records which ticket ids are allowed. The per-level
' lists are then built lazily on first request and cached in dictionaries keyed by the parent ids
' concatenated (price, price+product, price+product+validity). Each Init... fills an "available"
' dictionary and a "preferred" one, and the Validate... methods just test membership in those
' caches. A preferred choice comes from the current preference's product if it fits, otherwise
' from the price category's preferred product, otherwise from the first available entry.
Imports GData.GDeclaration
Imports GBasic.GGBasic
Imports GSale.GDeclaration
Imports GSDControl

Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.ConfiguratorServices
Imports Skidata.Internationalization
Imports Skidata.Windows.Forms
Imports Skidata.Resources.CashDeskServices

Imports CrystalDecisions.CrystalReports.Engine

Public Class GProductOperationService
    Inherits Skidata.CashDeskServices.ProductOperationService

    ''' <summary>
    ''' Message numbers looked up by FindMessage inside the _cLocalizationDomain domain; each value
    ''' is used as the message number itself, so renumbering a member changes which text is shown,
    ''' not only its name.
    ''' </summary>
    Private Enum LocalizationEnum

        ' Errors.
        ErrorLogin = 0
        ErrorProductOperation = 1
        ErrorPriceCategory = 2
        ErrorProductCategory = 3
        ErrorConsumerCategory = 4
        ErrorValidityCategory = 5
        ErrorProduct = 6
        ' Feedbacks.
        DepositProductNotAllowed = 7
        ProductOperationReportTitle = 8
        CancellationOperationReportTitle = 9
        OrderVoucherProductOperationReportTitle = 10
        OrderVoucherCancellationOperationReport = 11

    End Enum

    ''' <summary>
    ''' Domain number passed with every LocalizationEnum value, so all error and report-title texts
    ''' of this class come from this one domain.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 10

    ''' <summary>
    ''' Returns the localized text for a message of this class; every failing ValidationView built
    ''' here, and every report title, gets its text through this call.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String

        Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))

    End Function

    ''' <summary>
    ''' Maps a product function to a cashier right. It returns False when there is no login, when
    ''' the login's user is not a known cashier, or when the function has no case below.
    ''' ValidityEndDate is let through here without any right and is narrowed by the license check
    ''' in GetProductRight.
    ''' </summary>
    Private Shared Function GetRight(ByVal login As LoginView, ByVal f As ProductFunctionEnum) As Boolean

        If (login Is Nothing) Then

            Return False

        End If

        ' The cashier record is found from the login's user id; rights are then asked of that
        ' record by name.
        Dim cashier As GData.GCashier = GetGCashier(login.UserId)

        If (cashier Is Nothing) Then

            Return False

        End If

        ' Each allowed function is bound to exactly one right name, so adding a function here
        ' needs a matching right in the cashier configuration.
        Select Case f 

            Case ProductFunctionEnum.DepositProduct

                Return cashier.Allow("SSDeposit")

            Case ProductFunctionEnum.PriceCategory

                Return cashier.Allow("SSPriceGroup")

            Case ProductFunctionEnum.ProductQuantity

                Return cashier.Allow("SSLinkTicketQuantity")

            Case ProductFunctionEnum.PriceAmount

                Return cashier.Allow("SSLinkTicketManualPrice")

            Case ProductFunctionEnum.ValidityEndDate

                ' No cashier right is needed for the end date; GetProductRight alone decides it
                ' from the access-control license.
                Return True

            ' Any function not listed, including functions added to the enum later, is refused.
            Case Else

                Return False

        End Select

    End Function

#Region "Share among all ProductOperationDC"

    ''' <summary>
    ''' The constructor is private so MyInstance is the only way to get an instance; all the caches
    ''' below therefore live in that one object and are shared by every caller.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds the instance created on first use; it stays for the life of the process, together with
    ''' every cache it carries.
    ''' </summary>
    Private Shared _myInstance As GProductOperationService

    ''' <summary>
    ''' Creates the instance on the first read and returns the same object on every later read, so
    ''' state set by InitPriceCategories and InitProducts is seen by all later calls.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GProductOperationService
        Get
            If (_myInstance Is Nothing) Then
                _myInstance = New GProductOperationService()
            End If
            Return _myInstance
        End Get
    End Property

    ''' <summary>
    ''' First asks GetRight; a refused right yields a failing view carrying the GetExceptionString
    ''' text. An allowed ValidityEndDate is then checked against the access-control license, and any
    ''' other allowed function passes.
    ''' </summary>
    Public Overrides Function GetProductRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal [function] As ProductFunctionEnum) As ValidationView

        If (GetRight(login, [function])) Then

            ' The end date may be changed when no access control is present, or when the present
            ' one reports the ModifyOrderVoucherEndDate feature; the inner non-null test is always
            ' true once the first test has failed.
            If ([function] = ProductFunctionEnum.ValidityEndDate) Then
                ' Manage when it is possible to modify the validity end date of an order voucher.
                ' Allow modifying the validity end date of the order voucher only if the option
                '	- If the option "MODIFY_ORDER_VOUCHER_ENDDATE" is not present in the license of the Access Control module.
                '	- Active, if it is present in the license of the Access Control module.
                Dim b As Boolean = (GAccessControl.CurrentAccessControl Is Nothing) OrElse
                               (
                                   (Not (GAccessControl.CurrentAccessControl Is Nothing)) AndAlso
                                   (GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported((GAccessControl.AccessControlFeaturesEnum.ModifyOrderVoucherEndDate)))
                               )

                ' A refused end date returns a failing view without a message, unlike the rights
                ' refusal below.
                Return New ValidationView(b)
            End If

            ' Every other function that passed GetRight is accepted without further checks.
            Return New ValidationView(True)

        Else

            ' A refused right uses GetExceptionString for its message rather than a text from this
            ' class's localization domain.
            Return New ValidationView(False, GetExceptionString)

        End If

    End Function

#End Region

#Region "Price Category"

    ' Declaration.
    Private _priceCategories As New Dictionary(Of String, PriceCategoryView)

    ''' <summary>
    ''' Price categories offered to the cashier, keyed by id, as set by the last
    ''' InitPriceCategories; GetPriceCategories and ValidatePriceCategory only look here.
    ''' </summary>
    Private _availablePriceCategories As New Dictionary(Of String, PriceCategoryView)

    ''' <summary>
    ''' Default price category: the first enabled one seen, replaced by the company's own price
    ''' group when that group is available; it stays Nothing if none qualifies.
    ''' </summary>
    Private _preferredPriceCategory As PriceCategoryView

    ''' <summary>
    ''' Rebuilds the price-category state from the given groups. For groups A (disabled), B
    ''' (enabled) and C (enabled), the preferred one is first B; if the login's company names C it
    ''' becomes C, and if it names A it becomes A, because the company override does not test
    ''' Enabled.
    ''' </summary>
    Friend Sub InitPriceCategories(ByVal login As LoginView, ByVal priceCategories As GData.GCollectionGPriceGroup)

        ' Clearing the lookup cache as well forces labels and Enabled flags to be read again from
        ' the data layer on this rebuild.
        _priceCategories.Clear()
        _availablePriceCategories.Clear()
        _preferredPriceCategory = Nothing

        Dim object_ As PriceCategoryView = Nothing

        ' With Nothing or an empty collection all three fields stay empty, so GetPriceCategories
        ' returns Nothing and the preferred category is Nothing.
        If (Not (priceCategories Is Nothing)) AndAlso
           (priceCategories.Count > 0) Then

            Dim priceGroup As GData.GPriceGroup

            For Each priceGroup In priceCategories

                ' The id is built from the group's company code and code; a group that
                ' GetPriceCategory cannot resolve returns Nothing and is skipped.
                object_ = GetPriceCategory(login, FormatId(priceGroup.CompanyCode, priceGroup.Code))

                If (Not (object_ Is Nothing)) Then

                    ' The indexer is used rather than Add, so a group listed twice just overwrites
                    ' its entry instead of throwing.
                    _availablePriceCategories(object_.Id) = object_

                    ' Only the first enabled group in collection order becomes the preferred one;
                    ' later enabled groups do not replace it.
                    If (_preferredPriceCategory Is Nothing) AndAlso
                       (object_.Enabled) Then
                        ' Init the preferred price category.
                        _preferredPriceCategory = object_
                    End If

                End If

            Next

            ' Check if the preferred price category should be changed.
            If Not (login Is Nothing) Then

                ' The company of the login supplies its own default price group, which takes
                ' priority over the first-enabled rule.
                Dim company As GData.GCompany = GetGCompany(login.CompanyId)
                If (Not (company Is Nothing)) Then

                    ' The company's default is identified by the same company-code-plus-code id
                    ' format used for the available entries, so the two can be compared.
                    Dim preferredPriceCategoryId As String = _
                        FormatId(company.PriceGroup_CompanyCode, company.PriceGroup_Code)
                    ' The company default is applied only if it is among the available categories;
                    ' otherwise the first-enabled choice stays.
                    If (_availablePriceCategories.ContainsKey(preferredPriceCategoryId)) Then

                        ' This assignment can pick a category whose Enabled flag is False;
                        ' ValidatePriceCategory would later refuse that same category.
                        _preferredPriceCategory = _availablePriceCategories(preferredPriceCategoryId)

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns a fresh array of the available price categories in the dictionary's enumeration
    ''' order. It never loads anything itself: until InitPriceCategories has filled the list, or
    ''' when no login is given, it returns Nothing.
    ''' </summary>
    Public Overrides Function GetPriceCategories(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As PriceCategoryView()

        If (login Is Nothing) Then

            Return Nothing

        End If

        ' if the price categories have already been taken reuse them
        ' else find them in the input DB
        If (Not (_availablePriceCategories Is Nothing)) AndAlso
           (_availablePriceCategories.Values.Count > 0) Then

            ' The VB bound is the last index, so Count - 1 gives exactly Count slots; three
            ' categories give New PriceCategoryView(2) {}, an array of three.
            Dim views As PriceCategoryView() = New PriceCategoryView(_availablePriceCategories.Values.Count - 1) {}

            ' Copying into a new array gives the caller a snapshot; changing the array does not
            ' change the cached dictionary.
            _availablePriceCategories.Values.CopyTo(views, 0)

            ' The array holds the same view objects as the cache, so changing a view's properties
            ' does change what later calls see.
            Return views
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Picks the price category from the current preference when that id resolves to a price group
    ''' and is among the available ones; otherwise it returns the default chosen by
    ''' InitPriceCategories. Neither path checks Enabled.
    ''' </summary>
    Public Overrides Function GetPreferredPriceCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As PriceCategoryView

        ' Take preflist priceGroup if exists
        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        ' All three conditions must hold; a preference naming a group that is not in the available
        ' list falls back to the stored default.
        If (Not (pref Is Nothing)) AndAlso
           (Not (GData.GDataProxy.GetPriceGroup(pref.PriceCategoryId) Is Nothing)) AndAlso
           (_availablePriceCategories.ContainsKey(pref.PriceCategoryId)) Then

            ' The entry comes from the available dictionary, so the same view object as in
            ' GetPriceCategories is returned.
            Return CType(_availablePriceCategories(pref.PriceCategoryId), PriceCategoryView)

        End If

        ' This is Nothing when InitPriceCategories found no enabled group and no matching company
        ' default.
        Return _preferredPriceCategory

    End Function

    ''' <summary>
    ''' Resolves a price-category view by id and caches it on first success. Enabled is Sale and not
    ''' Loyalty: Sale True with Loyalty False gives True, and any Loyalty group gives False. Failed
    ''' lookups are not cached, so a later call tries the data layer again.
    ''' </summary>
    Public Overrides Function GetPriceCategory(ByVal login As LoginView, ByVal priceCategoryId As String) As PriceCategoryView

        ' An empty or Nothing id returns Nothing at once, without a data-layer lookup.
        If (String.IsNullOrEmpty(priceCategoryId)) Then

            Return Nothing

        End If

        If Not (_priceCategories.ContainsKey(priceCategoryId)) Then
            ' not present in dico : find it in GDD and add it to the dico

            Dim gpricecategory As GData.GPriceGroup = GetGPriceGroup(priceCategoryId)

            ' An id with no matching price group returns Nothing and leaves the cache unchanged.
            If (gpricecategory Is Nothing) Then

                Return Nothing

            End If

            ' The label comes from MyGData.GetLabel; the Enabled flag is fixed when the view is
            ' first created and only refreshes after the cache is cleared by InitPriceCategories.
            _priceCategories(priceCategoryId) = New PriceCategoryView(priceCategoryId, _
                                                                      MyGData.GetLabel(gpricecategory), _
                                                                      CBool((gpricecategory.Sale.Value) And _
                                                                            (Not (gpricecategory.Loyalty.Value))))

        End If

        ' The same view instance is returned on every call for a given id until the cache is
        ' cleared.
        Return _priceCategories(priceCategoryId)

    End Function

    ''' <summary>
    ''' Fails with ErrorLogin without a login. Otherwise it succeeds only when the category is
    ''' non-Nothing, present in the available list and enabled there; every other case gives
    ''' ErrorPriceCategory.
    ''' </summary>
    Public Overrides Function ValidatePriceCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal priceCategory As PriceCategoryView) As ValidationView

        If (login Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))

        End If

        ' Enabled is read from the stored entry found by the given view's Id, so the flag on the
        ' passed object itself is never consulted.
        If (Not (priceCategory Is Nothing)) AndAlso
           (_availablePriceCategories.ContainsKey(priceCategory.Id)) AndAlso
           (_availablePriceCategories(priceCategory.Id).Enabled) Then

            Return New ValidationView(True)

        Else

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPriceCategory))

        End If

    End Function

#End Region

#Region "Product"

    ' To limit the products into the list of products.
    Private _limitedProductIds As New List(Of String)

    ' Declaration.
    Private _products As New Dictionary(Of String, ProductView)

    ''' <summary>
    ''' Products offered per price category: outer key is the price category id, inner key the
    ''' product id, which includes the validity unit. The whole nested dictionary is built at once
    ''' by InitProductsForPriceCategory.
    ''' </summary>
    Private _availableProductsByPriceCategory As New Dictionary(Of String, Dictionary(Of String, ProductView))
    ''' <summary>
    ''' Per price-category id, the first product found for it, or Nothing; the other levels derive
    ''' their preferred entries from this product.
    ''' </summary>
    Private _preferredProductByPriceCategory As New Dictionary(Of String, ProductView)

    ''' <summary>
    ''' Lookup cache of product-category views by id, filled by GetProductCategory and cleared by
    ''' InitProducts.
    ''' </summary>
    Private _productCategories As New Dictionary(Of String, ProductCategoryView)

    ''' <summary>
    ''' Product categories per price-category id, holding only categories that at least one
    ''' available product of that price category belongs to.
    ''' </summary>
    Private _availableProductCategoriesByPriceCategory As New Dictionary(Of String, Dictionary(Of String, ProductCategoryView))

    ''' <summary>
    ''' Preferred product category per price-category id; a key holding Nothing means initialization
    ''' ran but found nothing to prefer.
    ''' </summary>
    Private _preferredProductCategoryByPriceCategory As New Dictionary(Of String, ProductCategoryView)

    ''' <summary>
    ''' Lookup cache of validity-category views by id, filled by GetValidityCategoryPrivate;
    ''' InitProducts does not clear it.
    ''' </summary>
    Private _validityCategories As New Dictionary(Of String, ValidityCategoryView)

    ''' <summary>
    ''' Validity categories keyed by PriceCategoryId &amp; ProductCategoryId concatenated with no
    ''' separator, so price "P1" with product category "T2" gives the key "P1T2".
    ''' </summary>
    Private _availableValidityCategoriesByProductCategory As New Dictionary(Of String, Dictionary(Of String, ValidityCategoryView))
    ''' <summary>
    ''' Same key as the dictionary above, with the same categories ordered by sort position;
    ''' GetValidityCategories returns this order.
    ''' </summary>
    Private _sortedAvailableValidityCategoriesByProductCategory As New Dictionary(Of String, SortedDictionary(Of Long, ValidityCategoryView))
    ''' <summary>
    ''' Preferred validity category under the same concatenated price-plus-product-category key.
    ''' </summary>
    Private _preferredValidityCategoryByProductCategory As New Dictionary(Of String, ValidityCategoryView)

    ''' <summary>
    ''' Lookup cache of consumer-category views by id, filled by GetConsumerCategory.
    ''' </summary>
    Private _consumerCategories As New Dictionary(Of String, ConsumerCategoryView)

    ''' <summary>
    ''' Consumer categories keyed by PriceCategoryId &amp; ProductCategoryId &amp;
    ''' ValidityCategoryId concatenated, again with no separator.
    ''' </summary>
    Private _availableConsumerCategoriesByValidityCategory As New Dictionary(Of String, Dictionary(Of String, ConsumerCategoryView))

    ''' <summary>
    ''' Preferred consumer category under the same three-part concatenated key.
    ''' </summary>
    Private _preferredConsumerCategoryByValidityCategory As New Dictionary(Of String, ConsumerCategoryView)

    ''' <summary>
    ''' Records which products may be offered; it builds no views. It clears the product and
    ''' product-category caches, but leaves the validity and consumer caches and their lookup caches
    ''' as they were. Each ticket contributes one id built with its MinUnit, and duplicates are kept
    ''' once.
    ''' </summary>
    Friend Sub InitProducts(ByVal login As LoginView, ByVal products As GData.GCollectionGTicket)

        _products.Clear()
        _limitedProductIds.Clear()

        _availableProductsByPriceCategory.Clear()
        _preferredProductByPriceCategory.Clear()
        _productCategories.Clear()
        _availableProductCategoriesByPriceCategory.Clear()
        _preferredProductCategoryByPriceCategory.Clear()

        ' Only set inside the loop; with no products the limited list stays empty, so every later
        ' product list comes out empty.
        Dim pId As String = Nothing

        If ((Not (products Is Nothing)) AndAlso (products.Count > 0)) Then

            Dim product As GData.GTicket

            For Each product In products

                ' The id uses the ticket's MinUnit, so InitProductsForPriceCategory must build its
                ' match id with MinUnit as well, even though it then creates one product per unit.
                pId = FormatId(product.CompanyCode, product.Code, product.MinUnit)
                ' List.Contains scans the whole list, so seeding is quadratic in the number of
                ' tickets; the check keeps each id once.
                If Not (_limitedProductIds.Contains(pId)) Then
                    ' Add the new product.
                    _limitedProductIds.Add(pId)

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds the product list of one price category on demand. Tickets of the price group are kept
    ''' only when their MinUnit id was seeded by InitProducts, and each kept ticket becomes one
    ''' product per unit: a ticket with MinUnit 1 and MaxUnit 3 yields three products whose ids end
    ''' in 1, 2 and 3.
    ''' </summary>
    Private Sub InitProductsForPriceCategory(ByVal login As LoginView, ByVal productOperation As ProductOperationView)

        ' Any missing input empties the product caches of every price category, not only one, and
        ' stores nothing new.
        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            _products.Clear()
            _availableProductsByPriceCategory.Clear()
            _preferredProductByPriceCategory.Clear()
            Exit Sub

        End If

        ' With an unknown price group nothing at all is stored, so every later caller that tests
        ' ContainsKey triggers this method again.
        Dim priceGroup As GData.GPriceGroup
        priceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

        If Not (priceGroup Is Nothing) Then

            ' Setting the key to Nothing first makes ContainsKey true afterwards, which
            ' GetPreferredProduct uses to decide whether initialization already ran.
            _preferredProductByPriceCategory(productOperation.PriceCategoryId) = Nothing

            Dim availableProducts As New Dictionary(Of String, ProductView)
            Dim sortedAvailableProducts As New SortedDictionary(Of String, ProductView)

            Dim tickets As New GData.GCollectionGTicket
            ' When FindProducts fails, the loop is skipped but an empty dictionary is still stored
            ' below.
            If (priceGroup.FindProducts(tickets)) Then

                Dim ticket As GData.GTicket

                For Each ticket In tickets
                    ' The match id uses MinUnit because that is how InitProducts seeded the
                    ' limited list.
                    If (_limitedProductIds.Contains(FormatId(ticket.CompanyCode, ticket.Code, ticket.MinUnit))) Then
                        Dim unit As Short
                        ' The bounds are inclusive; a ticket whose MinUnit is above its MaxUnit
                        ' produces no product.
                        For unit = ticket.MinUnit To ticket.MaxUnit

                            ' Each unit gets its own id and therefore its own ProductView, with
                            ' its own validity category id derived from the unit.
                            Dim product As ProductView = GetProduct(login, FormatId(ticket.CompanyCode,
                                                                                    ticket.Code,
                                                                                    CType(unit, Short)))
                            ' A product that cannot be resolved leaves the method before the list
                            ' is stored, so nothing is stored for this price category and its
                            ' preferred product stays Nothing.
                            If (product Is Nothing) Then
                                Exit Sub
                            End If

                            ' Indexed assignment, so a ticket listed twice overwrites its earlier
                            ' products instead of throwing.
                            availableProducts(product.Id) = product

                        Next
                    End If
                Next

            End If

            ' Stored even when empty so that ContainsKey is true and later callers do not rebuild
            ' it.
            _availableProductsByPriceCategory(productOperation.PriceCategoryId) = availableProducts

            ' With an empty list the preferred product keeps the Nothing set earlier.
            If (availableProducts.Count > 0) Then

                ' Takes whichever product the dictionary enumerates first, then stops.
                For Each p As String In availableProducts.Keys
                    _preferredProductByPriceCategory(productOperation.PriceCategoryId) = availableProducts(p)
                    Exit For
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the available product categories of the operation's price category as a new array,
    ''' initializing them on first request. It returns Nothing without a login, an operation or a
    ''' price-category id, and also when the list is empty or could not be built.
    ''' </summary>
    Public Overrides Function GetProductCategories(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ProductCategoryView()

        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return Nothing

        End If


        ' Initialization runs only while no entry exists; if it could not store one, each call
        ' tries again.
        If Not (_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductCategoriesForPriceGroup(login, shift, transaction, productOperation)

        End If

        ' Here productCategories should have already been found
        ' so just reuse them.
        If ((_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
            (Not (_availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId) Is Nothing)) AndAlso
            (_availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).Values.Count > 0)) Then

            ' Count - 1 is the upper bound, giving an array with exactly Count slots.
            Dim views As ProductCategoryView() = New ProductCategoryView(_availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).Values.Count - 1) {}

            ' The caller gets a snapshot array that holds the cached view objects.
            _availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).Values.CopyTo(views, 0)

            Return views

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Picks the product category in this order: the category of the preference's product if that
    ''' category is available for this price category; else the stored preferred category; else
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetPreferredProductCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ProductCategoryView

        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return Nothing

        End If

        ' Either missing entry triggers initialization; a successful initialization creates both
        ' keys, since it stores the preferred key before filling the list.
        If Not (_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) OrElse
           (Not (_preferredProductCategoryByPriceCategory.ContainsKey(productOperation.PriceCategoryId))) Then

            InitProductCategoriesForPriceGroup(login, shift, transaction, productOperation)

        End If

        ' If at Prod order screen look in preference if the product exists
        ' Use its preferred category

        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        If (Not (pref Is Nothing)) AndAlso
           (_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            ' Only categories already judged available for this price category can be returned
            ' through the preference path.
            Dim productCategories As Dictionary(Of String, ProductCategoryView) = _availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId)

            If (Not (productCategories Is Nothing)) AndAlso
               (Not (String.IsNullOrEmpty(pref.ProductId))) Then

                ' The preference's product is resolved through
                ' ProductOperationServiceManager.MyInstance rather than through the cache of this
                ' class directly.
                Dim product As ProductView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProduct(login, pref.ProductId)
                If Not (product Is Nothing) Then

                    ' A preference product whose category is not available here falls through to
                    ' the stored preferred category.
                    If (productCategories.ContainsKey(product.ProductCategoryId)) Then
                        Return CType(productCategories(product.ProductCategoryId), ProductCategoryView)
                    End If

                End If

            End If

        End If

        ' The stored value can itself be Nothing when no category qualified during initialization.
        If (_preferredProductCategoryByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            Return CType(_preferredProductCategoryByPriceCategory(productOperation.PriceCategoryId), ProductCategoryView)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves a product-category view by id and caches it, with the label from the data layer's
    ''' product type. Empty ids and unknown types return Nothing and are not cached.
    ''' </summary>
    Public Overrides Function GetProductCategory(ByVal login As LoginView, ByVal productCategoryId As String) As ProductCategoryView

        If (String.IsNullOrEmpty(productCategoryId)) Then

            Return Nothing

        End If

        If Not (_productCategories.ContainsKey(productCategoryId)) Then
            ' not present in dico : find it in GDD and add it to the dico

            Dim gproductType As GData.GProductType = GetGProductType(productCategoryId)

            ' An unknown product type leaves the cache unchanged, so a later call looks it up
            ' again.
            If (gproductType Is Nothing) Then

                Return Nothing

            End If

            _productCategories(productCategoryId) = New ProductCategoryView(productCategoryId, _
                                                                     MyGData.GetLabel(gproductType))

        End If

        ' The same view instance is returned until InitProducts clears the cache.
        Return _productCategories(productCategoryId)

    End Function

    ''' <summary>
    ''' Builds the product-category list of one price category. It makes sure the product list
    ''' exists, keeps each product type of the price group that at least one available product
    ''' belongs to, then prefers the category of the price category's preferred product, or else the
    ''' first one kept.
    ''' </summary>
    Private Sub InitProductCategoriesForPriceGroup(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView)

        If Not (productOperation Is Nothing) Then

            ' The product list must exist first, because the filter below and the preferred
            ' product both read it.
            If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

                InitProductsForPriceCategory(login, productOperation)

            End If

            ' With an unknown price group nothing is stored and the preferred key is not created,
            ' so every request calls this again.
            Dim gPriceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

            If Not (gPriceGroup Is Nothing) Then

                ' The key is created with Nothing first so GetPreferredProductCategory sees
                ' initialization as done even if nothing is preferred.
                _preferredProductCategoryByPriceCategory(productOperation.PriceCategoryId) = Nothing

                Dim gProductTypes As New GData.GCollectionGProductType

                ' When FindProductTypes fails, no list is stored and the preferred value stays
                ' Nothing.
                If (gPriceGroup.FindProductTypes(gProductTypes)) Then

                    Dim availableProductCategories As New Dictionary(Of String, ProductCategoryView)
                    Dim gProductType As GData.GProductType
                    For Each gProductType In gProductTypes

                        ' A product type passes only if some available product of this price
                        ' category has exactly this company-code-plus-code id as its category.
                        If (ValidateProductCategoryId(login, productOperation, FormatId(gProductType.CompanyCode, gProductType.Code))) Then

                            Dim productCategory As ProductCategoryView = GetProductCategory(login,
                                                                                            FormatId(gProductType.CompanyCode,
                                                                                                     gProductType.Code))
                            ' Indexed assignment, so a type listed twice keeps a single entry.
                            availableProductCategories(productCategory.Id) = productCategory

                        End If

                    Next

                    ' Stored even when empty, so ContainsKey stops repeated initialization.
                    _availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId) = availableProductCategories

                    ' Check the preferred product.
                    Dim preferredProduct As ProductView = Nothing
                    If (_preferredProductByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

                        preferredProduct = CType(_preferredProductByPriceCategory(productOperation.PriceCategoryId), ProductView)

                    End If

                    ' The preferred product's category is used only when it is among the
                    ' categories just kept.
                    If Not (preferredProduct Is Nothing) AndAlso
                       (Not (String.IsNullOrEmpty(preferredProduct.ProductCategoryId))) AndAlso
                       (_availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).ContainsKey(preferredProduct.ProductCategoryId)) Then

                        ' Set the preferred product category.
                        _preferredProductCategoryByPriceCategory(productOperation.PriceCategoryId) = _availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).Item(preferredProduct.ProductCategoryId)

                    Else

                        ' Otherwise the first category the dictionary enumerates is preferred; an
                        ' empty list leaves Nothing.
                        If (availableProductCategories.Count > 0) Then

                            For Each p As String In availableProductCategories.Keys
                                _preferredProductCategoryByPriceCategory(productOperation.PriceCategoryId) = availableProductCategories(p)
                                Exit For
                            Next

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Tells whether any available product of the operation's price category has the given
    ''' product-category id. It builds the product list if needed and scans it linearly. Products
    ''' with categories X and Y make a query for Y return True on the second product; a query for Z
    ''' returns False.
    ''' </summary>
    Private Function ValidateProductCategoryId(ByVal login As LoginView, ByVal productOperation As ProductOperationView, ByVal productCategoryId As String) As Boolean

        ' A missing operation or an empty category id is False without touching any cache.
        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productCategoryId))) Then

            Return False

        End If

        ' Lazy build of the product list; if the build stores nothing, the scan below is skipped
        ' and the result is False.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductsForPriceCategory(login, productOperation)

        End If

        If ((Not (_availableProductsByPriceCategory Is Nothing)) AndAlso
            (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
            (Not (_availableProductsByPriceCategory(productOperation.PriceCategoryId).Values Is Nothing))) Then

            Dim product As ProductView

            ' The scan stops at the first matching product, so the result does not depend on how
            ' many products share the category.
            For Each product In _availableProductsByPriceCategory(productOperation.PriceCategoryId).Values

                If (product.ProductCategoryId = productCategoryId) Then
                    Return True
                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Checks in order: login (ErrorLogin), operation with a price-category id
    ''' (ErrorProductOperation), then membership of the category's Id in the available list
    ''' (ErrorProductCategory).
    ''' </summary>
    Public Overrides Function ValidateProductCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal productCategory As ProductCategoryView) As ValidationView

        If (login Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))

        End If

        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        End If

        ' The list is built on first use, so validation works even if GetProductCategories was
        ' never called.
        If Not (_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductCategoriesForPriceGroup(login, shift, transaction, productOperation)

        End If

        ' Only the Id of the given view is compared; its label and other properties are not
        ' checked.
        If (Not (productCategory Is Nothing)) AndAlso
           (_availableProductCategoriesByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
           (_availableProductCategoriesByPriceCategory(productOperation.PriceCategoryId).ContainsKey(productCategory.Id)) Then

            Return New ValidationView(True)

        Else

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductCategory))

        End If

    End Function

    ''' <summary>
    ''' Builds the validity categories for the operation's price and product category under the
    ''' concatenated key. Each unit of the product category yields validity usages, and each usage
    ''' gives an id of unit company code, unit code and usage. An id is kept only when an available
    ''' product has the same product category and validity id. Kept ids are then ordered, first by
    ''' sort order, then by label.
    ''' </summary>
    Private Sub InitValidityCategoriesForProductCategory(ByVal login As LoginView, ByVal productOperation As ProductOperationView)

        If Not (productOperation Is Nothing) Then

            If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

                InitProductsForPriceCategory(login, productOperation)

            End If

            Dim gPriceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

            If (Not (gPriceGroup Is Nothing)) Then

                ' The preferred key is created with Nothing before anything else, so a later
                ' request knows initialization ran.
                _preferredValidityCategoryByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) = Nothing

                Dim gUnits As New GData.GCollectionGUnit

                ' The product-category id is split into company code and code; if FindUnits fails
                ' nothing is stored and the preferred value stays Nothing.
                If (gPriceGroup.FindUnits(GetCompanyCodeFromId(productOperation.ProductCategoryId), GetCodeFromId(productOperation.ProductCategoryId), gUnits)) Then

                    Dim availableValidityCategories As New Dictionary(Of String, ValidityCategoryView)
                    Dim sortOrderedAvailableValidityCategories As New SortedDictionary(Of Long, ValidityCategoryView)
                    Dim labelOrderedAvailableValidityCategories As New SortedDictionary(Of String, ValidityCategoryView)
                    ' Starts at 1, so unsorted categories get positions from 2 upward when no
                    ' category has a sort order. With sort orders 3 and 5 plus unsorted "Day" and
                    ' "Week", the keys become 3, 5, 6 for Day and 7 for Week.
                    Dim maxElementSortOrderCount As Long = 1

                    Dim gUnit As GData.GUnit

                    For Each gUnit In gUnits

                        ' A fresh collection per unit, so usages of one unit never carry over into
                        ' the next.
                        Dim refUsages As New GBasic.GCollectionInteger
                        ' Units with no usages, or whose lookup fails, contribute nothing.
                        If (gPriceGroup.FindValidities(GetCompanyCodeFromId(productOperation.ProductCategoryId), GetCodeFromId(productOperation.ProductCategoryId), gUnit.CompanyCode, gUnit.Code, refUsages)) AndAlso
                           (refUsages.Count > 0) Then

                            Dim refUsage As Short
                            ' Each usage number becomes the third part of the validity id, so one
                            ' unit can give several validity categories.
                            For Each refUsage In refUsages

                                ' Keeps only validity categories that some available product
                                ' actually uses with this product category.
                                If (ValidateValidityCategoryId(login, productOperation, FormatId(gUnit.CompanyCode, gUnit.Code, refUsage))) Then
                                    Dim validityCategory As ValidityCategoryView = GetValidityCategoryPrivate(login, FormatId(gUnit.CompanyCode, gUnit.Code, refUsage))
                                    ' Indexed assignment, so an id met twice keeps one entry.
                                    availableValidityCategories(validityCategory.Id) = validityCategory

                                    ' Put validityCategory in the corresponding sorted dictionary.
                                    If (validityCategory.SortOrder = 0) Then
                                        ' Sort order 0 means none is set; such entries are ordered
                                        ' by label, and appending the id keeps two equal labels
                                        ' from overwriting each other.
                                        labelOrderedAvailableValidityCategories(validityCategory.StringRepresentation & validityCategory.Id) = validityCategory
                                    Else
                                        ' Two categories sharing the same non-zero sort order
                                        ' leave only the later one in the sorted list, though both
                                        ' stay in availableValidityCategories.
                                        sortOrderedAvailableValidityCategories(validityCategory.SortOrder) = validityCategory

                                        ' Calculates the number of elements that have sort order set
                                        If (maxElementSortOrderCount < validityCategory.SortOrder) Then
                                            ' Tracks the highest sort order seen, so label-ordered
                                            ' entries can be placed after every sorted one.
                                            maxElementSortOrderCount = validityCategory.SortOrder
                                        End If
                                    End If

                                End If

                            Next
                        End If

                    Next

                    ' Fills the elements that don't have sort order to the one which have.
                    Dim validityCategoryCurrentNumber As Long = maxElementSortOrderCount
                    ' Label-ordered entries are appended in label order, each one past the highest
                    ' sort order.
                    For Each ValCat As ValidityCategoryView In labelOrderedAvailableValidityCategories.Values
                        validityCategoryCurrentNumber += 1
                        sortOrderedAvailableValidityCategories(validityCategoryCurrentNumber) = ValCat
                    Next

                    ' This unsorted dictionary is what the validation and preferred lookups test
                    ' membership against.
                    _availableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) = availableValidityCategories
                    ' This sorted copy is what GetValidityCategories returns, so the display order
                    ' and the membership test come from two separate dictionaries.
                    _sortedAvailableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) = sortOrderedAvailableValidityCategories

                    ' Check the preferred product.
                    Dim preferredProduct As ProductView = Nothing
                    ' The price category's preferred product decides first; it can be a product of
                    ' another product category, in which case its validity id will not be found
                    ' below.
                    If (_preferredProductByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

                        preferredProduct = CType(_preferredProductByPriceCategory(productOperation.PriceCategoryId), ProductView)

                    End If

                    ' The preferred product's validity category is used only when it is among the
                    ' ones kept for this product category.
                    If Not (preferredProduct Is Nothing) AndAlso
                       Not (String.IsNullOrEmpty(preferredProduct.ValidityCategoryId)) AndAlso
                       (_availableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId).ContainsKey(preferredProduct.ValidityCategoryId)) Then

                        ' Set the preferred validity category.
                        _preferredValidityCategoryByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) = _availableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId)(preferredProduct.ValidityCategoryId)

                    Else

                        ' Otherwise the entry with the lowest position key is preferred; with no
                        ' entries the value stays Nothing.
                        If (sortOrderedAvailableValidityCategories.Count > 0) Then
                            ' Return the first element sorted by validity category sort order.

                            For Each elementSortOrder As Long In sortOrderedAvailableValidityCategories.Keys
                                ' Positions are Long keys in a SortedDictionary, so the first key
                                ' enumerated is the smallest.
                                _preferredValidityCategoryByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) = sortOrderedAvailableValidityCategories(elementSortOrder)
                                Exit For
                            Next

                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tells whether an available product of the price category has both the operation's product
    ''' category and the given validity id; both must match on the same product.
    ''' </summary>
    Private Function ValidateValidityCategoryId(ByVal login As LoginView, ByVal productOperation As ProductOperationView, ByVal validityCategoryId As String) As Boolean

        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(validityCategoryId))) Then

            Return False

        End If

        ' Builds the product list if needed; without it the result is False.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductsForPriceCategory(login, productOperation)

        End If

        If ((Not (_availableProductsByPriceCategory Is Nothing)) AndAlso
            (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
            (Not (_availableProductsByPriceCategory(productOperation.PriceCategoryId).Values Is Nothing))) Then

            Dim product As ProductView

            For Each product In _availableProductsByPriceCategory(productOperation.PriceCategoryId).Values

                ' Requiring both ids on one product keeps validity categories that only other
                ' product categories use out of the list.
                If (product.ProductCategoryId = productOperation.ProductCategoryId) AndAlso
                   (product.ValidityCategoryId = validityCategoryId) Then

                    Return True

                End If

            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Resolves a validity-category view by id and caches it. The unit record supplies the label
    ''' and sort order, each computed with the validity-unit part of the id, so ids differing only
    ''' in that part can get different labels and orders. Empty ids and unknown units return Nothing
    ''' uncached.
    ''' </summary>
    Private Function GetValidityCategoryPrivate(ByVal login As LoginView, ByVal validityCategoryId As String) As ValidityCategoryView

        If (String.IsNullOrEmpty(validityCategoryId)) Then

            Return Nothing

        End If

        If Not (_validityCategories.ContainsKey(validityCategoryId)) Then
            ' not present in dico : find it in GDD and add it to the dico

            Dim gUnit As GData.GUnit = GetGUnit(validityCategoryId)

            If (gUnit Is Nothing) Then

                Return Nothing

            End If

            ' The sort order read here is what InitValidityCategoriesForProductCategory uses for
            ' positioning; 0 sends the category to the label-ordered group.
            _validityCategories(validityCategoryId) = New ValidityCategoryView(validityCategoryId,
                                                                               MyGData.GetLabel(gUnit, GetValidityUnitFromId(validityCategoryId)),
                                                                               MyGData.GetSortOrder(gUnit, GetValidityUnitFromId(validityCategoryId)))

        End If

        Return _validityCategories(validityCategoryId)

    End Function

    ''' <summary>
    ''' Returns the validity categories of the operation's price and product category as a new array
    ''' in position order, building them first if needed. It returns Nothing on missing ids or an
    ''' empty or failed build.
    ''' </summary>
    Public Overrides Function GetValidityCategories(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidityCategoryView()

        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ProductCategoryId))) Then

            Return Nothing

        End If

        ' Initialization is keyed on the unsorted dictionary, while the result below reads the
        ' sorted one; both are stored together.
        If Not (_availableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) Then

            InitValidityCategoriesForProductCategory(login, productOperation)

        End If

        If ((_sortedAvailableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) AndAlso
            (Not (_sortedAvailableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId) Is Nothing)) AndAlso
            (_sortedAvailableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId).Values.Count > 0)) Then

            ' Values of a SortedDictionary enumerate in ascending key order, so the array keeps
            ' sort-order entries first and label-ordered ones after.
            Dim views As ValidityCategoryView() = New ValidityCategoryView(_sortedAvailableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId).Values.Count - 1) {}

            _sortedAvailableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId).Values.CopyTo(views, 0)

            Return views

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Get the preferred validity category in the following order :
    ''' 1. If the agent has selected a prior product in the preflist, this will overwrite the settings in the gbd.
    ''' 2. Else take the first element of the list descendently sortedOrdered.
    ''' 
    ''' Except if CustomerCategory is already set, customerCategory is always first found if one element otherwise take the first element of the list.
    ''' 
    ''' *Note* The third priority rule should be to take sortOrder into account when only one price exists for a validityCategory is missing.
    ''' 
    ''' </summary>
    ''' <param name="login">Who logged in.</param>
    ''' <param name="shift">The opened shift.</param>
    ''' <param name="transaction">The current transaction.</param>
    ''' <param name="productOperation">The current product order/s to be processed.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPreferredValidityCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidityCategoryView

        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ProductCategoryId))) Then

            Return Nothing

        End If

        ' Either missing entry triggers initialization; success creates both, since the preferred
        ' key is stored with Nothing first.
        If Not (_availableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) OrElse
           Not (_preferredValidityCategoryByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) Then

            InitValidityCategoriesForProductCategory(login, productOperation)

        End If

        ' If the beginning page is the preflist and the product has been initialized by the price list, overwrite the preferred product cf the price list
        ' Take preflist product if preferenceview.exists and take the option preferredproduct.existe
        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        ' A preference only counts when the validity list for this combination was successfully
        ' built.
        If (Not (pref Is Nothing)) AndAlso
           (_availableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) Then

            Dim validityCategories As Dictionary(Of String, ValidityCategoryView) = _availableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId)

            If (Not (validityCategories Is Nothing)) AndAlso
               (Not (String.IsNullOrEmpty(pref.ProductId))) Then

                ' The product is resolved through ProductOperationServiceManager.MyInstance, the
                ' same way as at the product-category level.
                Dim product As ProductView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProduct(login, pref.ProductId)
                If Not (product Is Nothing) Then

                    ' A preference product with a validity category not available here falls back
                    ' to the stored preferred category.
                    If (validityCategories.ContainsKey(product.ValidityCategoryId)) Then
                        Return CType(validityCategories(product.ValidityCategoryId), ValidityCategoryView)
                    End If

                End If

            End If

        End If

        ' The stored value is either the preferred product's validity category or the
        ' lowest-positioned one, and can be Nothing.
        If (_preferredValidityCategoryByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) Then

            Return CType(_preferredValidityCategoryByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId), ValidityCategoryView)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Same lookup and caching as GetValidityCategoryPrivate, with no check that the category is
    ''' available for any operation.
    ''' </summary>
    Public Overrides Function GetValidityCategory(ByVal login As LoginView, ByVal validityCategoryId As String) As ValidityCategoryView

        Return GetValidityCategoryPrivate(login, validityCategoryId)

    End Function

    ''' <summary>
    ''' Checks in order: login (ErrorLogin), operation (ErrorProductOperation), then membership of
    ''' the category's Id under the price-plus-product-category key (ErrorValidityCategory). Empty
    ''' ids are not refused early; they simply yield a key with no entries.
    ''' </summary>
    Public Overrides Function ValidateValidityCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal validityCategory As ValidityCategoryView) As ValidationView

        If (login Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))

        End If

        If (productOperation Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        End If

        ' The list is built on first use so validation works without a previous
        ' GetValidityCategories call.
        If Not (_availableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) Then

            InitValidityCategoriesForProductCategory(login, productOperation)

        End If

        If (Not (validityCategory Is Nothing)) AndAlso
           (_availableValidityCategoriesByProductCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId)) AndAlso
           (_availableValidityCategoriesByProductCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId).ContainsKey(validityCategory.Id)) Then

            Return New ValidationView(True)

        Else

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorValidityCategory))

        End If

    End Function

    ''' <summary>
    ''' Builds the consumer categories for the operation's price, product and validity category
    ''' under the three-part key. Each customer type of the price group is tried by writing its id
    ''' into the operation and asking ValidateConsumerCategoryId, which needs exactly one matching
    ''' ticket that is an available product. The caller's consumer id is restored only after the
    ''' loop finishes.
    ''' </summary>
    Private Sub InitConsumerCategoriesForValidityCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView)

        If Not (productOperation Is Nothing) Then

            ' The product list must exist because ValidateConsumerCategoryId and the preferred
            ' product read it.
            If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then
                InitProductsForPriceCategory(login, productOperation)
            End If

            Dim gPriceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

            If (Not (gPriceGroup Is Nothing)) Then

                ' The preferred key is created with Nothing first, so later requests see
                ' initialization as done even if nothing is preferred.
                _preferredConsumerCategoryByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId) = Nothing

                Dim gCustomerTypes As New GData.GCollectionGCustomerType

                ' The product and validity ids are split into their parts; the validity unit is
                ' the third part of the validity id. If the lookup fails nothing is stored.
                If (gPriceGroup.FindCustomerTypes(GetCompanyCodeFromId(productOperation.ProductCategoryId), GetCodeFromId(productOperation.ProductCategoryId), GetCompanyCodeFromId(productOperation.ValidityCategoryId), GetCodeFromId(productOperation.ValidityCategoryId), GetValidityUnitFromId(productOperation.ValidityCategoryId), gCustomerTypes)) Then

                    Dim availableConsumerCategories As New Dictionary(Of String, ConsumerCategoryView)

                    ' The caller's current consumer id is saved because the loop below overwrites
                    ' it on the shared operation object.
                    Dim preservedConsumerCategoryId As String = productOperation.ConsumerCategoryId

                    Dim gCustomerType As GData.GCustomerType
                    For Each gCustomerType In gCustomerTypes

                        ' The candidate is written into the operation because
                        ' GetProductsFromCategories, reached through ValidateConsumerCategoryId,
                        ' reads the consumer id from there.
                        productOperation.ConsumerCategoryId = FormatId(gCustomerType.CompanyCode, gCustomerType.Code)
                        ' The candidate passes only when its combination of categories resolves to
                        ' exactly one ticket and that product is available for the price category.
                        If (ValidateConsumerCategoryId(login, shift, transaction, productOperation)) Then

                            Dim consumerCategory As ConsumerCategoryView = GetConsumerCategory(login,
                                                                                               FormatId(gCustomerType.CompanyCode,
                                                                                                        gCustomerType.Code))
                            ' Indexed assignment, so a customer type listed twice keeps one entry.
                            availableConsumerCategories(consumerCategory.Id) = consumerCategory

                        End If

                    Next

                    ' Set the preserved consumer category Id.
                    productOperation.ConsumerCategoryId = preservedConsumerCategoryId

                    ' Add the list of available customer categories.
                    _availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId) = availableConsumerCategories

                    ' Check the preferred product.
                    Dim preferredProduct As ProductView = Nothing
                    ' As at the other levels, the price category's preferred product decides
                    ' first.
                    If (_preferredProductByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

                        preferredProduct = CType(_preferredProductByPriceCategory(productOperation.PriceCategoryId), ProductView)

                    End If

                    ' Its consumer category is used only when it is available for this exact
                    ' combination of price, product and validity category.
                    If Not (preferredProduct Is Nothing) AndAlso
                       (Not (String.IsNullOrEmpty(preferredProduct.ConsumerCategoryId))) AndAlso
                       (_availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId).ContainsKey(preferredProduct.ConsumerCategoryId)) Then
                        ' Set the preferred product categorie Id.
                        _preferredConsumerCategoryByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId) = _availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)(preferredProduct.ConsumerCategoryId)

                    Else

                        ' Otherwise the first consumer category the dictionary enumerates is
                        ' preferred; an empty list leaves Nothing.
                        If (availableConsumerCategories.Count > 0) Then

                            For Each consumerCategoryId As String In availableConsumerCategories.Keys
                                _preferredConsumerCategoryByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId) = availableConsumerCategories(consumerCategoryId)
                                Exit For
                            Next

                        End If

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' True only when the operation's four category ids select exactly one ticket and that product
    ''' id is among the available products of the price category. No tickets gives False; two
    ''' tickets give False; one ticket that is not an available product gives False.
    ''' </summary>
    Private Function ValidateConsumerCategoryId(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As Boolean

        ' An operation without a consumer id is refused before any lookup.
        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.ConsumerCategoryId))) Then

            Return False

        End If

        ' Builds the product list if needed; if nothing can be stored the result is False.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then
            InitProductsForPriceCategory(login, productOperation)
        End If

        ' This test is on the product list, while the matching itself is done by
        ' GetProductsFromCategories against the data layer.
        If ((Not (_availableProductsByPriceCategory Is Nothing)) AndAlso
            (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
            (Not (_availableProductsByPriceCategory(productOperation.PriceCategoryId).Values Is Nothing))) Then

            ' Select product matching the selected ProductCategoryId, ValidityCategoryId and ConsumerCategoryId.
            Dim products As ProductView() = GetProductsFromCategories(login, shift, transaction, productOperation, ProductTypeFilterEnum.AllProductTypes)

            If ((Not (products Is Nothing)) AndAlso
                (products.Length = 1)) Then
                ' The product of this consumer category will be:
                ' - a child, a parent or a single product.
                ' For example, the Child:   GCodeG = CAP_LOC
                '              Parent:      GCodeG = CAP
                '              Single:      GCodeG = CAP_24H
                Return _availableProductsByPriceCategory(productOperation.PriceCategoryId).ContainsKey(products(0).Id)
            Else

                ' Ambiguous or absent matches are both refused; a category combination only counts
                ' when it names one product.
                Return False

            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Returns the consumer categories of the operation's three-part key as a new array, building
    ''' them first if needed. It returns Nothing when any of the three ids is empty or the list is
    ''' empty.
    ''' </summary>
    Public Overrides Function GetConsumerCategories(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ConsumerCategoryView()

        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ProductCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ValidityCategoryId))) Then

            Return Nothing

        End If

        ' Initialization runs while no entry exists; it changes and then restores the operation's
        ' consumer id.
        If Not (_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) Then

            InitConsumerCategoriesForValidityCategory(login, shift, transaction, productOperation)

        End If

        If ((_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) AndAlso
            (Not (_availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId) Is Nothing)) AndAlso
            (_availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId).Values.Count > 0)) Then

            ' Count - 1 is the upper bound, giving an array with exactly Count slots.
            Dim views As ConsumerCategoryView() = New ConsumerCategoryView(_availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId).Values.Count - 1) {}

            _availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId).Values.CopyTo(views, 0)

            Return views
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Get the preferred customer category :
    ''' - If present at login preflist, overwrite the rest.
    ''' - Else one category means take the first one.
    ''' - Else find the prior category (depend.
    ''' </summary>
    ''' <param name="login">Who logged in.</param>
    ''' <param name="shift">The opened shift.</param>
    ''' <param name="transaction">The current transaction.</param>
    ''' <param name="productOperation">The current product order/s to be processed.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPreferredConsumerCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ConsumerCategoryView

        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ProductCategoryId)) OrElse
            (String.IsNullOrEmpty(productOperation.ValidityCategoryId))) Then

            Return Nothing

        End If

        ' Either missing entry triggers initialization; success creates both, since the preferred
        ' key is stored with Nothing first.
        If Not (_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) OrElse
           (Not (_preferredConsumerCategoryByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId))) Then

            InitConsumerCategoriesForValidityCategory(login, shift, transaction, productOperation)

        End If

        ' If the begin page is the preflist, look if a product is present in the preflist and
        ' take the preferredProduct Option from the price Group if it exists of not give the preferredProduct of the price List group
        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        If (Not (pref Is Nothing)) AndAlso
           (_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) Then

            Dim consumerCategories As Dictionary(Of String, ConsumerCategoryView) = _availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)

            If (Not (consumerCategories Is Nothing)) AndAlso
               (Not (String.IsNullOrEmpty(pref.ProductId))) Then

                ' The product is resolved through ProductOperationServiceManager.MyInstance, as at
                ' the other levels.
                Dim product As ProductView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProduct(login, pref.ProductId)
                If Not (product Is Nothing) Then

                    ' A consumer category not available here falls back to the stored preferred
                    ' one.
                    If (consumerCategories.ContainsKey(product.ConsumerCategoryId)) Then
                        Return CType(consumerCategories(product.ConsumerCategoryId), ConsumerCategoryView)
                    End If

                End If

            End If

        End If

        ' The stored value is either the preferred product's consumer category or the first one
        ' enumerated, and can be Nothing.
        If (_preferredConsumerCategoryByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) Then

            Return CType(_preferredConsumerCategoryByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId), ConsumerCategoryView)

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a consumer-category view by id and caches it, with the label from the data layer's
    ''' customer type. Empty ids and unknown types return Nothing uncached.
    ''' </summary>
    Public Overrides Function GetConsumerCategory(ByVal login As LoginView, ByVal consumerCategoryId As String) As ConsumerCategoryView

        If (String.IsNullOrEmpty(consumerCategoryId)) Then

            Return Nothing

        End If

        If Not (_consumerCategories.ContainsKey(consumerCategoryId)) Then
            ' not present in dico : find it in GDD and add it to the dico

            Dim gCustomerType As GData.GCustomerType = GetGCustomerType(consumerCategoryId)

            ' An unknown customer type leaves the cache unchanged, so a later call looks it up
            ' again.
            If (gCustomerType Is Nothing) Then

                Return Nothing

            End If

            _consumerCategories(consumerCategoryId) = New ConsumerCategoryView(consumerCategoryId, _
                                                                              MyGData.GetLabel(gCustomerType))

        End If

        Return _consumerCategories(consumerCategoryId)
    End Function

    ''' <summary>
    ''' Checks in order: login (ErrorLogin), operation (ErrorProductOperation), then membership of
    ''' the category's Id under the three-part key (ErrorConsumerCategory).
    ''' </summary>
    Public Overrides Function ValidateConsumerCategory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal consumerCategory As ConsumerCategoryView) As ValidationView

        If (login Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))

        End If

        If (productOperation Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        End If

        ' Building the list here also temporarily rewrites and then restores the operation's
        ' consumer id.
        If Not (_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) Then

            InitConsumerCategoriesForValidityCategory(login, shift, transaction, productOperation)

        End If

        If (Not (consumerCategory Is Nothing)) AndAlso
           (_availableConsumerCategoriesByValidityCategory.ContainsKey(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId)) AndAlso
           (_availableConsumerCategoriesByValidityCategory(productOperation.PriceCategoryId & productOperation.ProductCategoryId & productOperation.ValidityCategoryId).ContainsKey(consumerCategory.Id)) Then

            Return New ValidationView(True)

        Else

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorConsumerCategory))

        End If


    End Function

    ''' <summary>
    ''' Sets the operation's unit price from its price group, ticket, currency and start date.
    ''' Success sets UnitPrice and returns a passing view. A missing operation, price group or
    ''' ticket returns Nothing. No price found sets NoUnitPrice and also returns Nothing, so callers
    ''' must check the flag rather than the return value.
    ''' </summary>
    Public Overrides Function SetProductUnitPrice(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidationView

        If (productOperation Is Nothing) Then

            Return Nothing

        End If

        Dim priceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)
        If (priceGroup Is Nothing) Then

            Return Nothing

        End If

        ' The ticket is derived from the operation by GetTicketFrom; without it no price can be
        ' looked up.
        Dim ticket As GData.GTicket = GetTicketFrom(productOperation)
        If (ticket Is Nothing) Then
            Return Nothing
        End If

        ' An unknown currency id falls back to the main currency instead of failing.
        Dim currency As GData.GCurrency = GetGCurrency(productOperation.CurrencyId)
        If (currency Is Nothing) Then

            currency = MyGData.MainCurrency

        End If

        ' The time is dropped, and added back as the current time only when the date is today. A
        ' start today with now 14:30 looks up the price valid at 14:30 today; a start tomorrow
        ' looks up midnight.
        Dim validityStartDateOnly As New GBasic.GBDate(productOperation.ValidityStartDate.Date)
        If (validityStartDateOnly.IsToday) Then
            validityStartDateOnly.Value = validityStartDateOnly.Value.Add(DateTime.Now.TimeOfDay)
        End If

        Dim priceValue As New GBasic.GBDouble
        Dim oldPriceValue As New GBasic.GBDouble

        ' AndAlso binds tighter than OrElse, so the linked-ticket price is tried first for ids
        ' that are not parent/child ids, and the plain dated price is tried whenever that fails,
        ' parent/child ids included.
        If Not (IsParentChildId(productOperation.ProductId)) AndAlso
           (priceGroup.FindPriceWithDateWithLinkTicket(ticket,
                                                       GetValidityUnitFromId(productOperation.ProductId),
                                                       currency.Code,
                                                       validityStartDateOnly,
                                                       priceValue,
                                                       oldPriceValue)) OrElse
           (priceGroup.FindPriceWithDate(ticket,
                                         GetValidityUnitFromId(productOperation.ProductId),
                                         currency.Code,
                                         validityStartDateOnly,
                                         priceValue,
                                         False)) Then

            ' In this case a price can be found
            productOperation.UnitPrice = CDec(priceValue.Value)

            ' Only this branch returns a passing view; the price is converted from the data
            ' layer's double to Decimal.
            Return New ValidationView(True)

        Else

            ' There is no unit price
            productOperation.NoUnitPrice = True

        End If


        ' Reached only after NoUnitPrice was set; UnitPrice is left as it was.
        Return Nothing

    End Function

    ''' <summary>
    ''' Computes the validity end date from the ticket's rules in its price group. For validity
    ''' units longer than an hour the operation's start date is cut to midnight first, which changes
    ''' the operation itself. Failures return a failing view with a localized message, or with the
    ''' data layer's last error text when the calculation fails.
    ''' </summary>
    Public Overrides Function SetProductValidityEndDate(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidationView

        If (productOperation Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        End If

        Dim priceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)
        If (priceGroup Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPriceCategory))

        End If

        Dim ticket As GData.GTicket = GetTicketFrom(productOperation)
        If (ticket Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProduct))

        End If

        Dim valEndDate As New GBasic.GBDate

        ' The unit is Period unless GetValidityUnit finds a more precise one, so an unresolved
        ' unit also drops the time of day.
        Dim eValidityUnit As ERefUnit = GetValidityUnit(ticket, priceGroup)

        ' Only hour, minute and second units keep the start time; a Day unit starting at 14:30 is
        ' moved to midnight of that day, an Hour unit keeps 14:30.
        If (eValidityUnit <> ERefUnit.Hour) AndAlso
           (eValidityUnit <> ERefUnit.Minute) AndAlso
           (eValidityUnit <> ERefUnit.Second) Then
            productOperation.ValidityStartDate = productOperation.ValidityStartDate.Date
        End If
        ' The end date is calculated from the possibly truncated start date and the validity unit
        ' taken from the product id.
        If (ticket.CalculateStopValidityDateInPG(priceGroup,
                                                 New GBasic.GBDate(productOperation.ValidityStartDate),
                                                 GetValidityUnitFromId(productOperation.ProductId),
                                                 valEndDate)) Then

            productOperation.ValidityEndDate = valEndDate.Value
            ' A null end date from the calculation marks the product as having no end date, and
            ' ValidityEndDate then holds whatever value the null date carries.
            productOperation.NoValidityEndDate = valEndDate.DateIsNull

        Else

            ' The failure message is whatever the data layer recorded last, not a text from this
            ' class's domain.
            Return New ValidationView(False, MyGData.Error.message.Message)

        End If

        Return New ValidationView(True)


    End Function

    ''' <summary>
    ''' Returns the unit that decides whether validity is counted in time of day. ABSOLUTE tickets
    ''' use their unit record's RefUnit when it counts at least one reference unit. RELATIVE tickets
    ''' use the duration unit of their parameters in this price group. Every other case, and every
    ''' failed lookup, gives Period.
    ''' </summary>
    Private Function GetValidityUnit(ByVal Ticket As GData.GTicket, ByVal PriceGroup As GData.GPriceGroup) As GData.GDeclaration.ERefUnit

        Dim Unit As GData.GDeclaration.ERefUnit = ERefUnit.Period

        If Ticket.ValidityDateType = EValidityDateMode.ABSOLUTE Then
            Dim ValidityUnit = New GData.GUnit
            If MyGData.FindUnit(Ticket.Unit_CompanyCode, Ticket.Unit_Code, ValidityUnit) Then
                ' A unit counting zero reference units keeps Period, so its RefUnit is ignored.
                If (ValidityUnit.NumberOfRefUnit.Value > 0) Then
                    Unit = ValidityUnit.RefUnit
                End If
            End If

        ElseIf Ticket.ValidityDateType = EValidityDateMode.RELATIVE Then
            Dim ParamTicket = New GData.GParamTicket
            ' The parameters are looked up for the ticket at its MinUnit, whichever unit the
            ' product id names.
            If MyGData.FindParamTicket(PriceGroup.CompanyCode, PriceGroup.Code, Ticket.CompanyCode, Ticket.Code, Ticket.MinUnit, ParamTicket) Then
                Unit = ParamTicket.DurationUnit
            End If
        End If

        Return Unit
    End Function

    ''' <summary>
    ''' Product returned :
    ''' - must verify filters from login GCashier and LoginMode right
    ''' - must verify filters from preference is BO price value loaded <> true ( price>0)
    ''' </summary>
    ''' <param name="login">Who logged login.</param>
    ''' <param name="shift">The opened shift.</param>
    ''' <param name="transaction">The current transaction.</param>
    ''' <param name="productOperation">The current product order/s to be processed.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ProductView()

        ' Missing login, operation or price-category id returns Nothing before any cache is
        ' touched.
        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return Nothing

        End If

        ' Lazy build of the product list; if nothing can be stored, the result is Nothing.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then
            InitProductsForPriceCategory(login, productOperation)
        End If

        If (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
           (Not (_availableProductsByPriceCategory(productOperation.PriceCategoryId) Is Nothing) AndAlso
           (_availableProductsByPriceCategory(productOperation.PriceCategoryId).Values.Count > 0)) Then

            ' Count - 1 is the upper bound, giving an array with every available product, one per
            ' unit of each kept ticket.
            Dim views As ProductView() = New ProductView(_availableProductsByPriceCategory(productOperation.PriceCategoryId).Values.Count - 1) {}

            _availableProductsByPriceCategory(productOperation.PriceCategoryId).Values.CopyTo(views, 0)

            Return views
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' At start the prefered product is set up with the first input list.
    ''' If the loginView has a preference (the preflist) then the product preference.ProductId is searched in the list of products view.
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="shift"></param>
    ''' <param name="transaction"></param>
    ''' <param name="productOperation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPreferredProduct(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ProductView

        If ((login Is Nothing) OrElse
            (productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return Nothing

        End If

        ' Either missing entry triggers a rebuild; a successful build creates both, because the
        ' preferred key is stored with Nothing first.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) OrElse
           Not (_preferredProductByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductsForPriceCategory(login, productOperation)

        End If

        ' Take preflist product in the options if preferenceView.exists and take the option preferredProduct.existe
        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        If (Not (pref Is Nothing)) AndAlso
           (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            Dim products As Dictionary(Of String, ProductView) = _availableProductsByPriceCategory(productOperation.PriceCategoryId)

            ' Unlike the category levels, the preference's product id is looked up directly in
            ' this price category's product list; a product that is not available is ignored.
            If (Not (products Is Nothing)) AndAlso
               (Not (String.IsNullOrEmpty(pref.ProductId))) AndAlso
               (products.ContainsKey(pref.ProductId)) Then

                Return CType(products(pref.ProductId), ProductView)

            End If

        End If

        ' The stored value is the first product built for the price category, or Nothing.
        If (_preferredProductByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            Return CType(_preferredProductByPriceCategory(productOperation.PriceCategoryId), ProductView)

        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Builds a product view from its ticket and caches it. The product category comes from the
    ''' ticket's product type, the consumer category from its customer type, and the validity
    ''' category from its unit plus the validity-unit part of the product id. Empty ids and unknown
    ''' tickets return Nothing uncached.
    ''' </summary>
    Public Overrides Function GetProduct(ByVal login As LoginView, ByVal productId As String) As ProductView

        If (String.IsNullOrEmpty(productId)) Then

            Return Nothing

        End If

        If Not (_products.ContainsKey(productId)) Then

            ' The ticket is looked up with no price category, so the view depends only on the
            ' product id.
            Dim ticket As GData.GTicket = GetGTicket(Nothing, productId)

            If (ticket Is Nothing) Then

                Return Nothing

            End If

            Dim product As New ProductView

            product.Id = productId
            ' The label is computed with the validity unit of the id, so each unit of one ticket
            ' gets its own label.
            product.StringRepresentation = MyGData.GetLabel(ticket, GetValidityUnitFromId(productId))
            product.ProductCategoryId = FormatId(ticket.ProductType_CompanyCode, ticket.ProductType_Code)
            ' Reusing the id's validity unit ties each unit to a different validity category: ids
            ' ending in 1 and 2 for the same ticket give two validity category ids that differ
            ' only in that last part.
            product.ValidityCategoryId = FormatId(ticket.Unit_CompanyCode, ticket.Unit_Code, GetValidityUnitFromId(productId))
            product.ConsumerCategoryId = FormatId(ticket.CustomerType_CompanyCode, ticket.CustomerType_Code)


            ' The view is cached for the life of the instance until InitProducts clears the cache.
            _products(productId) = product

        End If

        Return _products(productId)

    End Function

    ''' <summary>
    ''' Returns one product per ticket matching the login's company and the operation's product,
    ''' consumer and validity category ids, or Nothing when none match. Each product id reuses the
    ''' validity unit of the validity-category id, so results line up with the ids GetProduct
    ''' builds.
    ''' </summary>
    Public Overrides Function GetProductsFromCategories(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal typesFilter As ProductTypeFilterEnum) As ProductView()

        If (productOperation Is Nothing) Then

            Return Nothing

        End If

        Dim company As GData.GCompany = Nothing

        If Not (login Is Nothing) Then
            ' The company is taken from the login; its code is the first filter of the ticket
            ' search below.
            company = GetGCompany(login.CompanyId)
        End If

        Dim gTickets As New List(Of GData.GTicket)

        ' Each category id is split into company code and code; the validity id also gives its
        ' unit part.
        If MyGData.FindAllTickets(company.Code, _
                                  GetCompanyCodeFromId(productOperation.ProductCategoryId), _
                                  GetCodeFromId(productOperation.ProductCategoryId), _
                                  GetCompanyCodeFromId(productOperation.ConsumerCategoryId), _
                                  GetCodeFromId(productOperation.ConsumerCategoryId), _
                                  GetCompanyCodeFromId(productOperation.ValidityCategoryId), _
                                  GetCodeFromId(productOperation.ValidityCategoryId), _
                                  GetValidityUnitFromId(productOperation.ValidityCategoryId), _
                                  gTickets) AndAlso _
           (gTickets.Count > 0) Then

            ' The list is sized to the ticket count, one product per ticket.
            Dim products As New List(Of ProductView)(gTickets.Count)

            For Each ticket As GData.GTicket In gTickets
                Dim productId As String = FormatId(ticket.CompanyCode,
                                                   ticket.Code,
                                                   GetValidityUnitFromId(productOperation.ValidityCategoryId))
                ' Products are resolved through GetProduct, so they share the cache used by every
                ' other method.
                products.Add(GetProduct(login, productId))
            Next

            Return products.ToArray()

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Checks in order: login (ErrorLogin), operation with a price-category id
    ''' (ErrorProductOperation), then the product's Id in that price category's available list
    ''' (ErrorProduct).
    ''' </summary>
    Public Overrides Function ValidateProduct(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal product As ProductView) As ValidationView

        If (login Is Nothing) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))

        End If

        If ((productOperation Is Nothing) OrElse
            (String.IsNullOrEmpty(productOperation.PriceCategoryId))) Then

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProductOperation))

        End If

        ' The list is built on first use so validation works without a previous GetProducts call.
        If Not (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) Then

            InitProductsForPriceCategory(login, productOperation)

        End If

        If (Not (product Is Nothing)) AndAlso
           (_availableProductsByPriceCategory.ContainsKey(productOperation.PriceCategoryId)) AndAlso
           (_availableProductsByPriceCategory(productOperation.PriceCategoryId).ContainsKey(product.Id)) Then

            Return New ValidationView(True)

        Else

            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorProduct))

        End If

    End Function

#End Region

#Region "Voucher"

    ''' <summary>
    ''' The last report built; it is kept so it can be closed and disposed when the next report is
    ''' built, so a report returned earlier is closed by the next GetProductReport call.
    ''' </summary>
    Dim _productReport As ViewOperation = Nothing
    ''' <summary>
    ''' Data set bound to the main report; it is replaced on each call.
    ''' </summary>
    Dim _productDataSet As CashDeskDataSet = Nothing
    ''' <summary>
    ''' Data set bound to the ProductAttribute subreport; it is replaced on each call.
    ''' </summary>
    Dim _additionalProductDataSet As CashDeskDataSet = Nothing

    ''' <summary>
    ''' Builds the printable report for one product operation. Previous report objects are disposed,
    ''' new ones are created and bound, the title and header fields are set, the operation's journal
    ''' rows are loaded, and issuing-medium and attribute rows plus the total with linked products
    ''' are added. It returns Nothing when there is no operation or it cannot be resolved.
    ''' </summary>
    Public Overrides Function GetProductReport(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ReportDocument

        If (productOperation Is Nothing) Then

            Return Nothing

        End If

        Dim operation As New GSale.GSOperation
        ' The operation is resolved from the views; the instance created on the line before is
        ' simply replaced.
        operation = GetGSOperationFrom(login, shift, transaction, productOperation)

        If (operation Is Nothing) Then

            Return Nothing

        End If

        ' The previous report is closed and disposed before a new one is created, so only one
        ' report stays open at a time.
        If Not (_productReport Is Nothing) Then

            _productReport.Close()
            _productReport.Dispose()

        End If

        If Not (_productDataSet Is Nothing) Then

            _productDataSet.Dispose()

        End If

        ' The report is bound to a fresh data set before any rows are added; rows filled later
        ' still reach it through the binding.
        _productDataSet = New CashDeskDataSet
        _productReport = New ViewOperation
        _productReport.SetDataSource(_productDataSet)

        If Not (_additionalProductDataSet Is Nothing) Then
            _additionalProductDataSet.Dispose()
        End If

        ' The subreport takes its own data set, which FillSaleAttributeDataSet fills further down.
        _additionalProductDataSet = New CashDeskDataSet
        _productReport.Subreports("ProductAttribute").SetDataSource(_additionalProductDataSet)

        ' Report Title.
        ' Select the right report title.
        Dim title As String = String.Empty
        ' Get the right title.
        Dim caseOrderVoucher As Boolean = (MyGSale.IsVoucherOperation(operation.OperationType))
        ' Four titles exist: cancel or sale, each with an order-voucher variant picked by the
        ' operation type.
        If (MyGSale.IsCancelOperation(operation.OperationType)) Then

            If (caseOrderVoucher = True) Then

                title = FindMessage(LocalizationEnum.OrderVoucherCancellationOperationReport)

            Else

                title = FindMessage(LocalizationEnum.CancellationOperationReportTitle)

            End If

        Else

            If (caseOrderVoucher = True) Then

                title = FindMessage(LocalizationEnum.OrderVoucherProductOperationReportTitle)

            Else

                title = FindMessage(LocalizationEnum.ProductOperationReportTitle)

            End If

        End If
        ' Passed to InitializeReport and later used as the column expression aliased Owner_Id in
        ' the SOperation query.
        Dim columnNameSOperationOwnerId As String = String.Empty
        ' The resource name differs for cancellations; IIf returns an Object, hence the ToString.
        InitializeReport(login,
                         IIf(MyGSale.IsCancelOperation(operation.OperationType), "SkiData.Resources.Actions.Product-Delete", "SkiData.Resources.Objects.Product").ToString(),
                         title,
                         _productReport,
                         _productDataSet,
                         columnNameSOperationOwnerId,
                         True)

        ' Shift information comes from the current cash state in MyGSale rather than from the
        ' shift argument.
        InitializeReportShiftInfo(login,
                                  MyGSale.SCashState,
                                  _productReport)

        Dim company As GData.GCompany = Nothing

        If Not (login Is Nothing) Then
            company = GetGCompany(login.CompanyId)
        End If


        ' Cancel Cash Desk Name.
        If (MyGSale.IsCancelOperation(operation.OperationType)) Then

            ' For cancellations the cash-desk name is looked up with the login's company and the
            ' operation's cash-desk code; when not found the field is blanked.
            Dim cashDesk As New GData.GCashDesk

            If (MyGData.FindCashDesk(New GBasic.GBString(login.CompanyId), operation.CashDeskCode, cashDesk)) Then

                ' The field shows the cash desk's label followed by its code in parentheses.
                CType(_productReport.ReportDefinition.ReportObjects("SaleCashDeskName"), TextObject).Text = MyGData.GetLabel(cashDesk) & " (" & cashDesk.Code.Value & ")"

            Else

                CType(_productReport.ReportDefinition.ReportObjects("SaleCashDeskName"), TextObject).Text = String.Empty

            End If

        End If

        ' Display Name of the B2B customer .
        If (Not (String.IsNullOrEmpty(transaction.B2BCustomerId))) Then

            ' The B2B customer is shown as label and code when found, otherwise as the code part
            ' of its id.
            Dim customer As GData.GContractCustomer = GetGContractCustomer(transaction.B2BCustomerId)

            If (Not (customer Is Nothing)) Then

                CType(_productReport.ReportDefinition.ReportObjects("B2BCustomerName"), TextObject).Text = MyGData.GetLabel(customer) & " (" & customer.Code.Value & ")"

            Else

                CType(_productReport.ReportDefinition.ReportObjects("B2BCustomerName"), TextObject).Text = GetCodeFromId(transaction.B2BCustomerId).Value

            End If

        End If

        ' Display Name of the B2C customer .
        If (Not (String.IsNullOrEmpty(productOperation.B2CCustomerId))) Then

            ' The B2C customer is looked up by the company-code and code parts of its id; when the
            ' lookup fails only the code part is shown.
            Dim client As New GGCLient.GClient

            If (MyGClient.FindClient(GetCompanyCodeFromId(productOperation.B2CCustomerId), GetCodeFromId(productOperation.B2CCustomerId), client)) Then

                If (Not (client Is Nothing)) Then

                    ' If the lookup succeeds the field shows label and code; a lookup that
                    ' succeeds without a client leaves the field as the report defines it.
                    CType(_productReport.ReportDefinition.ReportObjects("B2CCustomerName"), TextObject).Text = MyGData.GetLabel(client) & " (" & client.Code.Value & ")"

                End If

            Else

                CType(_productReport.ReportDefinition.ReportObjects("B2CCustomerName"), TextObject).Text = GetCodeFromId(productOperation.B2CCustomerId).Value

            End If

        End If

        ' Display the price category name.
        Dim priceGroup As GData.GPriceGroup
        ' The price category appears as label and code, as the code part of its id when the group
        ' is unknown, and is left untouched when there is no id.
        priceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

        If Not (priceGroup Is Nothing) Then
            CType(_productReport.ReportDefinition.ReportObjects("PriceCategoryName"), TextObject).Text = MyGData.GetLabel(priceGroup) & " (" & priceGroup.Code.Value & ")"
        ElseIf Not (String.IsNullOrEmpty(productOperation.PriceCategoryId)) Then
            CType(_productReport.ReportDefinition.ReportObjects("PriceCategoryName"), TextObject).Text = GetCodeFromId(productOperation.PriceCategoryId).Value
        End If

        ' To retrieve the column Id name of the SOperation table.
        Dim internalRef As Double
        ' A non-numeric operation id leaves internalRef at 0, so the query below looks for
        ' InternalRef 0.
        Double.TryParse(productOperation.Id, internalRef)
        ' Without the journal's database provider the queries fail: the report goes on without
        ' their rows.
        Dim saleAdapter As System.Data.OleDb.OleDbDataAdapter = Nothing
        Try
            ' The owner column name is made SQL-safe with VBtoSQL and aliased Owner_Id; the
            ' operation id is passed as a parameter.
            saleAdapter = New System.Data.OleDb.OleDbDataAdapter( _
                "SELECT *," & _
                (New GBasic.GBString(columnNameSOperationOwnerId)).VBtoSQL() & " AS Owner_Id FROM [SOperation] WHERE InternalRef=?",
                HelperModule.GetDatabaseConnectionString())
            ' OleDb parameters bind by position to the ?, so the name here only labels the value.
            saleAdapter.SelectCommand.Parameters.AddWithValue("InternalRef", internalRef)

            ' Fill DataTable SOperation for numero dCollection.
            saleAdapter.Fill(_productDataSet, "SOperation")
        Catch ex As Exception
        End Try

        ' New DataTable dNewIssuingMedium.
        Dim newDIssuingMedium As CashDeskDataSet.IssuingMediumRow = _productDataSet.IssuingMedium.NewIssuingMediumRow

        ' One issuing-medium row is added per report, tying the medium to the operation's company,
        ' cash state and reference.
        newDIssuingMedium.CompanyCode = operation.CompanyCode.Value
        newDIssuingMedium.SCashState_InternalRef = operation.SCashState_InternalRef.Value
        newDIssuingMedium.SOperation_InternalRef = operation.InternalRef
        ' Starts empty so the row is valid even when no sale support or medium record exists.
        newDIssuingMedium.MediumLabel = String.Empty

        Dim saleSupport As New GSale.GSSaleSupport

        ' Only sale support number 1 of the operation is looked up for the medium label.
        If (operation.FindSSaleSupport(1, saleSupport)) Then

            Dim support As GData.GSupport = GetGSupport(FormatId(saleSupport.CompanyCode, saleSupport.SupportCode))

            If (Not (support Is Nothing)) Then

                ' The medium label is shown as label followed by code in parentheses.
                newDIssuingMedium.MediumLabel = MyGData.GetLabel(support) & " (" & support.Code.Value & ")"

            End If

        End If

        ' The row is added whether or not a medium label was found.
        _productDataSet.IssuingMedium.AddIssuingMediumRow(newDIssuingMedium)

        ' The second query only runs when the adapter was created; its failures are swallowed in
        ' the same way as the first query's.
        If saleAdapter IsNot Nothing Then
            Try
                saleAdapter.SelectCommand.Parameters.Clear()
                ' Rows of the same company and cash state whose MainInternalRef is this operation
                ' are loaded into the AdditionalProduct table; VBtoSQLEgal supplies the comparison
                ' and its literal.
                saleAdapter.SelectCommand.CommandText = "SELECT * FROM [SOperation] WHERE CompanyCode" & _
                                                     company.Code.VBtoSQLEgal & _
                                                     " AND SCashState_InternalRef" & _
                                                     operation.SCashState_InternalRef.VBtoSQLEgal & _
                                                     " AND MainInternalRef=" & _
                                                     operation.InternalRef.ToString

                ' Get all the other main sale operations of the conforming cash state.
                saleAdapter.Fill(_productDataSet, "AdditionalProduct")
            Catch ex As Exception
            End Try
        End If

        ' Starts from the operation's own amount. For a main operation each linked-ticket
        ' operation adds quantity times ticket price: 50 plus 2×10 plus 1×5 gives 75, and a
        ' cancellation turns the sum into -75.
        Dim amountWithLinkProduct As Decimal = operation.Amount.Value

        If MyGSale.IsMainOperation(operation.OperationType) Then

            Dim gLinkTicketOperations As New List(Of GSale.GSOperation)
            ' Linked-ticket operations are only gathered for main operations; other types report
            ' their own amount alone.
            operation.FindAllSOperationsLinkTicket(gLinkTicketOperations, True)

            For Each gOperation As GSale.GSOperation In gLinkTicketOperations
                amountWithLinkProduct += (gOperation.Quantity * gOperation.TicketPrice.Value)
            Next

            ' Dipslay the cummul with link product to a cancellation.
            If (MyGSale.IsCancelOperation(operation.OperationType)) Then
                amountWithLinkProduct = amountWithLinkProduct * -1
            End If

        End If

        ' Attributes are keyed by their InternalRef, so an attribute returned twice is added to
        ' the subreport only once.
        Dim ssaleMoreInformations As New Dictionary(Of String, GSale.GSSaleMoreInfo)
        Dim sSaleMoreInfos As New List(Of GSale.GSSaleMoreInfo)
        ' All attribute records of the operation are collected first, then de-duplicated below.
        operation.FindAllSSaleMoreInfos(sSaleMoreInfos, False, Nothing, 0)

        For Each sSaleMoreInfo As GSale.GSSaleMoreInfo In sSaleMoreInfos
            If Not (ssaleMoreInformations.ContainsKey(sSaleMoreInfo.InternalRef.ToString())) Then
                ssaleMoreInformations.Add(sSaleMoreInfo.InternalRef.ToString(), sSaleMoreInfo)
                ' Each distinct attribute fills rows of the subreport's data set.
                FillSaleAttributeDataSet(login, sSaleMoreInfo, _additionalProductDataSet)
            End If
        Next

        ' The formula field needs a quoted literal, so the localized colon is converted with
        ' VBtoCR2 and wrapped in double quotes.
        _productReport.Subreports("ProductAttribute").DataDefinition.FormulaFields("FColon").Text = """" & MyGBasic.VBtoCR2(LocalizedText.Colon) & """"

        ' Display validity info.
        Dim validityLabel As TextObject = CType(_productReport.ReportDefinition.ReportObjects("ValidityValue"), TextObject)
        ' The validity field text is built by MakeValidityLabel from the operation.
        validityLabel.Text = MakeValidityLabel(operation)

        ' Set the Label of the type of the issuing medium sale operation.
        HelperModule.ViewOperationLabel(_productReport, operation.OperationType, operation.Deposit.Value)

        ' The report parameter carries the total computed above, including linked products and the
        ' cancellation sign.
        _productReport.SetParameterValue("PAmountWithLinkProduct", amountWithLinkProduct)

        ' The report stays owned by this instance and is disposed by the next call.
        Return _productReport

    End Function
#End Region

#Region "Validity Start Date Preferences"

    ''' <summary>
    ''' Returns the deposit flag, the begin-on-current-date flag and the day-change time. They
    ''' default to no deposit, not current date and the current time; a preference overrides all
    ''' three. When the preference does not already ask for a deposit, a ticket that requires one
    ''' sets the deposit flag.
    ''' </summary>
    Public Overrides Function GetValidityStartDatePreference(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidityStartDatePreferenceView

        Dim depot As Boolean = False
        Dim current As Boolean = False
        Dim dateChange As DateTime = DateTime.Now

        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)
        If (Not (pref Is Nothing)) Then

            depot = pref.Depot
            ' Only the BeginOnCurrentDate start mode sets this flag; every other mode leaves it
            ' False.
            current = (pref.StartDate = BeginningOfTransactionActionEnum.BeginOnCurrentDate)
            dateChange = pref.DayChangeTime

        End If

        ' The ticket is checked only when no deposit is set yet and the operation names both a
        ' price category and a product.
        If (Not depot) AndAlso _
           (Not (productOperation Is Nothing)) AndAlso _
           (Not (String.IsNullOrEmpty(productOperation.PriceCategoryId))) AndAlso _
           (Not (String.IsNullOrEmpty(productOperation.ProductId))) Then
            ' Check if the ticket has a deposit access Control.
            ' Set the depot variable.
            If (GetGTicket(productOperation.PriceCategoryId, productOperation.ProductId)).DepositRequired.Value Then
                ' Any ticket marked DepositRequired forces a deposit, whatever the preference
                ' says.
                depot = True
            End If
        End If

        Return New ValidityStartDatePreferenceView(depot, current, dateChange)

    End Function
#End Region

#Region "Product Operation"

    ''' <summary>
    ''' Loads an existing operation by numeric id and converts it to a view. A Nothing or
    ''' non-integer id, or an id with no stored operation, returns Nothing.
    ''' </summary>
    Public Overrides Function GetProductOperation(ByVal login As LoginView, ByVal productOperationId As String) As ProductOperationView

        If (productOperationId Is Nothing) Then

            Return Nothing

        End If

        Dim id As Integer

        ' The id must parse as an Integer; an id such as "12a" returns Nothing without a lookup.
        If Not (Integer.TryParse(productOperationId, id)) Then

            Return Nothing

        End If

        Dim existingOperation As New GSale.GSOperation

        If Not (MyGSale.FindSOperation(id, existingOperation)) Then

            Return Nothing

        End If

        Return GetProductOperationViewFrom(login, existingOperation)

    End Function

#End Region

#Region "Quantity Threshold"

    ''' <summary>
    ''' Returns the preference's quantity validation value, or 0 when there is no current
    ''' preference.
    ''' </summary>
    Public Overrides Function GetQuantityThreshold(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As Integer

        Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

        If Not (pref Is Nothing) Then

            Return pref.QuantityValidation

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Builds the integer quantity filter: default 1, range 1 to 9999. Parent/child products may
    ''' also take 0. In manager mode a cashier with SAdjSubstractSale (for Add) or
    ''' SAdjSubstractCancel (for Cancel) may enter down to -9999, so a manager adjusting a sale can
    ''' enter -5.
    ''' </summary>
    Public Overrides Function GetQuantityFilter(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As NumericAttributeTypeView
        ' Instantiates a NumericType and creates the filter according to the product.
        Dim quantityFilter As New NumericAttributeTypeView
        ' Integer type, so decimal quantities are not offered.
        quantityFilter.NumericType = NumericAttributeTypeEnum.IntegerType
        quantityFilter.DefaultValue = Decimal.One
        quantityFilter.MaxValue = 9999
        quantityFilter.MinValue = Decimal.One

        If (Not productOperation Is Nothing) AndAlso IsParentChildId(productOperation.ProductId) Then

            ' Parent/child products may be ordered with quantity 0.
            quantityFilter.MinValue = Decimal.Zero

        End If

        ' The cashier stays Nothing without a login, which disables the negative-quantity rights
        ' below.
        Dim cashier As GData.GCashier = Nothing

        If Not (login Is Nothing) Then
            cashier = GetGCashier(login.UserId)
        End If

        ' Negative quantities need both manager mode and the right that matches the operation
        ' type.
        If (login.LoginMode = LoginModeEnum.ManagerMode) Then
            If ( _
                    (productOperation.Type = ProductOperationTypeEnum.Add) AndAlso _
                    (Not (cashier Is Nothing)) AndAlso _
                    (cashier.Allow("SAdjSubstractSale"))
                ) _
                OrElse _
                ( _
                    (productOperation.Type = ProductOperationTypeEnum.Cancel) AndAlso _
                    (Not (cashier Is Nothing)) AndAlso _
                    (cashier.Allow("SAdjSubstractCancel"))
            ) Then
                ' The maximum is unchanged, so the manager range is -9999 to 9999.
                quantityFilter.MinValue = -9999
            End If
        End If
        ' Sets filter name and quantity filter.
        quantityFilter.StringRepresentation = HelperModule.FormatNameForAttributeType(quantityFilter)
        ' The filter's name text is built from its final settings, after every limit has been set.
        Return quantityFilter
    End Function
#End Region

#Region "Validity Start Date Filter"

    ''' <summary>
    ''' Builds the validity start-date input filter. It sets read-only access for cashiers lacking
    ''' the SSValidityDate right, date or date-time entry from the ticket's units, and limits from
    ''' the configured season or no limits for out-of-season rights and manager mode. A default date
    ''' comes from the operation or from the day-change preference, clamped to the limits and
    ''' normalized to the entry type.
    ''' </summary>
    Public Overrides Function GetValidityStartDateFilter(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As DateAttributeTypeView

        Dim cashier As GData.GCashier = Nothing

        If Not (login Is Nothing) Then
            cashier = GetGCashier(login.UserId)
        End If
        ' The ticket decides below whether time of day can be entered; without a ticket entry
        ' stays date only.
        Dim ticket As GData.GTicket = GetTicketFrom(productOperation)

        ' Called when the GCL has beforehand verified the generic input checks 
        '- Validated ActionScenario configuration in TOS, 
        '- Validated Product (CC,PC,TC)
        Dim dateAttributeTypeFilter As New DateAttributeTypeView

        ' Get restriction according to Login right.
        If (Not login.LoginMode = LoginModeEnum.ManagerMode) Then

            ' A missing cashier leaves the field editable; only a known cashier without the
            ' SSValidityDate right makes it read-only, and never in manager mode.
            If Not cashier Is Nothing AndAlso Not cashier.Allow("SSValidityDate") Then

                dateAttributeTypeFilter.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly

            End If

        End If

        ' Date-only entry unless one of the unit checks below finds hours, minutes or seconds.
        dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateType

        If Not ticket Is Nothing Then

            ' A RELATIVE ticket with a duration counted in hours, minutes or seconds lets time of
            ' day be entered.
            If (ticket.ValidityDateType = EValidityDateMode.RELATIVE AndAlso
                (ticket.DurationUnit = ERefUnit.Hour OrElse
                ticket.DurationUnit = ERefUnit.Minute OrElse
                ticket.DurationUnit = ERefUnit.Second)) Then

                dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType

            Else
                Dim unitGTicket As New GData.GUnit

                ' Otherwise the ticket's unit record decides: a reference unit of hour, minute or
                ' second also allows time of day.
                If (MyGData.FindUnit(ticket.Unit_CompanyCode, ticket.Unit_Code, unitGTicket)) Then

                    If (unitGTicket.RefUnit = ERefUnit.Hour OrElse
                        unitGTicket.RefUnit = ERefUnit.Minute OrElse
                        unitGTicket.RefUnit = ERefUnit.Second) Then

                        dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType

                    End If

                End If
            End If

        End If

        ' Add restriction date.
        dateAttributeTypeFilter.MinValue = MyGData.GDConfig.StartDate.Value

        ' GCD can not be null.
        dateAttributeTypeFilter.MaxValue = MyGData.GDConfig.EndDate.Value

        ' If the advanced mode read enabled, no restriction on the onput date other than restrictions in the database.

        If (Not cashier Is Nothing AndAlso
            cashier.Allow("SSValidityDateOutOfSeason")) _
            OrElse
            (
                login.LoginMode = LoginModeEnum.ManagerMode
            ) Then

            ' The out-of-season right or manager mode removes the season limits, so any
            ' representable date is accepted.
            dateAttributeTypeFilter.MinValue = DateTime.MinValue
            dateAttributeTypeFilter.MaxValue = DateTime.MaxValue

        End If

        ' The default keeps the operation's time only for date-time entry; date-only entry takes
        ' midnight of the operation's date.
        Dim validityDateTime As DateTime = CDate(IIf(dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType, productOperation.ValidityStartDate, productOperation.ValidityStartDate.Date))

        Dim lastOperation As New GSale.GSOperation

        ' The preference rules only apply when the last recorded operation is the beginning of a
        ' transaction.
        If (MyGSale.FindLastOperation(lastOperation)) AndAlso _
           (lastOperation.OperationType = GSale.GDeclaration.EOperation.BeginTrans) Then

            Dim pref As PreferenceView = HelperModule.GetCurrentPreference(login)

            Dim now As DateTime = DateTime.Now

            If (Not (pref Is Nothing)) Then
                ' This start mode keeps the operation's own date as the default.
                If (pref.StartDate = BeginningOfTransactionActionEnum.BeginOnCurrentDayOfBeginningTransaction) Then

                    ' The default stays exactly what it was before the preference was read.
                    validityDateTime = CDate(IIf(dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType, productOperation.ValidityStartDate, productOperation.ValidityStartDate.Date))

                Else

                    ' If a day change is defined, take into account to take into account the set up date.
                    If (pref.DayChangePreference = DayChangePreferenceEnum.BeginNextDayAfter) AndAlso
                       (DateTime.Now.TimeOfDay > pref.DayChangeTime.TimeOfDay) Then

                        ' With BeginNextDayAfter and a change time of 18:00, a call at 19:00
                        ' defaults to tomorrow at midnight.
                        validityDateTime = now.Date.AddDays(1)

                    ElseIf (pref.DayChangePreference = DayChangePreferenceEnum.BeginCurrentDayAfter) AndAlso
                           (DateTime.Now.TimeOfDay < pref.DayChangeTime.TimeOfDay) Then

                        ' With BeginCurrentDayAfter and a change time of 06:00, a call at 04:00
                        ' defaults to yesterday at midnight.
                        validityDateTime = now.Date.AddDays(-1)

                    ElseIf (pref.StartDate = BeginningOfTransactionActionEnum.BeginOnCurrentDate) Then

                        ' Used only when neither day-change rule applied; the default becomes
                        ' today at midnight.
                        validityDateTime = now.Date

                    End If

                End If

            End If

        End If


        ' DateTime.MinValue means the operation carried no start date; it is replaced by today or
        ' now, depending on the entry type.
        If (validityDateTime = DateTime.MinValue) Then

            If (dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateType) Then

                validityDateTime = DateTime.Now.Date

            ElseIf (dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType) Then

                validityDateTime = DateTime.Now

            End If

        End If

        ' The default is clamped into the limits, so a date before the season start becomes the
        ' season start.
        If (validityDateTime < dateAttributeTypeFilter.MinValue) Then

            validityDateTime = dateAttributeTypeFilter.MinValue

        End If

        ' Likewise a default past the season end becomes the season end.
        If (validityDateTime > dateAttributeTypeFilter.MaxValue) Then

            validityDateTime = dateAttributeTypeFilter.MaxValue

        End If

        ' Date-only entry drops any time of day left after clamping.
        If (dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateType) AndAlso
           (validityDateTime.TimeOfDay <> TimeSpan.Zero) Then

            validityDateTime = validityDateTime.Date

        ElseIf (dateAttributeTypeFilter.DateType = DateAttributeTypeEnum.DateTimeType) AndAlso
              (validityDateTime = validityDateTime.Date) Then

            ' For date-time entry a bare midnight of today becomes the current time; a midnight on
            ' another day is kept.
            If (validityDateTime.Date = DateTime.Now.Date) Then

                validityDateTime = DateTime.Now

            End If

        End If

        ' Set ending filter.
        dateAttributeTypeFilter.DefaultValue = validityDateTime
        ' The name text is built from the completed filter, after the default value has been set.
        dateAttributeTypeFilter.StringRepresentation = HelperModule.FormatNameForAttributeType(dateAttributeTypeFilter)
        Return dateAttributeTypeFilter

    End Function

#End Region

#Region "Deposit"
    ''' <summary>
    ''' Accepts the deposit when the operation's ticket exists and either no access control is
    ''' present or the current access control accepts the product as a deposit product. Every other
    ''' case, including a missing operation or ticket, fails with DepositProductNotAllowed.
    ''' </summary>
    Public Overrides Function ValidateDeposit(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ValidationView

        If (Not (productOperation Is Nothing)) Then

            Dim gTicket As GData.GTicket = GetGTicket(productOperation.PriceCategoryId, productOperation.ProductId)

            If Not (gTicket Is Nothing) Then
                Dim isOk As Boolean = False

                ' Without access control there is nothing to ask, so any existing ticket is
                ' accepted.
                If (GAccessControl.CurrentAccessControl Is Nothing) Then
                    ' no reader

                    isOk = True

                Else

                    Dim filter As New GProductFilter

                    ' The filter's contract customer is looked up from the operation's
                    ' B2CCustomerId.
                    filter.ContractCustomer = GetGContractCustomer(productOperation.B2CCustomerId)
                    filter.PriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)
                    filter.Ticket = GetGTicket(productOperation.PriceCategoryId, productOperation.ProductId)
                    ' The ticket usage is the validity-unit part of the product id, so different
                    ' units of one ticket can be judged separately.
                    filter.TicketUsage = GetValidityUnitFromId(productOperation.ProductId)

                    ' The access control alone decides whether this filtered product is a deposit
                    ' product.
                    isOk = GAccessControl.CurrentAccessControl.IsProductDeposit(filter)
                End If

                If isOk Then
                    Return New ValidationView(True)
                End If
            End If
        End If

        ' One message covers every refusal, whatever the cause.
        Return New ValidationView(False, FindMessage(LocalizationEnum.DepositProductNotAllowed))
    End Function
#End Region

End Class
