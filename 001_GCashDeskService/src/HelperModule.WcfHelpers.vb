' Bridges the WCF service view objects (product lines, transactions, list items, logins) and the G
' data, sale and client layers, and is compiled only when SERVERPROVIDER is "WCF". It finds the
' link quantity and flags that tie a split child ticket to its parent product. It converts
' more-info attribute values between objects and strings in both directions, and validates them
' through that string form. It works out a transaction's order mode and its B2B contract customer,
' and builds the delivery-note property flags for each invoice report. The lookups go through the
' shared GGlobal.MyGData, MyGSale and MyGClient instances.
#If (SERVERPROVIDER = "WCF") Then
Imports Skidata.CashDeskServices
Imports Skidata.CRMServices
Imports Skidata.Services

Partial Module HelperModule

#Region "Declarations"


#End Region

#Region "Methods"

    ''' <summary>
    ''' facilitates management of the quantity for splittable void tickets
    ''' </summary>
    ''' <param name="productOperation">The operation to check</param>
    ''' <param name="quantity">A new quantity value if other products needs to be added.</param>
    ''' <returns>False if productOperation doesn't need to be added in a bigger quantity</returns>
    Friend Function GetAdditionalProductLinks(ByVal productOperation As ProductOperationView, ByRef quantity As Short, ByRef useSameValidity As Boolean, ByRef linkTicketType As GData.GDeclaration.ELinkTicketType,
                                              ByRef sameSupport As Boolean, ByRef isFree As Boolean, ByRef hasMoreInfo As Boolean) As Boolean

        ' Filled by each FindFirst/FindNext call; it reaches the caller's quantity only when a
        ' link matches.
        Dim linkQuantity As Short

        ' A Nothing operation, or a product id that is not a parent-child id, returns False and
        ' leaves every ByRef argument untouched.
        If productOperation IsNot Nothing Then
            If GBasic.GGBasic.IsParentChildId(productOperation.ProductId) Then

                ' The price group may be Nothing; in that case the parent ticket is looked up with
                ' a Nothing price group id and the link search below is not limited to a price
                ' group.
                Dim gPriceGroup As GData.GPriceGroup = GetGPriceGroup(productOperation.PriceCategoryId)

                ' gTicket is the line's own ticket, and each link child is compared against it.
                Dim gTicket As GData.GTicket = GetTicketFrom(productOperation)

                Dim priceGroupId As String = Nothing

                If gPriceGroup IsNot Nothing Then
                    priceGroupId = GBasic.GGBasic.FormatId(gPriceGroup.CompanyCode, gPriceGroup.Code)
                End If

                ' The parent ticket id is rebuilt from the parent company code, code and validity
                ' unit held inside the parent-child product id.
                Dim gTicketParent As GData.GTicket = GetGTicket(priceGroupId, GBasic.GGBasic.FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(productOperation.ProductId),
                                                                                                     GBasic.GGBasic.GetParentCodeFromId(productOperation.ProductId),
                                                                                                     GBasic.GGBasic.GetParentValidityUnitFromId(productOperation.ProductId)))

                If gTicketParent IsNot Nothing Then

                    Dim gTicketChild As New GData.GTicket
                    Dim linkTicket As GData.GDeclaration.ELinkTicketType = Nothing
                    Dim sameSupportBoolean As GBasic.GBBoolean = New GBasic.GBBoolean()
                    Dim freeBoolean As GBasic.GBBoolean = New GBasic.GBBoolean()
                    Dim useSameValidityBoolean As GBasic.GBBoolean = New GBasic.GBBoolean()
                    Dim hasMoreInfoBoolean As GBasic.GBBoolean = New GBasic.GBBoolean
                    Dim additionalBoolean As GBasic.GBBoolean = New GBasic.GBBoolean

                    Dim ok As Boolean

                    ' The InPG and plain variants walk different link lists, so the FindNext call
                    ' in the loop must use the same variant as the FindFirst call chosen here, or
                    ' the iteration would mix lists.
                    If gPriceGroup IsNot Nothing Then
                        ok = gTicketParent.FindFirstLinkTicketInPG(gPriceGroup, gTicketChild, linkTicket, sameSupportBoolean, freeBoolean, useSameValidityBoolean, linkQuantity, hasMoreInfoBoolean, additionalBoolean)
                    Else
                        ok = gTicketParent.FindFirstLinkTicket(gTicketChild, linkTicket, sameSupportBoolean, freeBoolean, useSameValidityBoolean, linkQuantity, hasMoreInfoBoolean, additionalBoolean)
                    End If
                    ' Iterates the parent's links in the order the Find methods return them, until
                    ' one matches or the search returns False.
                    While ok
                        ' A link matches on the same company code and code, and either its
                        ' use-same-validity flag is set or its MinUnit equals the line ticket's.
                        ' Example: a link to the same ticket with MinUnit 1, against a line ticket
                        ' with MinUnit 2, matches only when useSameValidity is True.
                        If gTicketChild.CompanyCode.Value = gTicket.CompanyCode.Value AndAlso gTicketChild.Code.Value = gTicket.Code.Value AndAlso (useSameValidityBoolean.Value Or gTicketChild.MinUnit = gTicket.MinUnit) Then
                            ' The first matching link wins; later links with the same ticket are
                            ' never read.
                            quantity = linkQuantity
                            useSameValidity = useSameValidityBoolean.Value
                            linkTicketType = linkTicket
                            sameSupport = sameSupportBoolean.Value
                            isFree = freeBoolean.Value
                            hasMoreInfo = hasMoreInfoBoolean.Value
                            Return True
                        Else
                            If gPriceGroup IsNot Nothing Then
                                ok = gTicketParent.FindNextLinkTicketInPG(gTicketChild, linkTicket, sameSupportBoolean, freeBoolean, useSameValidityBoolean, linkQuantity, hasMoreInfoBoolean, additionalBoolean)
                            Else
                                ok = gTicketParent.FindNextLinkTicket(gTicketChild, linkTicket, sameSupportBoolean, freeBoolean, useSameValidityBoolean, linkQuantity, hasMoreInfoBoolean, additionalBoolean)
                            End If
                        End If
                    End While
                End If
            End If
        End If
        ' Reached when no link matched or no parent ticket was found; the ByRef outputs keep the
        ' values the caller passed in.
        Return False

    End Function

    ''' <summary>
    ''' Produces the string form that GMoreInfo validation and storage use, chosen by the
    ''' attribute's MIType. It returns an empty string when moreInfo or value is Nothing, or when
    ''' the type has no case below. The CDate, CInt, CLng, CULng and CBool conversions raise
    ''' InvalidCastException when the value cannot convert.
    ''' </summary>
    Friend Function FormatMoreInfoValueToString(ByVal moreInfo As GData.GMoreInfo, ByVal value As Object) As String
        Dim valueString As String = String.Empty
        If moreInfo IsNot Nothing AndAlso value IsNot Nothing Then
            Select Case moreInfo.MIType
                Case GData.GDeclaration.EMoreInfoType.Date, GData.GDeclaration.EMoreInfoType.DateTime
                    valueString = GData.GMoreInfo.GetStringValue(CDate(value), moreInfo.MIType)
                Case GData.GDeclaration.EMoreInfoType.Int32
                    valueString = GData.GMoreInfo.GetStringValue(CInt(value))
                Case GData.GDeclaration.EMoreInfoType.Int64
                    valueString = GData.GMoreInfo.GetStringValue(CLng(value))
                Case GData.GDeclaration.EMoreInfoType.UInt64
                    valueString = GData.GMoreInfo.GetStringValue(CULng(value))
                Case GData.GDeclaration.EMoreInfoType.InfoList, GData.GDeclaration.EMoreInfoType.Period
                    ' A ListItemView comes from FormatMoreInfoValueToObject, whose Id is built
                    ' with FormatId, so only the code part is kept. That code is what the reverse
                    ' lookup by code expects.
                    If TypeOf value Is ListItemView Then
                        valueString = GBasic.GGBasic.GetCodeFromId(DirectCast(value, ListItemView).Id).Value
                    Else
                        valueString = GData.GMoreInfo.GetStringValue(CStr(value))
                    End If
                Case GData.GDeclaration.EMoreInfoType.Bool
                    valueString = GData.GMoreInfo.GetStringValue(CBool(value))
                Case GData.GDeclaration.EMoreInfoType.String, GData.GDeclaration.EMoreInfoType.Customer
                    valueString = GData.GMoreInfo.GetStringValue(CStr(value))
            End Select
        End If
        Return valueString
    End Function

    ''' <summary>
    ''' The reverse of FormatMoreInfoValueToString. It returns Nothing for a Nothing attribute, an
    ''' empty string, a failed parse or a failed list lookup. Otherwise it returns a typed value, a
    ''' String, or a ListItemView whose label comes from the data layer.
    ''' </summary>
    Friend Function FormatMoreInfoValueToObject(ByVal moreInfo As GData.GMoreInfo, ByVal valueString As String) As Object
        Dim result As Object = Nothing
        If moreInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(valueString) Then
            Select Case moreInfo.MIType
                Case GData.GDeclaration.EMoreInfoType.Date, GData.GDeclaration.EMoreInfoType.DateTime
                    Dim pDate As Date
                    If GData.GMoreInfo.GetValue(valueString, moreInfo.MIType, pDate) Then
                        result = pDate
                    End If
                Case GData.GDeclaration.EMoreInfoType.Int32
                    Dim pInt32 As Integer
                    If GData.GMoreInfo.GetValue(valueString, pInt32) Then
                        result = pInt32
                    End If
                Case GData.GDeclaration.EMoreInfoType.Int64
                    Dim pInt64 As Int64
                    If GData.GMoreInfo.GetValue(valueString, pInt64) Then
                        result = pInt64
                    End If
                Case GData.GDeclaration.EMoreInfoType.UInt64
                    Dim puint64 As UInt64
                    If GData.GMoreInfo.GetValue(valueString, puint64) Then
                        result = puint64
                    End If
                Case GData.GDeclaration.EMoreInfoType.InfoList
                    Dim pinfoListItem As New GData.GInfoListItem
                    ' The info list item is searched by its code within the list named by the
                    ' attribute's InfoList company and code.
                    If GGlobal.MyGData.FindInfoListItem(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, New GBasic.GBString(valueString), pinfoListItem) Then
                        Dim pListItemView As New ListItemView
                        pListItemView.Id = GBasic.GGBasic.FormatId(pinfoListItem.CompanyCode, pinfoListItem.Code)
                        pListItemView.StringRepresentation = GGlobal.MyGData.GetLabel(pinfoListItem)
                        result = pListItemView
                    Else
                        ' With FreeEdit, text that matches no list item passes through as a plain
                        ' String. Callers may therefore receive either a String or a ListItemView
                        ' for an InfoList attribute.
                        If moreInfo.FreeEdit.Value Then
                            result = valueString
                        End If
                    End If
                Case GData.GDeclaration.EMoreInfoType.Period
                    Dim pPeriodType As New GData.GPeriodType
                    ' Period lookups always use the month calendar type and have no free-edit
                    ' fallback, so an unknown period code gives Nothing.
                    If GGlobal.MyGData.FindPeriodType(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, GData.GDeclaration.ECalendarType.Month, New GBasic.GBString(valueString), pPeriodType) Then
                        Dim pListItemView As New ListItemView
                        pListItemView.Id = GBasic.GGBasic.FormatId(pPeriodType.CompanyCode, pPeriodType.Code)
                        pListItemView.StringRepresentation = GGlobal.MyGData.GetLabel(pPeriodType)
                        result = pListItemView
                    End If
                Case GData.GDeclaration.EMoreInfoType.Bool
                    Dim pBool As Boolean
                    If GData.GMoreInfo.GetValue(valueString, pBool) Then
                        result = pBool
                    End If
                Case GData.GDeclaration.EMoreInfoType.String
                    result = valueString
                ' Customer values are never turned back into objects, even though the string
                ' conversion accepts them.
                Case GData.GDeclaration.EMoreInfoType.Customer
                    result = Nothing
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Validates by converting the value to its string form first, then asking the attribute to
    ''' check that string. Each failure status maps to a localized message, and any status not
    ''' listed below leaves the result Nothing. moreInfo must not be Nothing, because
    ''' IsValidStringValue is called on it directly.
    ''' </summary>
    Friend Function ValidateAttributeValue(ByVal moreInfo As GData.GMoreInfo, ByVal value As Object) As ValidationView
        Dim result As ValidationView = Nothing
        Dim valueString As String = FormatMoreInfoValueToString(moreInfo, value)
        Select Case moreInfo.IsValidStringValue(valueString)
            Case GData.GMoreInfo.EMIValidationStatus.ErrorOnCast
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationInvalidCast))
            Case GData.GMoreInfo.EMIValidationStatus.ErrorStringLenghtGreaterThanMaxLen
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationLenghtGreaterThanMax))
            Case GData.GMoreInfo.EMIValidationStatus.ErrorStringLenghtSmallerThanMinLen
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationLengthLowerThanMin))
            Case GData.GMoreInfo.EMIValidationStatus.ErrorValueGreaterThanMaxVal
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationValueGreaterThanMax))
            Case GData.GMoreInfo.EMIValidationStatus.ErrorValueSmallerThanMinVal
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationValueLowerThanMin))
            Case GData.GMoreInfo.EMIValidationStatus.ValueNotInList
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationValueNotInList))
            Case GData.GMoreInfo.EMIValidationStatus.ValueNotMatchingRegExp
                result = New ValidationView(False, FindMessage(LocalizationEnum.AttributeValidationValueNotMatchRegExp))
            Case GData.GMoreInfo.EMIValidationStatus.Valid
                result = New ValidationView(True)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' A non-empty OrderId means Capture, with no lookup. Otherwise the sale operation behind the
    ''' numeric transaction id must exist and carry both order codes. In that case the result is
    ''' BasketFiller for a basket-filler or quote order, and Print for anything else. Every other
    ''' case, including a non-numeric id, gives None.
    ''' </summary>
    Friend Function GetTransactionOrderMode(ByVal transaction As TransactionView) As OrderModeEnum
        If transaction IsNot Nothing AndAlso Not String.IsNullOrEmpty(transaction.OrderId) Then
            Return OrderModeEnum.Capture
        Else
            Dim gSOperation As New GSale.GSOperation
            Dim iTransactionId As Integer
            If transaction IsNot Nothing AndAlso Integer.TryParse(transaction.Id, iTransactionId) AndAlso GGlobal.MyGSale.FindSOperationTransaction(iTransactionId, gSOperation) AndAlso
                 Not String.IsNullOrEmpty(gSOperation.OrderCode.Value) AndAlso Not String.IsNullOrEmpty(gSOperation.OrderCompanyCode.Value) Then
                Dim order As New GGCLient.GOrder
                ' The Basket table is searched first, and WashBasket only when the order is not
                ' found there.
                If order.Find(GGCLient.GDeclaration.EOrderWorkTable.Basket, gSOperation.OrderCompanyCode, gSOperation.OrderCode) OrElse order.Find(GGCLient.GDeclaration.EOrderWorkTable.WashBasket, gSOperation.OrderCompanyCode, gSOperation.OrderCode) Then
                    If order.IsBasketFiller OrElse order.IsQuote.Value Then
                        Return OrderModeEnum.BasketFiller
                    End If
                End If
                ' Also reached when the order is found in neither table, so a missing order still
                ' yields Print.
                Return OrderModeEnum.Print
            Else
                Return OrderModeEnum.None
            End If
        End If
    End Function

    ''' <summary>
    ''' B2BCustomerId is only tested for being non-empty. The customer returned comes from the sale
    ''' operation's company code and contract customer code, not from that id.
    ''' </summary>
    Friend Function GetB2BCustomerFromTransaction(ByVal transaction As TransactionView) As GData.GContractCustomer
        If transaction IsNot Nothing Then
            If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
                Dim gSOperation As New GSale.GSOperation
                ' Unlike GetTransactionOrderMode, this uses Integer.Parse, so a non-numeric
                ' transaction Id raises an exception instead of returning Nothing.
                If GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), gSOperation) Then
                    Return GetGContractCustomer(GBasic.GGBasic.FormatId(gSOperation.CompanyCode, gSOperation.ContractCustomerCode))
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds the delivery-note property flags for the chosen invoice report. A valid contract
    ''' customer's own setting comes first; otherwise, for the standard and reduced reports, the
    ''' flags are assembled from the login's current preference. Report ids not listed fall through
    ''' to the final return with the customer's value, or Nothing.
    ''' </summary>
    Friend Function GetInvoicePreference(ByVal login As LoginView, ByVal contractCustomer As GData.GContractCustomer, ByVal invoiceReport As InvoiceReportView) As GData.GDeclaration.EDeliveryNoteProperties
        Dim preference As Skidata.ConfiguratorServices.PreferenceView
        Dim dnp As GData.GDeclaration.EDeliveryNoteProperties = Nothing
        ' The customer's setting counts only when its DeliveryNoteValid flag is set; otherwise dnp
        ' stays Nothing until a report case fills it.
        If contractCustomer IsNot Nothing AndAlso contractCustomer.DeliveryNoteValid.Value Then
            ' BigDeliveryNote is taken when it evaluates True, otherwise SmallDeliveryNote.
            If contractCustomer.BigDeliveryNote Then
                dnp = contractCustomer.BigDeliveryNote
            Else
                dnp = contractCustomer.SmallDeliveryNote
            End If
        End If
        Select Case invoiceReport.Id
            ' The B2B customer invoice returns the customer's flags unchanged, or Nothing when the
            ' customer is missing or invalid.
            Case _cB2BCustomerInvoiceId
                Return dnp
            ' The order invoice replaces any customer value with the client configuration's big or
            ' small order-invoice setting, then reaches the final return.
            Case _cOrderInvoiceId
                If GGlobal.MyGClient.CConfig.BigOrderInvoice Then
                    dnp = GGlobal.MyGClient.CConfig.BigOrderInvoice
                Else
                    dnp = GGlobal.MyGClient.CConfig.SmallOrderInvoice
                End If
            Case _cStandardInvoiceId
                ' A non-empty customer setting wins outright; the preference flags below are used
                ' only when it is Nothing.
                If dnp Then
                    Return dnp
                Else
                    ' A Nothing preference leaves dnp as Nothing, so no properties are returned.
                    preference = GetCurrentPreference(login)
                    If preference IsNot Nothing Then
                        If preference.InvoiceCorporateName Then
                            ' Each enabled preference adds one flag, so the result is the union of
                            ' every enabled option.
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CorporateName
                        End If
                        If preference.InvoiceCompanyLogo Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompanyLogo
                        End If
                        If preference.InvoiceCompanyAddress Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompagnyAddress
                        End If
                        If preference.InvoiceCompanySIRET Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompanySIRET
                        End If
                        If preference.InvoiceTaxId Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.TaxId
                        End If
                        If preference.InvoiceAddressee Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.Addressee
                        End If
                        If preference.InvoiceOverwriteAddress Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.OverWrittingAddress
                        End If
                        If preference.InvoiceKeycardSerialOnEachLine Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.KeyCardSerialNumber
                        End If
                        If preference.InvoiceShowOnCreditInformation Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.HotelPaymentsDetails
                        End If
                        If preference.InvoiceConfirmation Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.Confirmation
                        End If
                        ' The delivery-mode flags map across as written: Email adds NoPrint, Print
                        ' adds NoMail and Portal adds NoPortal. Example: a delivery mode of Email
                        ' plus Print gives NoPrint plus NoMail.
                        If preference.InvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Email) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoPrint
                        End If
                        If preference.InvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Print) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoMail
                        End If
                        If preference.InvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Portal) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoPortal
                        End If
                    End If
                    Return dnp
                End If
            ' The reduced invoice follows the same rules as the standard one but reads the
            ' S-prefixed preference members, and it returns through the final line.
            Case _cReducedInvoiceId
                If dnp Then
                    Return dnp
                Else
                    preference = GetCurrentPreference(login)
                    If preference IsNot Nothing Then
                        If preference.SInvoiceCorporateName Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CorporateName
                        End If
                        If preference.SInvoiceCompanyLogo Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompanyLogo
                        End If
                        If preference.SInvoiceCompanyAddress Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompagnyAddress
                        End If
                        If preference.SInvoiceCompanySIRET Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.CompanySIRET
                        End If
                        If preference.SInvoiceTaxId Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.TaxId
                        End If
                        If preference.SInvoiceAddressee Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.Addressee
                        End If
                        If preference.SInvoiceOverwriteAddress Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.OverWrittingAddress
                        End If
                        If preference.SInvoiceKeycardSerialOnEachLine Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.KeyCardSerialNumber
                        End If
                        If preference.SInvoiceShowOnCreditInformation Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.HotelPaymentsDetails
                        End If
                        If preference.SInvoiceConfirmation Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.Confirmation
                        End If
                        If preference.SInvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Email) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoPrint
                        End If
                        If preference.SInvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Print) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoMail
                        End If
                        If preference.SInvoiceDeliveryMode.HasFlag(Skidata.ConfiguratorServices.InvoiceDeliveryModeEnum.Portal) Then
                            dnp = dnp Or GData.GDeclaration.EDeliveryNoteProperties.NoPortal
                        End If
                    End If
                End If
        End Select
        ' Reached by the order and reduced invoice cases and by any unlisted report id.
        Return dnp
    End Function

#End Region

End Module
#End If
