' Adapts product-level cash desk data to order transactions, choosing behaviour from the order
' mode that HelperModule reads off the transaction. In Capture mode, a printable ticket line gets
' a free "Media" list attribute, and any medium that maps to a known support is accepted with no
' mandatory extra products. In Print mode, the medium is forced to the configured order printing
' support as a single read-only choice, or else to the default offered by the root-namespace
' GProductAdditionalDataService. In Capture mode, attribute types come first from the B2C customer
' service and otherwise from the root-namespace service. Picture attributes are then locked and
' marked when the resolved customer has a photo.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Imports GCashDeskService.B2CCustomerFeature

Imports GBasic
Imports GData
Imports GSale
Imports GGCLient

Namespace OrderFeature

  Public Class GProductAdditionalDataService
    Inherits ProductAdditionalDataService

#Region "Localization and application right numbers"

    ' Localization  
    Private Enum LocalizationEnum
      MediumName = 0
    End Enum

    ' Application rights
    Private Enum RightEnum
      NegativeTariff = 0
    End Enum

#End Region
    ''' <summary>
    ''' Message domain used by FindMessage to resolve the localized medium label.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 31

    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

    Private Shared Function GetRight(ByVal login As LoginView, ByVal f As RightEnum) As Boolean
      Dim r As Boolean

      If login Is Nothing Then
        r = False
        Exit Function
      End If

      Dim gCashier As GData.GCashier
      gCashier = HelperModule.GetGCashier(login.UserId)
      If gCashier Is Nothing Then
        r = False
        Exit Function
      End If

      Select Case f
        Case RightEnum.NegativeTariff
          ' No right 
          r = False
          Exit Function
      End Select

    End Function
#Region "Singleton"

    Private Sub New()
    End Sub

    Private Shared _myInstance As GProductAdditionalDataService
    ''' <summary>
    ''' Shared singleton, created on the first read of MyInstance and reused after that.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance As GProductAdditionalDataService
      Get
        If _myInstance Is Nothing Then _myInstance = New GProductAdditionalDataService
        Return _myInstance
      End Get
    End Property

#End Region
    Public Overrides Function GetProductMedia(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As ListAttributeTypeView
      Dim transactionOrderMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
      If transactionOrderMode = HelperModule.OrderModeEnum.Capture Then
        ' When existing product attributes are being modified, no medium is offered.
        If HelperModule.IsProductAttributesModification(productOperation) Then
          Return Nothing
        End If
        ' Kiosk logins and missing logins get no medium choice.
        If login Is Nothing OrElse login.LoginMode = LoginModeEnum.Kiosk Then
          Return Nothing
        End If

        Dim ticket As GData.GTicket = HelperModule.GetTicketFrom(productOperation)
        ' Lines without a printable ticket get no medium. So do lines with a zero or negative
        ' quantity, such as a returned item with quantity -1.
        If ticket Is Nothing OrElse Not ticket.Printable.Value OrElse productOperation.Quantity <= 0 Then
          GoTo Nothing_Label
        End If
        ' A product whose id is a parent-child id gets a medium only if its linked ticket is
        ' printed apart.
        If GBasic.GGBasic.IsParentChildId(productOperation.ProductId) AndAlso Not HelperModule.IsLinkTicketPrintApart(productOperation) Then
          Return Nothing
        End If
        ' The attribute id "Media" is the key for this attribute. The list is left Nothing, and
        ' values outside a list are not authorized.
        Dim al As New ListAttributeTypeView
        al.Id = "Media"
        al.StringRepresentation = FindMessage(LocalizationEnum.MediumName)
        al.ValueOutsideListAuthorized = False
        al.List = Nothing
        Return al
      Else
        If transactionOrderMode = HelperModule.OrderModeEnum.Print Then
          Dim orderPrintTicket As GData.GTicket = HelperModule.GetTicketFrom(productOperation)
          ' Print mode uses the same printable, positive-quantity and parent-child tests as
          ' Capture mode.
          If Not orderPrintTicket Is Nothing AndAlso orderPrintTicket.Printable.Value AndAlso productOperation.Quantity > 0 Then
            If GBasic.GGBasic.IsParentChildId(productOperation.ProductId) AndAlso Not HelperModule.IsLinkTicketPrintApart(productOperation) Then
              Return Nothing
            End If

            Dim gSupport As New GData.GSupport
            ' FindSupport fills gSupport when the configured company code and code name an
            ' existing support. Its Boolean result picks between this branch and the fallback.
            If MyGData.FindSupport(MyGClient.CConfig.OPrintSupport_CompanyCode, MyGClient.CConfig.OrderPrintingSupport, gSupport) Then
              ' The item id joins the support's company code and code with FormatId, and the label
              ' is read from MyGData.
              Dim listItem As New ListItemView(GBasic.GGBasic.FormatId(gSupport.CompanyCode, gSupport.Code), MyGData.GetLabel(gSupport))
              Dim acceptCommercialBooklet As New ListAttributeTypeView
              acceptCommercialBooklet.Id = "Media"
              acceptCommercialBooklet.StringRepresentation = FindMessage(LocalizationEnum.MediumName)
              acceptCommercialBooklet.ValueOutsideListAuthorized = False
              acceptCommercialBooklet.DefaultValue = listItem
              ' Definit la list de valeurs
              acceptCommercialBooklet.List = New ListItemView() {listItem}
              ' Impose que la valeur soit rest en lecture seule
              acceptCommercialBooklet.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly
              Return acceptCommercialBooklet
            Else
              ' When no configured support is found, the root-namespace service supplies the
              ' attribute. Its list is then narrowed to that attribute's own default value and
              ' made read-only.
              Dim productAttributeMedia As ListAttributeTypeView = GCashDeskService.GProductAdditionalDataService.MyInstance.GetProductMedia(login, shift, transaction, productOperation)
              If Not productAttributeMedia Is Nothing Then
                ' Definit la list de valeurs
                productAttributeMedia.List = New ListItemView() {CType(productAttributeMedia.DefaultValue, ListItemView)}
                ' Impose que la valeur soit rest en lecture seule
                productAttributeMedia.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly
                Return productAttributeMedia
              End If
            End If
          End If
        End If
      End If
' Reached by the GoTo above and by every Print-mode or other-mode path that did not return.
Nothing_Label:
      Return Nothing
    End Function

    ''' <summary>
    ''' Only Capture mode answers here. All other modes return Nothing.
    ''' </summary>
    Public Overrides Function GetProductMediumMandatoryAdditionalProducts(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal medium As AttributeView) As ProductOperationView()
      If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then

        ' The medium value must be exactly a ListItemView, because GetType is compared for
        ' identity, so a derived type is rejected as well.
        If medium Is Nothing OrElse medium.Value Is Nothing OrElse medium.Value.GetType IsNot GetType(ListItemView) Then
          Return Nothing
        End If

        If HelperModule.IsProductAttributesModification(productOperation) Then
          Return Nothing
        End If

        Dim gMedium As GData.GSupport
        ' The list item id is resolved to a support. An unknown id yields Nothing rather than an
        ' empty array.
        gMedium = HelperModule.GetGSupport(CType(medium.Value, ListItemView).Id)
        If gMedium Is Nothing Then Return Nothing

        ' An empty array means a valid medium that requires no extra products.
        Return New ProductOperationView() {}
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' In Capture mode, any medium is accepted without checks. Other modes return Nothing.
    ''' </summary>
    Public Overrides Function SetProductMedium(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal medium As AttributeView) As ValidationView
      If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then
        Return New ValidationView(True)
      Else
        Return Nothing
      End If
    End Function

    Public Overrides Function GetProductAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As AttributeTypeView()
      If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then

        Dim client As GGCLient.GClient = Nothing

        Dim productAttributes As AttributeTypeView() = B2CCustomerFeature.GProductAdditionalDataService.MyInstance.GetProductAttributeTypes(login, shift, transaction, productOperation)
        If productAttributes IsNot Nothing AndAlso productAttributes.Length > 0 Then
          ' The customer already held from the sale attribute wins. Otherwise the customer is
          ' loaded from B2CCustomerId, split into company code and code. A failed load throws an
          ' ApplicationException with HelperModule's message.
          If B2CCustomerFeature.GProductAdditionalDataService.MyInstance.B2CCustomerFromSaleAttribute IsNot Nothing Then
            client = B2CCustomerFeature.GProductAdditionalDataService.MyInstance.B2CCustomerFromSaleAttribute
          ElseIf Not String.IsNullOrEmpty(productOperation.B2CCustomerId) Then
            client = New GGCLient.GClient
            If Not MyGClient.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(productOperation.B2CCustomerId), GBasic.GGBasic.GetCodeFromId(productOperation.B2CCustomerId), client) Then
              Throw New System.ApplicationException(HelperModule.GetExceptionString())
            End If
          End If
        Else
          ' On this path client stays Nothing, so every picture attribute keeps an empty,
          ' read-only default.
          productAttributes = GCashDeskService.GProductAdditionalDataService.MyInstance.GetProductAttributeTypes(login, shift, transaction, productOperation)
        End If

        If productAttributes IsNot Nothing AndAlso productAttributes.Length > 0 Then

          For Each productAttribute As AttributeTypeView In productAttributes
            If TypeOf (productAttribute) Is PictureAttributeTypeView Then
              Dim pictureAttribute As PictureAttributeTypeView = CType(productAttribute, PictureAttributeTypeView)
              ' Each picture attribute is first reset to an empty, read-only default. Only a
              ' matching customer photo changes it.
              pictureAttribute.DefaultValue = String.Empty
              pictureAttribute.AttributeValueRestrictions = AttributeValueRestrictionsEnum.ReadOnly

              ' The attribute id is split into company code and code for MapMoreInfoOnClient. A
              ' non-empty result means this attribute applies to the customer, and the default
              ' becomes "PhotoClient" only if a photo exists.
              If client IsNot Nothing AndAlso Not String.IsNullOrEmpty(MyGClient.MapMoreInfoOnClient(GBasic.GGBasic.GetCompanyCodeFromId(productAttribute.Id), GBasic.GGBasic.GetCodeFromId(productAttribute.Id), client)) Then
                If client.IsPhotoExist Then
                  pictureAttribute.DefaultValue = "PhotoClient"
                End If
              End If
            End If
          Next productAttribute

          ' The same array is returned with its picture attributes changed in place.
          Return productAttributes
        End If
      End If

      ' Reached outside Capture mode, or when both services returned no attributes.
      Return MyBase.GetProductAttributeTypes(login, shift, transaction, productOperation)
    End Function

  End Class

End Namespace
