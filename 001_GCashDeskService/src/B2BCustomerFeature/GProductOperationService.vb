' Limits the price categories offered and accepted for a B2B contract customer to the sale price
' groups of that customer's contract. GetPriceCategories resolves the contract by contract type,
' sorts its price groups according to the sale-place data presentation, builds the views and
' records a preferred category in an instance field. GetPreferredPriceCategory reruns
' GetPriceCategories and returns that field, so the result depends on that call having just run on
' the single shared instance. ValidatePriceCategory checks a chosen category against the list the
' product operation service manager returns and then against the contract's sale price groups.
' Cash desk customers and self payers use the inherited behaviour.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports GBasic
Imports GData

Namespace B2BCustomerFeature
  Public Class GProductOperationService
    Inherits ProductOperationService

    ''' <summary>
    ''' Message domain for rejections; index 0 of it is the "not one of the customer's price groups"
    ''' text used by ValidatePriceCategory.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 13
    Private Const _cErrorPriceCategory As Integer = 0

    ''' <summary>
    ''' Written only as a side effect of GetPriceCategories and read by GetPreferredPriceCategory;
    ''' because the instance is a singleton, each call overwrites it for every caller.
    ''' </summary>
    Private _preferredPriceCategory As PriceCategoryView

    Private Sub New()

    End Sub

    Private Shared _myInstance As GProductOperationService
    Public Shared ReadOnly Property MyInstance() As GProductOperationService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GProductOperationService
        End If
        Return _myInstance
      End Get
    End Property

    Public Overrides Function GetPriceCategories(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView()

      ' Reset before any early return, so every fallback to the inherited list leaves no preferred
      ' category, and GetPreferredPriceCategory then returns Nothing.
      _preferredPriceCategory = Nothing
      If String.IsNullOrEmpty(transaction.B2BCustomerId) Then
        Return MyBase.GetPriceCategories(login, shift, transaction, productOperation)
      End If

      Dim gContractCustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
      If (gContractCustomer Is Nothing) Then 'we are talking about a cash desk customer
        Return MyBase.GetPriceCategories(login, shift, transaction, productOperation)
      End If

      'let's see what kind of contract it is
      Dim gContract As GData.GAbstractGContract = Nothing
      Dim gContractContractTypePriceGroup_CompanyCode As GBasic.GBString = Nothing
      Dim gContractContractTypePriceCategoryCode As GBasic.GBString = Nothing
      ' Self payers are priced like ordinary customers. Company contracts are found through the
      ' main data object and the other types through a component chosen by contract type. If the
      ' contract is not found, gContract stays Nothing and the method ends with the inherited
      ' list.
      Select Case gContractCustomer.ContractType
        Case GData.GDeclaration.EContractCUType.eccutSelfPayer
          Return MyBase.GetPriceCategories(login, shift, transaction, productOperation)

        Case GData.GDeclaration.EContractCUType.eccutCompany
          If GGlobal.MyGData.FindContract(gContractCustomer.Contract_CompanyCode, gContractCustomer.Contract_Code, gContract) = False Then
            gContract = Nothing
          Else
            ' Block, Company, Comm and Ride contracts name their preferred group in
            ' PrivilegedPriceGroup; BedDay and Reservation contracts use PriceGroup_Code instead.
            gContractContractTypePriceGroup_CompanyCode = CType(gContract, GData.GContract).PriceGroup_CompanyCode
            gContractContractTypePriceCategoryCode = CType(gContract, GData.GContract).PrivilegedPriceGroup
          End If
        Case GData.GDeclaration.EContractCUType.eccutBlock,
             GData.GDeclaration.EContractCUType.eccutBedDay,
             GData.GDeclaration.EContractCUType.eccutReservation,
             GData.GDeclaration.EContractCUType.eccutComm,
             GData.GDeclaration.EContractCUType.eccutRide

          ' GetGDCComponentFromEnum picks the component that owns contracts of this type; its
          ' FindContract fills gContract by reference.
          Dim gDCComponent As GData.GAbstractGDCComponent = GGlobal.MyGData.GetGDCComponentFromEnum(gContractCustomer.ContractType)
          If gDCComponent.FindContract(gContractCustomer.Contract_CompanyCode, gContractCustomer.Contract_Code, gContract) = False Then
            gContract = Nothing
          Else
            ' Each component returns its own contract class, so the cast must match the contract
            ' type before the price group fields can be read.
            If gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutBlock Then
              gContractContractTypePriceGroup_CompanyCode = CType(gContract, GDCBlock.GContract).PriceGroup_CompanyCode
              gContractContractTypePriceCategoryCode = CType(gContract, GDCBlock.GContract).PrivilegedPriceGroup
            ElseIf gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutBedDay Then
              gContractContractTypePriceGroup_CompanyCode = CType(gContract, GDCBedDay.GContract).PriceGroup_CompanyCode
              gContractContractTypePriceCategoryCode = CType(gContract, GDCBedDay.GContract).PriceGroup_Code
            ElseIf gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutReservation Then
              gContractContractTypePriceGroup_CompanyCode = CType(gContract, GDCReservation.GContract).PriceGroup_CompanyCode
              gContractContractTypePriceCategoryCode = CType(gContract, GDCReservation.GContract).PriceGroup_Code
            ElseIf gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutComm Then
              gContractContractTypePriceGroup_CompanyCode = CType(gContract, GDCComm.GContract).PriceGroup_CompanyCode
              gContractContractTypePriceCategoryCode = CType(gContract, GDCComm.GContract).PrivilegedPriceGroup
            ElseIf gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutRide Then
              gContractContractTypePriceGroup_CompanyCode = CType(gContract, GDCRide.GContract).PriceGroup_CompanyCode
              gContractContractTypePriceCategoryCode = CType(gContract, GDCRide.GContract).PrivilegedPriceGroup
            End If
          End If
      End Select

      'Now get all price categories representing the contract price groups
      Dim priceCategorySort As New SortedList(Of String, GData.GPriceGroup)
      Dim dataPresentation As New GData.GDataPresentation
      Dim noLabel As Boolean = False
      ' Without a sale-place presentation for the login company, the sort keys fall back to plain
      ' labels.
      If dataPresentation.Find(login.CompanyId, GData.GDeclaration.EDataType.eSalePlace) = False Then
        noLabel = True
      End If

      If gContract IsNot Nothing Then

        Dim contractSalePriceList As New GCollectionGCodeAndCompany
        If gContract.GetSalePriceGroupeList(contractSalePriceList) = True Then
          Dim checkByContract As Boolean = True

          ' For Company and Comm contracts, loyalty price groups are listed but disabled; every
          ' other contract type enables all of them.
          If gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutCompany OrElse gContractCustomer.ContractType = GData.GDeclaration.EContractCUType.eccutComm Then
            checkByContract = False
          End If

          Dim usedPriceCategories As New Dictionary(Of String, PriceCategoryView)
          For Each contractCodeAndComp As GBasic.GCodeAndCompany In contractSalePriceList
            Dim gPriceGroup As GData.GPriceGroup = GetGPriceGroup(GBasic.GGBasic.FormatId(New GBasic.GBString(contractCodeAndComp.CompanyCode), New GBasic.GBString(contractCodeAndComp.Code)))
            ' Price groups that cannot be resolved, and the reserved price group, are never
            ' offered.
            If gPriceGroup Is Nothing OrElse gPriceGroup.Code.Value = GGlobal.MyGData.ReservedPriceGroup.Value Then
              Continue For
            End If
            ' The key sets the order in the SortedList. With data sort order, the key is the sort
            ' order padded to five digits plus the code, so sort order 7 with code "AD" gives
            ' "00007AD" and sorts ahead of sort order 12. Otherwise it is code plus label, or the
            ' label alone.
            Dim priceCategoryString As String = String.Empty
            If noLabel Then
              priceCategoryString = gPriceGroup.Label.Value
            Else
              If dataPresentation.SortOrder = GData.GDeclaration.ESortOrder.eData Then
                Dim sOrder As Long = gPriceGroup.SortOrder
                priceCategoryString = sOrder.ToString("00000") & gPriceGroup.Code.Value
              Else
                If dataPresentation.Representation = GData.GDeclaration.ERepresentation.eNumberLabel Then
                  priceCategoryString = gPriceGroup.Code.Value & gPriceGroup.Label.Value
                Else
                  priceCategoryString = gPriceGroup.Label.Value
                End If
              End If
            End If

            ' Assigning through the indexer replaces an entry with the same key, so two groups
            ' with identical label-only keys leave just the last one.
            priceCategorySort(priceCategoryString) = gPriceGroup

          Next

          For Each keyValuePairs As KeyValuePair(Of String, GData.GPriceGroup) In priceCategorySort

            Dim gPriceCategory As GData.GPriceGroup = keyValuePairs.Value

            ' The manager supplies the id and text; a new view is built from them so that Enabled
            ' can be set on this view alone.
            Dim priceCate As PriceCategoryView = ProductOperationServiceManager.MyInstance.GetPriceCategory(login, GBasic.GGBasic.FormatId(gPriceCategory.CompanyCode, gPriceCategory.Code))
            Dim newPriceCate As New PriceCategoryView(priceCate.Id, priceCate.StringRepresentation)

            If checkByContract Then
              newPriceCate.Enabled = True
            Else
              newPriceCate.Enabled = Not gPriceCategory.Loyalty.Value
            End If

            ' The category matching the contract's preferred company and code becomes the
            ' preferred one. When the contract names no preferred group (both values empty), the
            ' first category in sort order is taken instead, and later categories do not replace
            ' it.
            If gContractContractTypePriceGroup_CompanyCode IsNot Nothing AndAlso gContractContractTypePriceCategoryCode IsNot Nothing AndAlso
               gPriceCategory.CompanyCode.Value = gContractContractTypePriceGroup_CompanyCode.Value AndAlso gPriceCategory.Code.Value = gContractContractTypePriceCategoryCode.Value Then
              _preferredPriceCategory = newPriceCate
            Else
              If String.IsNullOrEmpty(gContractContractTypePriceGroup_CompanyCode.Value) AndAlso String.IsNullOrEmpty(gContractContractTypePriceCategoryCode.Value) AndAlso _preferredPriceCategory Is Nothing Then
                _preferredPriceCategory = newPriceCate
              End If
            End If

            ' the priceCatView.id is unique , but maybe the StringRepresenation not unique so use also the id for the sorteddictionary
            usedPriceCategories(priceCate.StringRepresentation & priceCate.Id) = newPriceCate

          Next

          ' When every price group was skipped, the result is an empty array, not the inherited
          ' list.
          Dim retArray(usedPriceCategories.Count - 1) As PriceCategoryView
          usedPriceCategories.Values.CopyTo(retArray, 0)
          Return retArray

        End If

      End If

      ' Reached when there is no contract or its sale price group list could not be read.
      Return MyBase.GetPriceCategories(login, shift, transaction, productOperation)

    End Function

    Public Overrides Function GetPreferredPriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As PriceCategoryView
      ' Called only to refresh _preferredPriceCategory; the returned list is discarded.
      GetPriceCategories(login, shift, transaction, productOperation)
      Return _preferredPriceCategory
    End Function


    'when setting the PriceCategory for a customer, we will check if the new priceCategory is is one of the customer's price group
    Public Overrides Function ValidatePriceCategory(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, priceCategory As PriceCategoryView) As ValidationView

      ' A transaction without a B2B customer id, or a missing category, is validated by the
      ' inherited service.
      If String.IsNullOrEmpty(transaction.B2BCustomerId) OrElse (priceCategory Is Nothing) Then
        Return MyBase.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)
      End If

      Dim isAllowed As Boolean = False
      ' Only ids are compared, so a category shown as disabled in the list still passes this first
      ' check.
      Dim pricCategoryViews() As PriceCategoryView = ProductOperationServiceManager.MyInstance.GetPriceCategories(login, shift, transaction, productOperation)

      If (pricCategoryViews IsNot Nothing) AndAlso (pricCategoryViews.Length > 0) Then
        For Each pcv As PriceCategoryView In pricCategoryViews
          If pcv.Id = priceCategory.Id Then

            isAllowed = True
            Exit For

          End If

        Next
      End If

      If Not isAllowed Then
        Return New ValidationView(False, (GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, 0)))

      End If

      ' here we are sure the priceCategory is a price group of the B2BCustomer
      ' retrieve the gContractCustomer
      Dim gContractCustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
      If (gContractCustomer Is Nothing) Then 'we are talking about a cash desk customer

        Return MyBase.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)

      End If

      'let's see what kind of contract it is
      Dim gContract As GData.GAbstractGContract = Nothing
      ' A contract that cannot be found is rejected with the exception text here, whereas
      ' GetPriceCategories falls back to the inherited list in that case.
      Select Case gContractCustomer.ContractType
        Case GData.GDeclaration.EContractCUType.eccutSelfPayer
          Return MyBase.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)

        Case GData.GDeclaration.EContractCUType.eccutCompany
          If GGlobal.MyGData.FindContract(gContractCustomer.Contract_CompanyCode, gContractCustomer.Contract_Code, gContract) = False Then
            Return New ValidationView(False, GetExceptionString)
          End If
        Case GData.GDeclaration.EContractCUType.eccutBlock,
             GData.GDeclaration.EContractCUType.eccutBedDay,
             GData.GDeclaration.EContractCUType.eccutReservation,
             GData.GDeclaration.EContractCUType.eccutComm,
             GData.GDeclaration.EContractCUType.eccutRide

          Dim gDCComponent As GAbstractGDCComponent = GGlobal.MyGData.GetGDCComponentFromEnum(gContractCustomer.ContractType)
          If gDCComponent.FindContract(gContractCustomer.Contract_CompanyCode, gContractCustomer.Contract_Code, gContract) = False Then
            Return New ValidationView(False, GetExceptionString)
          End If
      End Select

      ' Contract types outside the cases above leave gContract as Nothing and are validated by the
      ' inherited service.
      If gContract Is Nothing Then
        Return MyBase.ValidatePriceCategory(login, shift, transaction, productOperation, priceCategory)
      End If


      Dim contractSalePriceList As New GCollectionGCodeAndCompany
      If gContract.GetSalePriceGroupeList(contractSalePriceList) = False Then
        Return New ValidationView(False, GetExceptionString)
      Else
        For Each contractCodeAndComp As GBasic.GCodeAndCompany In contractSalePriceList
          ' The category id is split into company and code and compared with each of the
          ' contract's sale price groups; the first match accepts the category.
          If contractCodeAndComp.CompanyCode = GBasic.GGBasic.GetCompanyCodeFromId(priceCategory.Id).Value AndAlso contractCodeAndComp.Code = GBasic.GGBasic.GetCodeFromId(priceCategory.Id).Value Then
            Return New ValidationView(True)

          End If

        Next
      End If

      ' No matching sale price group gives the same rejection text as the first check.
      Return New ValidationView(False, (GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, 0)))


    End Function

  End Class
End Namespace
