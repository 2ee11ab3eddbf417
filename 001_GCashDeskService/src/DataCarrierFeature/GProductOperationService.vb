' Overrides the base product-operation service for operations tied to the data carrier in
' DataCarrier that have no SourceId. For these, the price categories, consumer categories,
' products and product categories offered and accepted come from lists set on this shared
' instance, not from the base implementation. Each Get, GetPreferred and Validate method checks
' the same gate and otherwise defers to MyBase. Price-category and product-category calls apply
' only when PrivilegePriceCategories is set, and consumer-category and product calls only when
' ConsumerCategories is set. Products and product categories are fetched through
' ProductOperationServiceManager, filtered, and cached in dictionaries that the matching Validate
' methods read, so GetProducts must run before ValidateProduct.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports GCashDeskService.B2BCustomerFeature

Namespace DataCarrierFeature

    Public Class GProductOperationService
        Inherits ProductOperationService

        ''' <summary>
        ''' Looks up localized text in the fixed domain _cLocalizationDomain, using the
        ''' LocalizationEnum value as the message number; every validation failure below builds its
        ''' text this way.
        ''' </summary>
        Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Const _cLocalizationDomain As Integer = 24

        ''' <summary>
        ''' Message numbers within the localization domain. A Null entry is used when the caller
        ''' passes Nothing. A Wrong entry is used when the value is not among the allowed ones, and
        ''' the value's StringRepresentation is appended to it.
        ''' </summary>
        Private Enum LocalizationEnum
            NullPriceCategory = 0
            WrongPriceCategory = 1
            NullConsumerCategory = 2
            WrongConsumerCategory = 3
            NullProduct = 4
            WrongProduct = 5
            NullProductCategory = 6
            WrongProductCategory = 7
        End Enum

        ''' <summary>
        ''' Private, so instances are only created through MyInstance.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        Private Shared _myInstance As GProductOperationService
        ''' <summary>
        ''' Created on first read and returned on every later read, so the DataCarrier and category
        ''' lists set on it are shared by all callers of MyInstance.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance() As GProductOperationService
            Get
                If (_myInstance Is Nothing) Then
                    _myInstance = New GProductOperationService
                End If
                Return _myInstance
            End Get
        End Property

        Private _dataCarrier As DataCarrierView = Nothing
        ''' <summary>
        ''' Carrier whose Id an operation's DataCarrierId must equal for any override in this class
        ''' to apply. When this is Nothing or its Id is empty, every call goes to the base class.
        ''' </summary>
        Public Property DataCarrier() As DataCarrierView
            Get
                Return _dataCarrier
            End Get
            Set(ByVal value As DataCarrierView)
                _dataCarrier = value
            End Set
        End Property

        Private _privilegePriceCategories() As PriceCategoryView = Nothing
        Private _privilegePriceCategoriesDictionary As New Dictionary(Of String, PriceCategoryView)
        ''' <summary>
        ''' Setting this rebuilds the Id lookup used by ValidatePriceCategory and skips Nothing
        ''' entries. Two entries with the same Id make Dictionary.Add throw partway through, leaving
        ''' the lookup partly filled. The lookup is built at set time, so replacing elements of the
        ''' assigned array later is not seen by validation. Nothing turns off the price-category and
        ''' product-category overrides.
        ''' </summary>
        Public Property PrivilegePriceCategories() As PriceCategoryView()
            Get
                Return _privilegePriceCategories
            End Get
            Set(ByVal value As PriceCategoryView())
                _privilegePriceCategories = value
                ' Cleared first, so entries from a previous assignment never survive, including
                ' when Nothing is assigned.
                _privilegePriceCategoriesDictionary.Clear()
                If Not _privilegePriceCategories Is Nothing Then
                    For Each pc As PriceCategoryView In _privilegePriceCategories
                        If Not pc Is Nothing Then
                            _privilegePriceCategoriesDictionary.Add(pc.Id, pc)
                        End If
                    Next
                End If
            End Set
        End Property

        Private _privilegePreferredPriceCategory As PriceCategoryView = Nothing
        ''' <summary>
        ''' Returned by GetPreferredPriceCategory whenever the carrier gate holds and
        ''' PrivilegePriceCategories is set, even when this value is Nothing; it is not checked
        ''' against PrivilegePriceCategories.
        ''' </summary>
        Public Property PrivilegePreferredPriceCategory() As PriceCategoryView
            Get
                Return _privilegePreferredPriceCategory
            End Get
            Set(ByVal value As PriceCategoryView)
                _privilegePreferredPriceCategory = value
            End Set
        End Property

        Private _consumerCategories() As ConsumerCategoryView = Nothing
        Private _consumerCategoriesDictionary As New Dictionary(Of String, ConsumerCategoryView)
        ''' <summary>
        ''' Same pattern as PrivilegePriceCategories: setting it rebuilds the Id lookup used by
        ''' ValidateConsumerCategory and GetProducts, skipping Nothing entries and throwing on
        ''' duplicate Ids. A non-Nothing value enables the consumer-category and product overrides.
        ''' </summary>
        Public Property ConsumerCategories() As ConsumerCategoryView()
            Get
                Return _consumerCategories
            End Get
            Set(ByVal value As ConsumerCategoryView())
                _consumerCategories = value
                _consumerCategoriesDictionary.Clear()
                If Not _consumerCategories Is Nothing Then
                    For Each ccv As ConsumerCategoryView In _consumerCategories
                        If Not ccv Is Nothing Then
                            _consumerCategoriesDictionary.Add(ccv.Id, ccv)
                        End If
                    Next
                End If
            End Set
        End Property

        'Price Category

        Public Overrides Function GetPriceCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView()
            ' Gate repeated in every override: the operation must belong to the current carrier,
            ' compared by non-empty Id. For example, carrier Id "7" and DataCarrierId "7" pass,
            ' while an empty DataCarrierId always falls through to the base.
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                ' Only operations without a SourceId are served from the carrier lists; a SourceId
                ' of any non-zero length sends the call to the base.
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not PrivilegePriceCategories Is Nothing Then
                        ' Returns the assigned array itself, in the order the caller supplied.
                        Return PrivilegePriceCategories
                    End If
                End If
            End If
            Return MyBase.GetPriceCategories(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function GetPreferredPriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not PrivilegePriceCategories Is Nothing Then
                        ' Gated on PrivilegePriceCategories rather than on the preferred value, so
                        ' a set list with no preferred category yields Nothing instead of the base
                        ' result.
                        Return PrivilegePreferredPriceCategory
                    End If
                End If
            End If
            Return MyBase.GetPreferredPriceCategory(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function ValidatePriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, priceCategory As PriceCategoryView) As ValidationView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not PrivilegePriceCategories Is Nothing Then
                        ' Checks run in order: Nothing, then membership by Id, then the B2B check,
                        ' so the B2B service is consulted only for a category already in the
                        ' privilege list.
                        If priceCategory Is Nothing Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.NullPriceCategory))
                        ElseIf Not _privilegePriceCategoriesDictionary.ContainsKey(priceCategory.Id) Then
                            ' Failure text is the localized message, a space, the category's
                            ' StringRepresentation and a full stop; for example, message M and
                            ' representation Adult give "M Adult.".
                            Return New ValidationView(False, FindMessage(LocalizationEnum.WrongPriceCategory) + " " + priceCategory.StringRepresentation + ".")
                        ElseIf Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
                            ' Delegates to the B2B-customer feature's singleton of the same class
                            ' name. Only a non-Nothing failing result is passed on; a success or
                            ' Nothing falls through to the plain success below.
                            Dim validation As ValidationView = GCashDeskService.B2BCustomerFeature.GProductOperationService.MyInstance.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)
                            If Not validation Is Nothing AndAlso Not validation.Value Then
                                Return validation
                            End If
                        End If
                        Return New ValidationView(True)
                    End If
                End If
            End If
            ' Any operation outside the gate, or any call made while the privilege list is
            ' Nothing, is validated by the base class.
            Return MyBase.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)
        End Function

        'Consumer Category

        Public Overrides Function GetConsumerCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView()
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not ConsumerCategories Is Nothing Then
                        Return ConsumerCategories
                    End If
                End If
            End If
            Return MyBase.GetConsumerCategories(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function GetPreferredConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ConsumerCategoryView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    ' An empty array falls to the base here, although GetConsumerCategories still
                    ' returns that empty array.
                    If Not ConsumerCategories Is Nothing AndAlso ConsumerCategories.Length >= 1 Then
                        ' The first element is the preferred one, so the order of the assigned
                        ' ConsumerCategories array matters.
                        Return ConsumerCategories(0)
                    End If
                End If
            End If
            Return MyBase.GetPreferredConsumerCategory(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function ValidateConsumerCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, consumerCategory As ConsumerCategoryView) As ValidationView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    ' Checks only the Id lookup built when ConsumerCategories was last set.
                    If Not ConsumerCategories Is Nothing Then
                        If consumerCategory Is Nothing Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.NullConsumerCategory))
                        ElseIf Not _consumerCategoriesDictionary.ContainsKey(consumerCategory.Id) Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.WrongConsumerCategory) + " " + consumerCategory.StringRepresentation + ".")
                        End If
                        Return New ValidationView(True)
                    End If
                End If
            End If
            Return MyBase.ValidateConsumerCategory(login, shift, transaction, productOperation, consumerCategory)
        End Function

        'Products

        Private _preferredProduct As ProductView = Nothing
        ''' <summary>
        ''' _preferredProduct and this Id lookup are rewritten by every GetProducts call and read by
        ''' GetPreferredProduct and ValidateProduct. They hold the result of the last GetProducts
        ''' call on this shared instance.
        ''' </summary>
        Private _productDictionary As New Dictionary(Of String, ProductView)

        Public Overrides Function GetProducts(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView()
            ' Reset before the gate, so a call that falls through to the base also empties the
            ' cache. Until GetProducts runs again on the carrier path, ValidateProduct on that
            ' path then rejects every product.
            _preferredProduct = Nothing
            _productDictionary.Clear()

            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not ConsumerCategories Is Nothing Then
                        Dim productDictionary As New Dictionary(Of String, ProductView)
                        ' Fetched from the manager's full product list, not from MyBase, and then
                        ' filtered here by consumer category.
                        Dim products() As ProductView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProducts(login, shift, transaction, productOperation)
                        If Not products Is Nothing Then
                            For Each pv As ProductView In products
                                ' Keeps a product only if its ConsumerCategoryId is the Id of one
                                ' of the ConsumerCategories.
                                If _consumerCategoriesDictionary.ContainsKey(pv.ConsumerCategoryId) Then
                                    ' Output is keyed by StringRepresentation plus Id. An
                                    ' identical pair appears once, with the later product kept,
                                    ' while two products sharing an Id but differing in
                                    ' representation both appear.
                                    productDictionary(pv.StringRepresentation + pv.Id) = pv
                                    ' The validation lookup is keyed by Id alone and keeps the
                                    ' first product seen for each Id.
                                    If Not _productDictionary.ContainsKey(pv.Id) Then
                                        _productDictionary.Add(pv.Id, pv)
                                    End If
                                End If
                            Next
                        End If
                        ' The upper bound Count - 1 sizes the array to Count: 3 entries give
                        ' bounds 0 to 2, and 0 entries give bound -1, an empty array, so this path
                        ' returns an empty array rather than Nothing.
                        Dim flattenProducts(productDictionary.Count - 1) As ProductView
                        productDictionary.Values.CopyTo(flattenProducts, 0)
                        ' The first element of the dictionary's Values becomes the preferred
                        ' product; with no matching products it stays Nothing.
                        If flattenProducts.Length > 0 Then
                            _preferredProduct = flattenProducts(0)
                        End If
                        Return flattenProducts
                    End If
                End If
            End If

            Return MyBase.GetProducts(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function GetPreferredProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not ConsumerCategories Is Nothing Then
                        ' Called only to refresh _preferredProduct and _productDictionary, and its
                        ' returned array is discarded. The result below is Nothing when no product
                        ' matched.
                        GetProducts(login, shift, transaction, productOperation)
                        Return _preferredProduct
                    End If
                End If
            End If
            Return MyBase.GetPreferredProduct(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function ValidateProduct(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, product As ProductView) As ValidationView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    ' Unlike ValidateProductCategory, this does not refresh the lookup, so it
                    ' judges against whatever the last GetProducts or GetPreferredProduct call
                    ' stored.
                    If Not ConsumerCategories Is Nothing Then
                        If product Is Nothing Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.NullProduct))
                        ElseIf Not _productDictionary.ContainsKey(product.Id) Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.WrongProduct) + " " + product.StringRepresentation + ".")
                        End If
                        Return New ValidationView(True)
                    End If
                End If
            End If
            Return MyBase.ValidateProduct(login, shift, transaction, productOperation, product)
        End Function

        'Product Category

        Private _preferredProductCategory As ProductCategoryView = Nothing
        ''' <summary>
        ''' Same caching role as the product fields: rewritten by GetProductCategories and read by
        ''' the preferred and validate methods, which both refresh it first.
        ''' </summary>
        Private _productCategoriesDictionary As New Dictionary(Of String, ProductCategoryView)

        Public Overrides Function GetProductCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView()
            ' Reset before the gate, as in GetProducts, so a base-path call also empties the
            ' cache.
            _preferredProductCategory = Nothing
            _productCategoriesDictionary.Clear()
            If Not productOperation Is Nothing AndAlso
                   Not DataCarrier Is Nothing AndAlso
                   Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
                   Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
                   productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    ' Gated on PrivilegePriceCategories. The categories come from every product
                    ' the manager returns, with no consumer-category filter.
                    If Not PrivilegePriceCategories Is Nothing Then
                        Dim productCategoryDictionary As New Dictionary(Of String, ProductCategoryView)
                        ' Category Ids already handled, so each category is fetched from the
                        ' manager at most once per call, even when many products share it.
                        Dim productCategoryIds As New List(Of String)
                        Dim products() As ProductView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProducts(login, shift, transaction, productOperation)
                        If Not products Is Nothing Then
                            For Each pv As ProductView In products
                                ' A product contributes its category only when it is non-Nothing,
                                ' its category has not been handled yet, and GetGProductType
                                ' returns a non-Nothing value for that category Id.
                                If Not pv Is Nothing AndAlso
                                       Not productCategoryIds.Contains(pv.ProductCategoryId) AndAlso
                                       Not GetGProductType(pv.ProductCategoryId) Is Nothing Then
                                    Dim productCategoryView As ProductCategoryView = Skidata.CashDeskServices.ProductOperationServiceManager.MyInstance.GetProductCategory(login, pv.ProductCategoryId)
                                    ' Same StringRepresentation-plus-Id keying as GetProducts; the
                                    ' Id-keyed lookup filled just after is what
                                    ' ValidateProductCategory checks.
                                    productCategoryDictionary(productCategoryView.StringRepresentation + productCategoryView.Id) = productCategoryView
                                    productCategoryIds.Add(pv.ProductCategoryId)
                                    If Not _productCategoriesDictionary.ContainsKey(productCategoryView.Id) Then
                                        _productCategoriesDictionary.Add(productCategoryView.Id, productCategoryView)
                                    End If
                                End If
                            Next
                        End If
                        ' Count-sized as in GetProducts: no categories give an empty array and
                        ' leave _preferredProductCategory Nothing.
                        Dim flattenProductCategories(productCategoryDictionary.Count - 1) As ProductCategoryView
                        productCategoryDictionary.Values.CopyTo(flattenProductCategories, 0)
                        If flattenProductCategories.Length > 0 Then
                            _preferredProductCategory = flattenProductCategories(0)
                        End If
                        Return flattenProductCategories
                    End If
                End If
            End If
            Return MyBase.GetProductCategories(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function GetPreferredProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ProductCategoryView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not PrivilegePriceCategories Is Nothing Then
                        ' Refreshes the cache so the preferred category reflects the current
                        ' product list; each call re-fetches all products.
                        GetProductCategories(login, shift, transaction, productOperation)
                        Return _preferredProductCategory
                    End If
                End If
            End If
            Return MyBase.GetPreferredProductCategory(login, shift, transaction, productOperation)
        End Function

        Public Overrides Function ValidateProductCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, productCategory As ProductCategoryView) As ValidationView
            If Not productOperation Is Nothing AndAlso
               Not DataCarrier Is Nothing AndAlso
               Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso
               Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso
               productOperation.DataCarrierId = DataCarrier.Id Then
                If productOperation.SourceId Is Nothing OrElse productOperation.SourceId.Length = 0 Then
                    If Not PrivilegePriceCategories Is Nothing Then
                        ' Refreshed before checking, so this validation does not depend on an
                        ' earlier GetProductCategories call, but every validation fetches the
                        ' product list again.
                        GetProductCategories(login, shift, transaction, productOperation)
                        If productCategory Is Nothing Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.NullProductCategory))
                        ElseIf Not _productCategoriesDictionary.ContainsKey(productCategory.Id) Then
                            Return New ValidationView(False, FindMessage(LocalizationEnum.WrongProductCategory) + " " + productCategory.StringRepresentation + ".")
                        End If
                        Return New ValidationView(True)
                    End If
                End If
            End If
            Return MyBase.ValidateProductCategory(login, shift, transaction, productOperation, productCategory)
        End Function

    End Class

End Namespace
