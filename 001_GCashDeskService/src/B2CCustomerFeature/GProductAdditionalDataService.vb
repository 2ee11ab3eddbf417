' Adjusts the attributes shown during a sale so that a B2C customer can be picked as a sale
' attribute, and uses that customer to fill in product attribute defaults. GetSaleAttributeTypes
' uses SaleB2CCustomerAttributeExists to decide whether the basket qualifies. If it does, it
' offers a customer object pad and records the basket's operation ids. SetSaleAttribute then
' validates the chosen customer and stores it in shared singleton state. For recorded operations,
' GetProductAttributeTypes fills attribute defaults from that stored customer's extra information;
' for other operations it uses the operation's own B2C customer. Resetting the attribute, or
' starting or stopping attribute edition, clears the stored customer, which the transaction
' service reads through B2CCustomerFromSaleAttribute.
Imports Skidata.ConfiguratorServices
Imports Skidata.CRMServices
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports GBasic
Imports GGCLient
Imports System.IO

Namespace B2CCustomerFeature


    Public Class GProductAdditionalDataService
        Inherits Skidata.CashDeskServices.ProductAdditionalDataService

#Region "Localization"

        ''' <summary>
        ''' Message domain passed with each LocalizationEnum value to MyGMessage.FindMessage to look
        ''' up this class's texts.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 8

        ''' <summary>
        ''' Values are implicit, so ErrorAttribute is 0, ErrorSetSaleAttributeB2BCustomerNotValid is
        ''' 1 and ErrorSetSaleAttributeNotManaged is 2; reordering the members changes which message
        ''' is found.
        ''' </summary>
        Private Enum LocalizationEnum
            ErrorAttribute
            ErrorSetSaleAttributeB2BCustomerNotValid
            ErrorSetSaleAttributeNotManaged
        End Enum

        Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
            Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function


#End Region


        ''' <summary>
        ''' Private, so callers go through MyInstance and share the single stored customer and
        ''' operation list.
        ''' </summary>
        Private Sub New()
            MyBase.New()

        End Sub

#Region "Singleton implementation"

        Private Shared _myInstance As GProductAdditionalDataService

        Public Shared ReadOnly Property MyInstance() As GProductAdditionalDataService
            Get
                ' Created on first access; every later access returns the same object, so state
                ' set by one caller is seen by all others.
                If (_myInstance Is Nothing) Then
                    _myInstance = New GProductAdditionalDataService()
                End If
                Return _myInstance
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Keyed by operation Id and filled by GetSaleAttributeTypes when the customer sale
        ''' attribute is offered; GetProductAttributeTypes checks membership here to prefer the
        ''' sale-attribute customer over the operation's own one. Cleared at the start of every
        ''' GetSaleAttributeTypes call.
        ''' </summary>
        Private _operations As New Dictionary(Of String, Skidata.CashDeskServices.ProductOperationView)
        ''' <summary>
        ''' the real b2c customer coming from Sale Attribute.
        ''' <remark>
        ''' It is used to save the b2c customer from Sale Attribute and not the one from Data Carrier.
        ''' </remark>
        ''' </summary>
        Private _b2cCustomerFromSaleAttribute As GClient = Nothing
        ''' <summary>
        ''' Read by GTransactionService.AddProductOperation; it is Nothing until SetSaleAttribute
        ''' succeeds, and becomes Nothing again after a reset or after attribute edition starts or
        ''' stops.
        ''' </summary>
        Friend ReadOnly Property B2CCustomerFromSaleAttribute() As GClient
            Get
                Return _b2cCustomerFromSaleAttribute
            End Get
        End Property

        ''' <summary>
        ''' Determines the product attributes that must be displayed during sale.
        ''' </summary>
        ''' <param name="login">The current user's login data</param>
        ''' <param name="shift">The current user's shift data</param>
        ''' <param name="transaction">The current transaction data</param>
        ''' <param name="productOperation">The selected product-operation</param>
        ''' <returns>The list of attribute types to be displayed during sale
        ''' </returns>
        Public Overrides Function GetProductAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView) As AttributeTypeView()
            ' In attribute modification mode, defaults are still filled in but fields are not made
            ' read-only (see the check at the end of the loop).
            Dim lSetDefaultValue As Boolean = False
            If (HelperModule.IsProductAttributesModification(productOperation)) Then
                lSetDefaultValue = True
            End If

            '-- Determines the client
            Dim lClientFromAttribute As GClient = Nothing
            ' Recorded operations take the customer chosen as sale attribute, which is still
            ' Nothing if none has been set yet. Other operations that carry a B2CCustomerId load
            ' that client, and a failed lookup raises an exception.
            If _operations.ContainsKey(productOperation.Id) Then
                '-- Gets the client from new SaleAttribute
                lClientFromAttribute = MyInstance.B2CCustomerFromSaleAttribute
            ElseIf Not String.IsNullOrEmpty(productOperation.B2CCustomerId) Then
                lClientFromAttribute = New GClient
                ' The id is split into company code and code; FindClient fills
                ' lClientFromAttribute and returns False when no client matches.
                If (Not MyGClient.FindClient(GGBasic.GetCompanyCodeFromId(productOperation.B2CCustomerId), GGBasic.GetCodeFromId(productOperation.B2CCustomerId), lClientFromAttribute)) Then
                    Throw New ApplicationException(GetExceptionString())
                End If
            End If

            ' Without any customer the base behaviour applies unchanged.
            If lClientFromAttribute Is Nothing Then
                Return MyBase.GetProductAttributeTypes(login, shift, transaction, productOperation)
            End If
            '-- Gets the general implementation
            Dim lRes As AttributeTypeView() = GCashDeskService.GProductAdditionalDataService.MyInstance.GetProductAttributeTypes(login, shift, transaction, productOperation)
            If lRes Is Nothing OrElse lRes.Length = 0 Then
                Return Nothing
            End If

            '-- Sets default value of attributes from more information of client.
            For Each lAttributeType As AttributeTypeView In lRes
                ' For each attribute, the client's extra information mapped to the attribute's
                ' company code and code gives a candidate default string. Only attributes with a
                ' non-empty string and a matching EInfoClient kind are changed.
                Dim lMiString As String = MyGClient.MapMoreInfoOnClient(GGBasic.GetCompanyCodeFromId(lAttributeType.Id), GGBasic.GetCodeFromId(lAttributeType.Id), lClientFromAttribute)
                Dim lInfoClient As EInfoClient = EInfoClient.Notransfert
                Dim lCompanyCode As GBasic.GBString = GGBasic.GetCompanyCodeFromId(lAttributeType.Id)
                Dim lCode As GBasic.GBString = GGBasic.GetCodeFromId(lAttributeType.Id)
                If Not String.IsNullOrEmpty(lMiString) AndAlso MyGClient.FindInfoClientCorrespondToMI(lCompanyCode, lCode, lInfoClient) Then
                    Dim lNewDefaultValue As Object = Nothing
                    ' Birth dates and photos need special handling; every other kind passes the
                    ' mapped string on unchanged.
                    Select Case lInfoClient
                        Case EInfoClient.DateNaissance
                            Dim lDate As New GBasic.GBDate
                            lDate.SetDateNull()
                            ' A birth date equal to the formatted null date means no date is
                            ' known, so the default is cleared.
                            If lDate.DateFormatString() = lMiString Then
                                lMiString = Nothing
                            End If
                        Case EInfoClient.Photo
                            If lClientFromAttribute.IsPhotoExist() Then
                                ' The photo is expected under PathPhoto, named as the client code
                                ' plus .jpg. It is copied into the picture attribute's folder
                                ' under a name built from attribute and operation, e.g. attribute
                                ' id A with operation id 7 gives A_7_1.jpg, overwriting any
                                ' existing file. A failed copy is traced and leaves no photo
                                ' default.
                                Dim lPhotoFilePath As String = String.Concat(MyGClient.PathPhoto, "\", lClientFromAttribute.Code.Value, ".jpg")
                                Dim lNewPhotoFileName As String = String.Concat(lAttributeType.Id, "_", productOperation.Id, "_1.jpg")
                                Try
                                    'should be copied because files photodefaultvalue_b2c_1.jpg can be overwritten
                                    System.IO.File.Copy(lPhotoFilePath,
                                                        String.Concat(CType(lAttributeType, PictureAttributeTypeView).PicturePath, "\", lNewPhotoFileName), True)
                                    lMiString = lNewPhotoFileName
                                Catch ex As Exception
                                    TraceException(ex)
                                    lMiString = Nothing
                                End Try
                            Else
                                lMiString = Nothing
                            End If
                    End Select
                    ' SetNewDefaultValue receives the possibly cleared string and returns the
                    ' value it applied; a null or empty result leaves the field editable.
                    lNewDefaultValue = SetNewDefaultValue(lCompanyCode, lCode, New GBasic.GBString(lMiString), lAttributeType)
                    ' Outside modification mode, a field actually prefilled from the client
                    ' becomes read-only.
                    If (Not lSetDefaultValue) AndAlso Not lNewDefaultValue Is Nothing AndAlso lNewDefaultValue.ToString.Length > 0 Then
                        lAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly
                    End If
                End If
            Next

            Return lRes
        End Function

        ''' <summary>
        ''' Overload for callers that need only the yes/no answer; the default customer id is
        ''' discarded.
        ''' </summary>
        Private Function SaleB2CCustomerAttributeExists(ByVal productOperations As Skidata.CashDeskServices.ProductOperationView()) As Boolean
            Dim lDummy As String = Nothing
            Return SaleB2CCustomerAttributeExists(productOperations, lDummy)
        End Function

        ''' <summary>
        ''' Test if Sale attribute must exists
        ''' </summary>
        ''' <param name="productOperations"></param>
        ''' <param name="defaultValueId"></param>
        ''' <returns></returns>
        Private Function SaleB2CCustomerAttributeExists(ByVal productOperations As Skidata.CashDeskServices.ProductOperationView(), ByRef defaultValueId As String) As Boolean
            ' Set first so that every False return leaves defaultValueId as Nothing.
            defaultValueId = Nothing
            ' A missing or empty basket never qualifies.
            If (productOperations Is Nothing OrElse productOperations.Length = 0) Then
                Return False
            End If
            Dim lSupportedProductFound As Boolean = False
            Dim lChildSupportedProductFound As Boolean = False

            Dim lProductOperationsNotChild As Skidata.CashDeskServices.ProductOperationView = Nothing
            ' First pass: null entries and child ids are skipped, and the first non-child
            ' operation becomes the parent, whose ticket is checked for B2CRequired. Any second
            ' non-child operation rejects the basket, so exactly one parent product is allowed.
            For Each lproductOperation As Skidata.CashDeskServices.ProductOperationView In productOperations
                If (lproductOperation Is Nothing) OrElse GGBasic.IsParentChildId(lproductOperation.ProductId) Then
                    Continue For
                End If
                If lProductOperationsNotChild Is Nothing Then
                    lProductOperationsNotChild = lproductOperation
                    If (Not lSupportedProductFound) Then
                        Dim lTicket As GData.GTicket = HelperModule.GetTicketFrom(lproductOperation)
                        If (Not lTicket Is Nothing) AndAlso lTicket.B2CRequired.Value Then
                            lSupportedProductFound = True
                        End If
                    End If
                    Continue For
                End If
                Return False
            Next

            If lProductOperationsNotChild Is Nothing Then
                Return False
            End If

            ' Second pass: each child's parent id is rebuilt from its parent company code, code
            ' and validity unit and must equal the parent's ProductId. The same pass looks for a
            ' B2CRequired ticket until one is found. Example: parent P without B2CRequired plus a
            ' child of P with it qualifies, while a child of another product rejects the basket.
            For Each lproductOperation As Skidata.CashDeskServices.ProductOperationView In productOperations
                'check if this product is linked to the parent product.
                If (Not lproductOperation Is Nothing) AndAlso lProductOperationsNotChild.Id <> lproductOperation.Id AndAlso GGBasic.IsParentChildId(lproductOperation.ProductId) AndAlso lProductOperationsNotChild.ProductId <> GGBasic.FormatId(GGBasic.GetParentCompanyCodeFromId(lproductOperation.ProductId), GGBasic.GetParentCodeFromId(lproductOperation.ProductId), GGBasic.GetParentValidityUnitFromId(lproductOperation.ProductId)) Then
                    Return False
                End If
                If (Not lSupportedProductFound) AndAlso (Not lChildSupportedProductFound) Then
                    Dim lTicket As GData.GTicket = HelperModule.GetTicketFrom(lproductOperation)
                    If (Not lTicket Is Nothing) AndAlso lTicket.B2CRequired.Value Then
                        lChildSupportedProductFound = True
                    End If
                End If
            Next

            ' At least one operation in the basket must require a B2C customer.
            If (Not lSupportedProductFound) AndAlso (Not lChildSupportedProductFound) Then
                Return False
            End If

            '-- If the client is the one of the data carrier and there is a data carrier, return false.
            If (Not String.IsNullOrEmpty(lProductOperationsNotChild.B2CCustomerId)) AndAlso (Not GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier Is Nothing) AndAlso GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier.Id = lProductOperationsNotChild.B2CCustomerId Then
                If (Not GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.DataCarrier Is Nothing) Then
                    Return False
                End If
            End If

            ' The parent's customer id, which may be empty, becomes the object pad default.
            defaultValueId = lProductOperationsNotChild.B2CCustomerId

            Return True
        End Function

        ''' <summary>
        ''' Determines the product attributes that must be displayed after sale.
        ''' </summary>
        ''' <param name="login">The current user's login data</param>
        ''' <param name="shift">The current user's shift data</param>
        ''' <param name="transaction">The current transaction data</param>
        ''' <param name="productOperations">The list of product-operation currently into basket.</param>
        ''' <returns>The list of attribute types to be displayed during sale
        ''' </returns>
        Public Overrides Function GetSaleAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperations As Skidata.CashDeskServices.ProductOperationView()) As AttributeTypeView()
            'When product attributes are modified, saleattribute is not displayed.
            _operations.Clear()
            ' Only the first operation is tested for modification mode. The operation list was
            ' cleared just above, so ids from an earlier basket no longer select the
            ' sale-attribute customer.
            If (Not productOperations Is Nothing AndAlso productOperations.Length > 0 AndAlso HelperModule.IsProductAttributesModification(productOperations(0))) Then
                Return Nothing
            End If

            Dim lDefaultValueId As String = Nothing
            If SaleB2CCustomerAttributeExists(productOperations, lDefaultValueId) Then
                ' A single B2C customer object pad attribute replaces the base attributes,
                ' preselected with the parent's customer id.
                Dim lAttributeType As ObjectPadAttributeTypeView = GetObjectPadAttributeTypeViewFrom(login, ObjectPadAttributeTypeEnum.B2CCustomerObjectPad, lDefaultValueId)
                For Each aProductOperationView As Skidata.CashDeskServices.ProductOperationView In productOperations
                    ' Each basket operation is recorded so that GetProductAttributeTypes applies
                    ' the chosen customer to it; a repeated id overwrites its entry.
                    _operations.Item(aProductOperationView.Id) = aProductOperationView
                Next
                ' When the login is explicitly denied the group customer right, the pad falls back
                ' to the single customer type; a Nothing result keeps the group pad.
                Dim lRight As ValidationView = B2CCustomerServiceManager.MyInstance.GetObjectPadRight(login.GetServicesLogin(), ObjectPadFunctionEnum.GroupB2CCustomer)
                If (Not lRight Is Nothing) AndAlso (Not lRight.Value) Then
                    lAttributeType.ObjectPadType = ObjectPadAttributeTypeEnum.B2CCustomer
                End If
                Return New AttributeTypeView() {lAttributeType}
            End If

            '-- Gets the base implementation
            Return MyBase.GetSaleAttributeTypes(login, shift, transaction, productOperations)
        End Function

        ''' <summary>
        ''' Sets the sale attribute values.
        ''' </summary>
        ''' <param name="login">The current user's login data</param>
        ''' <param name="shift">The current user's shift data</param>
        ''' <param name="transaction">The current transaction data</param>
        ''' <param name="productOperations">The current product operations</param>
        ''' <param name="attribute">The selected attribute to set</param>
        ''' <returns>Results is True if the attribute value can be set, false if not</returns>
        Public Overrides Function SetSaleAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperations As Skidata.CashDeskServices.ProductOperationView(), ByVal attribute As AttributeView) As ValidationView
            ' Only the customer attribute is handled here; other attribute types go to the base
            ' implementation.
            If (attribute.AttributeTypeId = "B2CCustomerAttributeType") Then
                '-- Resets the B2CCustomer from B2CCustomer Attribute
                _b2cCustomerFromSaleAttribute = Nothing

                '-- Verifies if requirements are valid
                If (Not SaleB2CCustomerAttributeExists(productOperations)) Then
                    ' The basket must pass the same test used by GetSaleAttributeTypes. The stored
                    ' customer was cleared beforehand, so this and every later rejection leaves no
                    ' customer stored.
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSetSaleAttributeNotManaged))
                End If
                Dim lB2cId As String = Nothing
                ' The value is either a list item, whose Id is the customer id, or any other
                ' object read through ToString; a missing value leaves the id as Nothing for the
                ' lookup to reject.
                If (Not attribute Is Nothing) AndAlso (Not attribute.Value Is Nothing) Then
                    If TypeOf attribute.Value Is ListItemView Then
                        lB2cId = CType(attribute.Value, ListItemView).Id
                    Else
                        lB2cId = attribute.Value.ToString()
                    End If
                End If
                '-- Verifies if the client chosen exists
                Dim lGclient As New GClient
                If (Not MyGClient.FindClient(GGBasic.GetCompanyCodeFromId(lB2cId), GGBasic.GetCodeFromId(lB2cId), lGclient)) Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
                End If

                '-- Verifies the relationship between B2CCustomer and B2BCustomer
                Dim lB2BCustomerId As String = GBasic.GGBasic.FormatId(lGclient.ContractCustomer_CompanyCode, lGclient.ContractCustomer_Code)
                ' A client bound to a contract customer is accepted only when that formatted id
                ' equals the transaction's B2B customer. A client without a contract customer, or
                ' a missing transaction, skips this check.
                If (Not String.IsNullOrEmpty(lB2BCustomerId)) AndAlso (Not transaction Is Nothing) AndAlso lB2BCustomerId <> transaction.B2BCustomerId Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorSetSaleAttributeB2BCustomerNotValid))
                End If

                '-- Updates new value of B2CCustomer 
                _b2cCustomerFromSaleAttribute = lGclient
                ' Only a fully validated client is stored for GetProductAttributeTypes and
                ' GTransactionService to use.
                Return New ValidationView(True)
            End If
            '-- Gets the base implementation
            Return MyBase.SetSaleAttribute(login, shift, transaction, productOperations, attribute)
        End Function

        ''' <summary>
        ''' Resetting the customer attribute always succeeds and forgets the stored customer; other
        ''' attributes use the base implementation.
        ''' </summary>
        Public Overrides Function ResetSaleAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperations As Skidata.CashDeskServices.ProductOperationView(), ByVal attribute As AttributeView) As ValidationView
            If (attribute.AttributeTypeId = "B2CCustomerAttributeType") Then
                '-- Resets the B2CCustomer from B2CCustomer Attribute
                _b2cCustomerFromSaleAttribute = Nothing
                Return New ValidationView(True)
            End If
            '-- Gets the base implementation
            Return MyBase.ResetSaleAttribute(login, shift, transaction, productOperations, attribute)
        End Function

        ''' <summary>
        ''' Starting attribute edition forgets any stored customer and reports success without
        ''' calling the base implementation.
        ''' </summary>
        Public Overrides Function StartProductAttributesEdition(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal mode As AttributeEditionModeEnum) As ValidationView
            _b2cCustomerFromSaleAttribute = Nothing
            Return New ValidationView(True)
        End Function

        ''' <summary>
        ''' Stopping edition likewise clears the stored customer and returns success without the
        ''' base call.
        ''' </summary>
        Public Overrides Function StopProductAttributesEdition(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal mode As AttributeEditionModeEnum) As ValidationView
            _b2cCustomerFromSaleAttribute = Nothing
            Return New ValidationView(True)
        End Function
    End Class

End Namespace
