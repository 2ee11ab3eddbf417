' Stand-in for the maker's GData library: GDataProxy, the records the host's ids name. An id is
' "company;code" (GGBasic.FormatId), with the usage as third part for tickets and validity
' categories; an info list item's id is the list's id and the item's id joined by ">".
Imports GBasic

Namespace GData

    Public NotInheritable Class GDataProxy

        Private Shared ReadOnly Property GD As GGData
            Get
                Return New GDGlobal().GD
            End Get
        End Property

        Private Shared Function Found(Of T)(ByVal ok As Boolean, ByVal record As T) As T
            Return If(ok, record, Nothing)
        End Function

        ''' <summary>
        ''' The ticket of a product id (company;code;usage) sold in a price group (any ticket
        ''' when the price group id is empty).
        ''' </summary>
        Public Shared Function GetTicket(ByVal priceGroupId As String, ByVal productId As String) As GTicket
            Return GetTicket(GGBasic.GetGCodeAndCompanyFromId(priceGroupId), New GTicketCodeUsage With {
                .CompanyCode = GGBasic.GetCompanyCodeFromId(productId).Value, .Code = GGBasic.GetCodeFromId(productId).Value,
                .Usage = GGBasic.GetValidityUnitFromId(productId).ToString()})
        End Function

        Public Shared Function GetTicket(ByVal priceGroup As GCodeAndCompany, ByVal ticket As GTicketCodeUsage) As GTicket
            Dim result As New GTicket
            If Not result.Find(ticket.CompanyCode, ticket.Code, ticket.Usage) Then Return Nothing
            If priceGroup Is Nothing OrElse String.IsNullOrEmpty(priceGroup.Code) Then Return result
            Dim link As New GPriceGroupTicket
            If Not link.FindBy("CompanyCode", priceGroup.CompanyCode, "PriceGroup_Code", priceGroup.Code, "Ticket_CompanyCode", result.CompanyCode,
                               "Ticket_Code", result.Code, "Ticket_MinUnit", result.MinUnit) Then Return Nothing
            Return result
        End Function

        Public Shared Function GetTicket(ByVal companyCode As Object, ByVal code As Object, ByVal usage As Object) As GTicket
            Dim result As New GTicket
            Return Found(result.Find(companyCode, code, usage), result)
        End Function

        Public Shared Function GetPriceGroup(ByVal priceGroupId As String) As GPriceGroup
            If String.IsNullOrEmpty(priceGroupId) Then Return Nothing
            Return GetPriceGroup(GGBasic.GetCompanyCodeFromId(priceGroupId), GGBasic.GetCodeFromId(priceGroupId))
        End Function

        Public Shared Function GetPriceGroup(ByVal companyCode As Object, ByVal code As Object) As GPriceGroup
            Dim result As New GPriceGroup
            Return Found(result.Find(companyCode, code), result)
        End Function

        Public Shared Function GetPaymentType(ByVal paymentTypeId As String) As GPaymentType
            Return GetPaymentType(GGBasic.GetCompanyCodeFromId(paymentTypeId), GGBasic.GetCodeFromId(paymentTypeId))
        End Function

        Public Shared Function GetPaymentType(ByVal companyCode As Object, ByVal code As Object) As GPaymentType
            Dim result As New GPaymentType
            Return Found(result.Find(companyCode, code), result)
        End Function

        Public Shared Function GetCurrency(ByVal currencyId As String) As GCurrency
            Dim result As New GCurrency
            ' A code alone (the currency code of a journal line) names the currency by its code.
            If GGBasic.GetCompanyCodeFromId(currencyId).Value = "" Then Return Found(result.FindBy("Code", GGBasic.GetCodeFromId(currencyId)), result)
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(currencyId), GGBasic.GetCodeFromId(currencyId)), result)
        End Function

        Public Shared Function GetCompany(ByVal companyId As String) As GCompany
            Dim result As New GCompany
            Return Found(result.Find(GGBasic.GetCodeFromId(companyId)), result)
        End Function

        Public Shared Function GetCashier(ByVal userId As String) As GCashier
            Dim result As New GCashier
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(userId), GGBasic.GetCodeFromId(userId)), result)
        End Function

        Public Shared Function GetCashDesk(ByVal cashDeskId As String) As GCashDesk
            Dim result As New GCashDesk
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(cashDeskId), GGBasic.GetCodeFromId(cashDeskId)), result)
        End Function

        Public Shared Function GetCashDeskModel(ByVal saleProfileId As String) As GCashDeskModel
            Dim result As New GCashDeskModel
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(saleProfileId), GGBasic.GetCodeFromId(saleProfileId)), result)
        End Function

        Public Shared Function GetContractCustomer(ByVal b2bCustomerId As String) As GContractCustomer
            Dim result As New GContractCustomer
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(b2bCustomerId), GGBasic.GetCodeFromId(b2bCustomerId)), result)
        End Function

        Public Shared Function GetCustomerType(ByVal consumerCategoryId As String) As GCustomerType
            Dim result As New GCustomerType
            Return Found(result.FindBy("CompanyCode", GGBasic.GetCompanyCodeFromId(consumerCategoryId), "Code", GGBasic.GetCodeFromId(consumerCategoryId)), result)
        End Function

        Public Shared Function GetProductType(ByVal productCategoryId As String) As GProductType
            Dim result As New GProductType
            Return Found(result.FindBy("CompanyCode", GGBasic.GetCompanyCodeFromId(productCategoryId), "Code", GGBasic.GetCodeFromId(productCategoryId)), result)
        End Function

        ''' <summary>
        ''' The validity unit of a validity category id (company;code;usage).
        ''' </summary>
        Public Shared Function GetUnit(ByVal validityCategoryId As String) As GUnit
            Dim result As New GUnit
            Return Found(GD.FindUnit(GGBasic.GetCompanyCodeFromId(validityCategoryId), GGBasic.GetCodeFromId(validityCategoryId), result), result)
        End Function

        Public Shared Function GetMoreInfo(ByVal attributeId As String) As GMoreInfo
            Dim result As New GMoreInfo
            Return Found(result.Find(GGBasic.GetCompanyCodeFromId(attributeId), GGBasic.GetCodeFromId(attributeId)), result)
        End Function

        Public Shared Function GetSupport(ByVal mediumId As String) As GSupport
            Return GetSupport(GGBasic.GetGCodeAndCompanyFromId(mediumId))
        End Function

        Public Shared Function GetSupport(ByVal support As GCodeAndCompany) As GSupport
            Dim result As New GSupport
            Return Found(result.Find(support.CompanyCode, support.Code), result)
        End Function

        ''' <summary>
        ''' The group of an id: company;code, or company;type;code.
        ''' </summary>
        Public Shared Function GetGroup(ByVal groupId As String) As GGroup
            Dim parts = If(groupId, "").Split(";"c)
            Dim result As New GGroup
            If parts.Length = 2 Then Return Found(result.FindBy("CompanyCode", parts(0), "Code", parts(1)), result)
            If parts.Length <> 3 Then Return Nothing
            Return Found(GD.FindGroup(parts(0), parts(1), parts(2), result), result)
        End Function

        ''' <summary>
        ''' The item of an id "list company;list code>item company;item code".
        ''' </summary>
        Public Shared Function GetInfoListItem(ByVal infoListItemId As String) As GInfoListItem
            Dim result As New GInfoListItem
            Return Found(GD.FindInfoListItem(GGBasic.GetChildCompanyCodeFromId(infoListItemId), GGBasic.GetParentCodeFromId(infoListItemId),
                                             GGBasic.GetChildCodeFromId(infoListItemId), result), result)
        End Function

    End Class

End Namespace
