' Sets the static caption text objects of Crystal Reports to localized strings from FindMessage.
' Some captions vary with the operation type or the concrete report class. Other helpers build a
' UserView from a cashier and rebuild GSOperation objects from view data once the operation id is
' found through GGlobal.MyGSale. One checks product operation source parameters, one formats
' attribute type descriptions, and one decides whether a linked product ticket prints apart by
' walking the link tickets of its parent ticket. The label methods overwrite design-time text, so
' they must run before the report is rendered.
Imports GBasic
Imports System.Data.SqlClient
Imports GBasicData
Imports CrystalDecisions.Shared
Imports GBasicCS
Imports GGCardSystem.GGCardSystem
Imports GGUISale.GGUISale
Imports GReport.GGReport
Imports System.Drawing.Printing
Imports GSDControl
Imports GDriverFactory.GDriverFactory
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports Skidata.Internationalization
Imports GPLApplication
Imports GKDLibCS.Tools
Imports GBasicCS.CommonTools
Imports GSale.GSale
Imports GSale
Imports SkiData.Resources.CashDeskServices
Imports SkiData.Resources
Imports Skidata.Windows.Forms

Partial Module HelperModule

    ''' <summary>
    ''' Every caption is reached by name through ReportObjects and cast to TextObject, so the report
    ''' must contain each named object as a text object. A failed lookup or cast propagates out of
    ''' the method and leaves the remaining captions unset.
    ''' </summary>
    Friend Sub ViewOperationLabel(ByVal report As ViewOperation, ByVal operationType As GSale.GDeclaration.EOperation, ByVal deposit As Boolean)
        ' These generic captions are written first on purpose, because the cancel branch below
        ' overwrites CashDesk and FirstTicketNumber. Moving these lines after that block would
        ' lose the cancellation wording.
        CType(report.ReportDefinition.ReportObjects("Identification"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Identification)
        CType(report.ReportDefinition.ReportObjects("CashDesk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CashDesk)
        CType(report.ReportDefinition.ReportObjects("SaleProfile"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SaleProfile)
        CType(report.ReportDefinition.ReportObjects("Cashier"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Cashier)
        CType(report.ReportDefinition.ReportObjects("OperationType"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.OperationType)

        ' OperationTypeString gets one of two captions. The link operation caption is used when
        ' MyGSale classifies the operation as a link operation, and the main sale caption
        ' otherwise.
        If GGlobal.MyGSale.IsLinkOperation(operationType) Then
            CType(report.ReportDefinition.ReportObjects("OperationTypeString"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.LinkedSaleOperation)
        Else
            CType(report.ReportDefinition.ReportObjects("OperationTypeString"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.MainSaleOperation)
        End If

        CType(report.ReportDefinition.ReportObjects("TransactionNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.TransactionNumber)
        CType(report.ReportDefinition.ReportObjects("OperationNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.OperationNumber)
        CType(report.ReportDefinition.ReportObjects("OperationDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.OperationDate)
        CType(report.ReportDefinition.ReportObjects("FirstTicketNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FirstTicketNumber)
        ' For cancellations the cash desk caption becomes the cancellation cash desk, a second
        ' SaleCashDesk caption is filled, and the ticket caption switches to the cancelled first
        ' ticket. The report must therefore contain SaleCashDesk whenever a cancel operation is
        ' shown.
        If GGlobal.MyGSale.IsCancelOperation(operationType) Then
            CType(report.ReportDefinition.ReportObjects("CashDesk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CancellationCashDesk)
            CType(report.ReportDefinition.ReportObjects("SaleCashDesk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SaleCashDesk)
            CType(report.ReportDefinition.ReportObjects("FirstTicketNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CancelledFirstTicket)
        End If

        CType(report.ReportDefinition.ReportObjects("Features"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Features)
        CType(report.ReportDefinition.ReportObjects("B2BCustomer"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.B2BCustomer)
        CType(report.ReportDefinition.ReportObjects("B2BVoucher"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Voucher)
        CType(report.ReportDefinition.ReportObjects("OrderCode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.OrderCode)
        CType(report.ReportDefinition.ReportObjects("B2CCustomer"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.B2CCustomer)
        '****************
        '* Product table
        '****************
        Select Case operationType
            ' Rent, sale-and-rent and free product operations head the main table with the product
            ' caption.
            Case GSale.GDeclaration.EOperation.cCiRent, GSale.GDeclaration.EOperation.cCoSaleRent, GSale.GDeclaration.EOperation.cCoRent, GSale.GDeclaration.EOperation.cRentAndCash, GSale.GDeclaration.EOperation.cCiSaleRent, GSale.GDeclaration.EOperation.cSaleRentAndCash, GSale.GDeclaration.EOperation.cCoSaleFreeProduct, GSale.GDeclaration.EOperation.cSaleFreeProductAndCash
                CType(report.ReportDefinition.ReportObjects("MainLabel"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Product)
            ' Deposit operations head the same column with the payment type caption instead.
            Case GSale.GDeclaration.EOperation.cCiDeposit, GSale.GDeclaration.EOperation.cCoDeposit
                CType(report.ReportDefinition.ReportObjects("MainLabel"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PaymentType)
        End Select

        CType(report.ReportDefinition.ReportObjects("Quantity"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Quantity)
        CType(report.ReportDefinition.ReportObjects("PrintedQuantity"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PrintedQuantity)
        CType(report.ReportDefinition.ReportObjects("IssuingMedium"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.IssuingMedium)
        CType(report.ReportDefinition.ReportObjects("PriceCategory"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PriceCategory)
        CType(report.ReportDefinition.ReportObjects("UnitPrice"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.UnitPrice)
        CType(report.ReportDefinition.ReportObjects("CurrencyAmount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CurrencyAmount)
        CType(report.ReportDefinition.ReportObjects("Amount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Amount)
        CType(report.ReportDefinition.ReportObjects("AdditionalProductAmount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AdditionalProductAmount)
        CType(report.ReportDefinition.ReportObjects("TaxRate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.TaxRate)
        CType(report.ReportDefinition.ReportObjects("ValidityLabel"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Validity)
        CType(report.ReportDefinition.ReportObjects("NumberOfUnitLabel"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.NumberOfUnit)
        CType(report.ReportDefinition.ReportObjects("AdditionalData"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AdditionalData)
        ' This caption lives in the ProductLinkReport subreport, so it is reached through
        ' Subreports, and that subreport must exist in the report.
        CType(report.Subreports("ProductLinkReport").ReportDefinition.ReportObjects("AdditionalProducts"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AdditionalProducts)
        ' The product and payment sections both show the same localized additional attributes
        ' caption.
        CType(report.ReportDefinition.ReportObjects("ProductAdditionalAttributes"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AdditionalAttributes)
        CType(report.ReportDefinition.ReportObjects("PaymentAdditionalAttributes"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AdditionalAttributes)
    End Sub

    ''' <summary>
    ''' Set identification labels for the specified report.
    ''' </summary>
    ''' <param name="report">Report to modify.</param>
    Friend Sub ViewIdentificationLabels(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        CType(report.ReportDefinition.ReportObjects("Identification"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Identification)
        CType(report.ReportDefinition.ReportObjects("CashDesk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CashDesk)
        CType(report.ReportDefinition.ReportObjects("SaleProfile"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SaleProfile)
        CType(report.ReportDefinition.ReportObjects("Cashier"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Cashier)
        CType(report.ReportDefinition.ReportObjects("Shift"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Shift)
        CType(report.ReportDefinition.ReportObjects("FirstOperationDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FirstOperationDate)
        CType(report.ReportDefinition.ReportObjects("LastOperationDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.LastOperationDate)
        ' FirstOperationDate2 and LastOperationDate2 are optional second copies of the date
        ' captions. Any exception while setting them is swallowed, so reports without them still
        ' get the other labels. The remaining captions are unguarded.
        Try
            CType(report.ReportDefinition.ReportObjects("FirstOperationDate2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FirstOperationDate)
        Catch e As Exception

        End Try
        Try
            CType(report.ReportDefinition.ReportObjects("LastOperationDate2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.LastOperationDate)
        Catch e As Exception

        End Try
        CType(report.ReportDefinition.ReportObjects("AccountingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AccountingDate)
    End Sub

    ''' <summary>
    ''' Sets the column headers of the log file report. Several objects take a differently named
    ''' message: PrintedColumn shows ProductionColumn, TicketNumberColumn shows FirstTicketNumber
    ''' and UserColumn shows SupervisorColumn.
    ''' </summary>
    Friend Sub ViewLogFileColumns(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        CType(report.ReportDefinition.ReportObjects("HourColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.HourColumn)
        CType(report.ReportDefinition.ReportObjects("PrintedColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.ProductionColumn)
        CType(report.ReportDefinition.ReportObjects("ProductLabelColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.ProductColumn)
        CType(report.ReportDefinition.ReportObjects("PriceCategoryColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PriceCategoryColumn)
        CType(report.ReportDefinition.ReportObjects("ValidityColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Validity)
        CType(report.ReportDefinition.ReportObjects("TicketNumberColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FirstTicketNumber)
        CType(report.ReportDefinition.ReportObjects("B2CCustomerColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.B2CCustomerColumn)
        CType(report.ReportDefinition.ReportObjects("UnitPriceColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.UnitPrice)
        CType(report.ReportDefinition.ReportObjects("AmountColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.AmountColumn)
        CType(report.ReportDefinition.ReportObjects("UserColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SupervisorColumn)
    End Sub

    ''' <summary>
    ''' Fills column headers shared by several report classes. The SaleDateColumn and
    ''' CancelledFirstTicketColumn objects are only touched when the runtime type is B2BSalesReport
    ''' or CancellationsReport respectively.
    ''' </summary>
    Friend Sub ViewColumnLabel(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If TypeOf report Is B2BSalesReport Then
            CType(report.ReportDefinition.ReportObjects("SaleDateColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SaleDate)
        End If
        CType(report.ReportDefinition.ReportObjects("ProductsColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Product)
        CType(report.ReportDefinition.ReportObjects("PriceCategoryColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PriceCategory)
        CType(report.ReportDefinition.ReportObjects("QuantityColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Quantity)
        CType(report.ReportDefinition.ReportObjects("UnitPriceColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.UnitPrice)

        If TypeOf report Is CancellationsReport Then
            CType(report.ReportDefinition.ReportObjects("CancelledFirstTicketColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CancelledFirstTicketColumn)
        End If

        ' AmountColumn uses the plain Amount message here, unlike the log file report, which uses
        ' AmountColumn.
        CType(report.ReportDefinition.ReportObjects("AmountColumn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Amount)
    End Sub
    Friend Sub ViewAmountLabel(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        ' The localized colon is appended to the grand total caption, so the message itself
        ' carries no punctuation.
        CType(report.ReportDefinition.ReportObjects("GrandTotal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) + LocalizedText.Colon
    End Sub

    ''' <summary>
    ''' The UserView gets an id formatted from the cashier's company code and code, the display
    ''' label from GData, and the raw code value. The cashier must not be Nothing.
    ''' </summary>
    Friend Function GetUserViewFrom(ByVal cashier As GData.GCashier) As UserView
        Return New Skidata.Services.UserView(FormatId(cashier.CompanyCode, cashier.Code), GGlobal.MyGData.GetLabel(cashier), cashier.Code.Value)
    End Function

    ''' <summary>
    ''' Returns Nothing when the view is Nothing, its Id does not parse as a Double, or MyGSale
    ''' finds no operation with that id. AndAlso short-circuits, so Id is never read on a null view.
    ''' </summary>
    Friend Function GetSOperationFromDatabase(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView) As GSOperation

        Dim soperation As New GSOperation
        Dim gsoperationId As Double
        ' FindSOperation serves only as an existence check. The object it fills into soperation is
        ' not returned; the result is rebuilt by GetGSOperationFrom from the login, shift,
        ' transaction and product operation views.
        If productOperation IsNot Nothing AndAlso Double.TryParse(productOperation.Id, gsoperationId) AndAlso GGlobal.MyGSale.FindSOperation(gsoperationId, soperation) Then
            'get gsoperation
            Return GetGSOperationFrom(login, shift, transaction, productOperation)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Payment counterpart of the overload above. It passes no shift, and it returns Nothing on the
    ''' same three conditions: null view, non-numeric id, or no matching operation.
    ''' </summary>
    Friend Function GetSOperationFromDatabase(ByVal login As LoginView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView) As GSOperation
        Dim soperation As New GSOperation
        Dim gsoperationId As Double
        If paymentOperation IsNot Nothing AndAlso Double.TryParse(paymentOperation.Id, gsoperationId) AndAlso GGlobal.MyGSale.FindSOperation(gsoperationId, soperation) Then
            'get gsoperation
            Return GetGSOperationFrom(login, transaction, paymentOperation)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True as soon as any source parameter id equals cProductAttributesModification. A
    ''' Nothing operation, a Nothing array or an empty array all give False.
    ''' </summary>
    Friend Function IsProductAttributesModification(productOperation As ProductOperationView) As Boolean
        If productOperation IsNot Nothing Then
            If productOperation.SourceParameterIds IsNot Nothing AndAlso productOperation.SourceParameterIds.GetLength(0) > 0 Then
                For Each sourceParameterId In productOperation.SourceParameterIds
                    If sourceParameterId = cProductAttributesModification Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a one-line debug description. Date and numeric attribute types give "Default: x -
    ''' Range: min -&gt; max" without the id. Any other type gives "id - Default: x". A missing
    ''' default prints "null", so a numeric type with no default and range 0 to 10 yields "Default:
    ''' null - Range: 0 -&gt; 10".
    ''' </summary>
    Friend Function FormatNameForAttributeType(attributeType As AttributeTypeView) As String
        Dim message As String = String.Empty
        If TypeOf attributeType Is DateAttributeTypeView Then
            Dim dateAttributeType = DirectCast(attributeType, DateAttributeTypeView)
            message = "Default: "
            If dateAttributeType.DefaultValue Is Nothing Then
                message += "null"
            Else
                message += dateAttributeType.DefaultValue.ToString()
            End If
            message += " - Range: " + dateAttributeType.MinValue.ToString() + " -> " + dateAttributeType.MaxValue.ToString()
        ElseIf TypeOf attributeType Is NumericAttributeTypeView Then
            Dim numericAttributeType = DirectCast(attributeType, NumericAttributeTypeView)
            message = "Default: "
            If numericAttributeType.DefaultValue Is Nothing Then
                message += "null"
            Else
                message += numericAttributeType.DefaultValue.ToString()
            End If
            message += " - Range: " + numericAttributeType.MinValue.ToString() + " -> " + numericAttributeType.MaxValue.ToString()
        Else
            ' This branch also catches a Nothing argument, and then reading attributeType.Id
            ' throws a NullReferenceException. Callers must pass an instance.
            message = attributeType.Id + " - Default: " + If(attributeType.DefaultValue Is Nothing, "null", attributeType.DefaultValue.ToString())
        End If
        Return message
    End Function


    ''' <summary>
    ''' Decides, from the parent ticket's link ticket definitions, whether the linked child product
    ''' is printed apart. It returns Not printCurrencyAmount for the first matching link ticket, and
    ''' False when the id is not a parent-child id, the parent ticket is not found, or no link
    ''' ticket matches.
    ''' </summary>
    Friend Function IsLinkTicketPrintApart(ByVal linkProductOperation As ProductOperationView) As Boolean
        Dim validityUnit As Short
        Dim linkTicket As GData.GTicket
        Dim linkTicketType As GData.GDeclaration.ELinkTicketType
        Dim printTicket As New GBBoolean
        Dim printCurrencyAmount As New GBBoolean
        Dim printNumberOfUnit As New GBBoolean
        Dim printAmount As New GBBoolean
        Dim printSecondFace As New GBBoolean
        Dim linkTicketFound As Boolean

        ' Only composite parent-child product ids carry the parent part needed below.
        If Not IsParentChildId(linkProductOperation.ProductId) Then
            Return False
        End If

        ' Company code, code and validity unit of the child are decoded from the same composite
        ' id. They are compared against each link ticket.
        Dim childTicketCompanyCode As GBString = GetCompanyCodeFromId(linkProductOperation.ProductId)
        Dim childTicketCode As GBString = GetCodeFromId(linkProductOperation.ProductId)
        Dim childValidityUnit = GetValidityUnitFromId(linkProductOperation.ProductId)

        ' The parent ticket is looked up by price category and an id re-formatted from the parent
        ' company code, code and validity unit held in the composite id.
        Dim parentTicket = GetGTicket(linkProductOperation.PriceCategoryId, FormatId(GBasic.GGBasic.GetParentCompanyCodeFromId(linkProductOperation.ProductId), GBasic.GGBasic.GetParentCodeFromId(linkProductOperation.ProductId), GBasic.GGBasic.GetParentValidityUnitFromId(linkProductOperation.ProductId)))

        If parentTicket Is Nothing Then
            Return False
        End If

        linkTicket = New GData.GTicket
        ' When the price category resolves to a price group, the price group variant of the link
        ' ticket search is used. Otherwise the plain list is used. Each search call reports the
        ' link ticket's flags through printTicket, printCurrencyAmount and the other GBBoolean
        ' arguments.
        Dim priceGroup = GetGPriceGroup(linkProductOperation.PriceCategoryId)
        If priceGroup IsNot Nothing Then
            linkTicketFound = parentTicket.FindFirstLinkTicketInPG(priceGroup, linkTicket, linkTicketType, printCurrencyAmount, printNumberOfUnit, printTicket, validityUnit, printSecondFace, printAmount)
        Else
            linkTicketFound = parentTicket.FindFirstLinkTicket(linkTicket, linkTicketType, printCurrencyAmount, printNumberOfUnit, printTicket, validityUnit, printSecondFace, printAmount)
        End If

        ' Walks the link tickets until one matches or the search reports no more. Each step reuses
        ' the branch chosen for the first call, so the First and Next calls always come from the
        ' same variant.
        While linkTicketFound
            ' A link ticket matches on equal company code and code, plus either the printTicket
            ' flag or equal validity units. For example, with printTicket False, a MinUnit of 3
            ' matches a child validity unit of 3 but not 2.
            If linkTicket.CompanyCode.Value = childTicketCompanyCode.Value AndAlso linkTicket.Code.Value = childTicketCode.Value AndAlso (printTicket.Value Or linkTicket.MinUnit = childValidityUnit) Then
                ' If the matching link ticket has printCurrencyAmount set, the method returns
                ' False. Otherwise it returns True.
                Return Not printCurrencyAmount.Value
            End If

            If priceGroup IsNot Nothing Then
                ' FindNextLinkTicketInPG receives no price group, so it continues from the search
                ' that FindFirstLinkTicketInPG began.
                linkTicketFound = parentTicket.FindNextLinkTicketInPG(linkTicket, linkTicketType, printCurrencyAmount, printNumberOfUnit, printTicket, validityUnit, printSecondFace, printAmount)
            Else
                linkTicketFound = parentTicket.FindNextLinkTicket(linkTicket, linkTicketType, printCurrencyAmount, printNumberOfUnit, printTicket, validityUnit, printSecondFace, printAmount)
            End If
        End While
        Return False
    End Function
End Module
