' Builds the printable reduced invoice, or delivery note, for one sale transaction. It loads the
' main sale operation, the contract customer and that customer's invoice preference bit mask. It
' then fills a CashDeskDataSet with addressee, sale operation, customer, extra attribute and
' company rows, and sets the bound ReducedInvoiceReport's texts, formula fields and parameters.
' The preference flags decide which header, addressee, company details and identifiers appear, and
' whether term payments and prices are hidden. Building the report can write state: the first
' print gives the transaction a control ticket number taken from the cash desk counter and saves
' it.
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.CRMServices
Imports Microsoft.VisualBasic.CompilerServices

Partial Friend Module HelperModule

#Region "Constants"

#Region "Print Page Constants"

#Region "Invoice Print Page Constants"

#End Region

#End Region

#End Region

#Region "Localization Helper Module"

#Region "Fields"

#End Region

#End Region

#Region "Reports"

#Region "Invoice"

    ''' <summary>
    ''' Returns the filled report, or Nothing when there is no transaction or the sale store does
    ''' not know it. When attributes is Nothing, the addressee comes from the first operation's
    ''' client. Otherwise the attributes fill the addressee. Both of these apply only when there is
    ''' no contract customer, or when the preference sets eDnpNoB2CCustomer.
    ''' </summary>
    Friend Function GetReducedInvoiceReport(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal attributes() As AttributeView, ByVal invoiceReport As InvoiceReportView) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Returning here, before any lookup, means no counter is advanced and no report is built
        ' for a missing transaction.
        If transaction Is Nothing Then Return Nothing

        ' IsOrder is true only for the Capture order mode. It chooses the title, the invoice
        ' number source and the use of the order's delivery address.
        Dim IsOrder = (GetTransactionOrderMode(transaction) = OrderModeEnum.Capture)

        Dim GSOMain = New GSale.GSOperation
        ' transaction.Id is a string. Integer.Parse throws on a value that is not numeric instead
        ' of returning Nothing. An unknown transaction yields Nothing.
        If Not GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), GSOMain) Then Return Nothing

        ' GCC may be Nothing. Every later contract-customer rule (payment group, price hiding,
        ' term payment filtering) is tested against it, and Nothing switches all of them off.
        Dim GCC = GetGContractCustomer(GBasic.GGBasic.FormatId(GSOMain.CompanyCode, GSOMain.ContractCustomerCode))
        ' InvoicePreference is a flag mask. Each test below has the form (InvoicePreference And
        ' flag) = flag, which is true only when that one bit is set, whatever the other bits hold.
        Dim InvoicePreference = GetInvoicePreference(login, GCC, invoiceReport)

        ' Every table filled below (Addressee, SOperation, B2CCustomer, AdditionalAttribute,
        ' CompanyData) belongs to this one data set object, which the report is bound to here.
        Dim DataSetCaddy As New CashDeskDataSet
        Dim ReportCaddy As New ReducedInvoiceReport
        ReportCaddy.SetDataSource(DataSetCaddy)
        ' RepportHeader is passed to InitializeReport and is later written as the Owner_Id of
        ' every operation row.
        Dim RepportHeader As String = String.Empty

        ' IIf evaluates both FindMessage calls and returns an Object, hence ToString. The last
        ' argument passes the eDnpShowReportHeader bit as a Boolean.
        InitializeReport(login, "SkiData.Resources.Objects.Invoice", IIf(IsOrder, FindMessage(LocalizationEnum.HOrderInvoice), FindMessage(LocalizationEnum.HDeliveryNote)).ToString, ReportCaddy, DataSetCaddy, RepportHeader, ((InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowReportHeader) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowReportHeader))

        ' GCOM is the login's company, else the main operation's company. It feeds the company
        ' block, the tax labels and parameters, and the extra attribute query.
        Dim GCOM As GData.GCompany = Nothing
        If Not login Is Nothing Then
            GCOM = GetGCompany(login.CompanyId)
        Else
            GCOM = GetGCompany(GSOMain.CompanyCode.Value)
        End If

        Dim GSO = New GSale.GSOperation
        Dim NumberOfTicket As Integer
        ' Only the first operation of the transaction is read here. Its NumControlTicket carries
        ' the control ticket number shared by the whole transaction.
        Dim HasPrintTicket = GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(GSOMain.TransactionCode, False, GSO)

        ' This ends the enumeration right after the first hit. The addressee section starts a
        ' fresh one on the same transaction.
        GGlobal.MyGSale.SCashState.EndFindSOperationFromTransaction()

        ' On the first print, the number is the cash desk counter plus one, stored on both the
        ' operation and the counter. For example, counter 41 gives 42. A reprint then takes the
        ' else branch and reuses 42. The counter is saved only if the operation update succeeded.
        ' If the cash desk is not found, NumberOfTicket stays 0.
        If HasPrintTicket And GSO.NumControlTicket = 0 Then
            Dim GSCashdesk As New GGGUISale.GSCashdesk
            If GGlobal.MyGGUISale.FindSCashDesk(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.CashDeskCode, GSCashdesk) Then
                NumberOfTicket = GSCashdesk.InvoiceNumber + 1
                GSO.NumControlTicket = NumberOfTicket
                GSCashdesk.InvoiceNumber = NumberOfTicket
                If GSO.UpdateNumControlTicket Then
                    GSCashdesk.Update()
                End If
            End If
        Else
            NumberOfTicket = GSO.NumControlTicket
        End If

        ' This holds the tickets included in the contract customer's payment group, keyed by
        ' company, code and minimum unit. It is built only when a contract customer exists,
        ' payments are shown, the customer does not pay at the cash desk and a payment group code
        ' is set. It is Nothing when the group or its tickets cannot be loaded, and Nothing later
        ' zeroes those customers' ticket prices.
        Dim DicIdetifierTickets As Generic.Dictionary(Of GBasic.GTicketCodeUsage, GData.GTicket) = Nothing

        If GCC IsNot Nothing AndAlso (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment) <> GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment Then
            If Not GCC.CashDeskPayment.Value AndAlso Not String.IsNullOrEmpty(GCC.PaymentGroup_Code.Value) Then
                DicIdetifierTickets = New Generic.Dictionary(Of GBasic.GTicketCodeUsage, GData.GTicket)
                Dim GGroup = New GData.GGroup

                If Not GGlobal.MyGData.FindGroup(GCC.PaymentGroup_CompanyCode, GCC.PaymentGroup_Type, GCC.PaymentGroup_Code, GGroup) Then
                    DicIdetifierTickets = Nothing
                ElseIf Not GGroup.GetIncludedTickets(DicIdetifierTickets) Then
                    DicIdetifierTickets = Nothing
                End If
            End If
        End If

        ' Order and order client are loaded only for Capture mode with an OrderId. The addressee
        ' branches below may replace GClientOrder or set it to Nothing.
        Dim GClientOrder As GGCLient.GClient = Nothing
        Dim GOrder As GGCLient.GOrder = Nothing
        If IsOrder AndAlso Not String.IsNullOrEmpty(transaction.OrderId) Then
            GOrder = GetGOrder(transaction.OrderId)
            If GOrder IsNot Nothing Then
                GClientOrder = GetGClient(GOrder.CompanyCode, GOrder.Client_Code)
            End If
        End If

        ' The flag is used as it stands. When eDnpNoB2CCustomer is set, the contract customer's
        ' address is skipped and the addressee comes from the client or attribute branch, even if
        ' GCC exists.
        Dim _cNeedB2CCustomer As Boolean = ((InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpNoB2CCustomer) = GData.GDeclaration.EDeliveryNoteProperties.eDnpNoB2CCustomer)

        Dim _cCashierName As String = String.Empty

        ' Exactly one Addressee row is added, and only when eDnpShowAddressee is set. Which source
        ' fills it depends on GCC, the eDnpNoB2CCustomer flag and the attributes.
        If (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowAddressee) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowAddressee Then
            Dim _cAddresseeData As CashDeskDataSet.AddresseeRow = DataSetCaddy.Addressee.NewAddresseeRow
            ' Not binds tighter than And here, so this reads (GCC IsNot Nothing) And (Not
            ' _cNeedB2CCustomer). Both sides are always evaluated.
            If Not GCC Is Nothing And Not _cNeedB2CCustomer Then
                Dim _cClientCode As New GBasic.GBString
                Dim _cClientCompanyCode As New GBasic.GBString
                Dim GSOSecond As New GSale.GSOperation
                ' This walks every operation of the transaction, and the last one carrying both
                ' client codes wins. For example, with operations for client X, then none, then
                ' client Y, the addressee candidate is Y.
                Dim _cFindClientCode As Boolean = GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(GSOMain.TransactionCode, False, GSOSecond)
                Do While _cFindClientCode
                    If Not String.IsNullOrEmpty(GSOSecond.ClientCode.Value) AndAlso Not String.IsNullOrEmpty(GSOSecond.ClientCompanyCode.Value) Then
                        _cClientCode.Value = GSOSecond.ClientCode.Value
                        _cClientCompanyCode.Value = GSOSecond.ClientCompanyCode.Value
                    End If
                    _cFindClientCode = GGlobal.MyGSale.SCashState.FindNextSOperationFromTransaction(GSOSecond)
                Loop
                GClientOrder = New GGCLient.GClient
                ' The client's address is used only when the client is found and has a post code.
                ' Otherwise the contract customer's own name and address are printed, with its
                ' Comment kept as _cCashierName.
                If (Not String.IsNullOrEmpty(_cClientCode.Value)) AndAlso (Not String.IsNullOrEmpty(_cClientCompanyCode.Value)) AndAlso GGlobal.MyGClient.FindClient(_cClientCompanyCode, _cClientCode, GClientOrder) AndAlso (Not String.IsNullOrEmpty(GClientOrder.PostCode.Value)) Then
                    _cAddresseeData.Name = GGlobal.MyGData.GetLabel(GClientOrder)
                    _cAddresseeData.Address1 = GClientOrder.Address1.Value
                    _cAddresseeData.Address2 = GClientOrder.Address2.Value
                    _cAddresseeData.Address3 = GClientOrder.Address3.Value
                    _cAddresseeData.ZipCode = GClientOrder.PostCode.Value
                    _cAddresseeData.Town = GClientOrder.Town.Value
                    _cCashierName = String.Empty
                Else
                    _cAddresseeData.Name = GCC.Name.Value
                    _cAddresseeData.Address1 = GCC.Address1.Value
                    _cAddresseeData.Address2 = GCC.Address2.Value
                    _cAddresseeData.Address3 = GCC.Address3.Value
                    _cAddresseeData.ZipCode = GCC.PostCode.Value
                    _cAddresseeData.Town = GCC.Town.Value
                    _cCashierName = GCC.Comment.Value
                End If
            Else
                ' Without attributes, the addressee is the client of the first operation read
                ' earlier into GSO. When that operation has no client, or the client is not found,
                ' the row's fields are left unset.
                If attributes Is Nothing Then
                    If (Not GSO.ClientCompanyCode Is Nothing) AndAlso GSO.ClientCompanyCode.Value.Length > 0 AndAlso (Not GSO.ClientCode Is Nothing) AndAlso GSO.ClientCode.Value.Length > 0 Then
                        GClientOrder = New GGCLient.GClient
                        If GGlobal.MyGClient.FindClient(GSO.ClientCompanyCode, GSO.ClientCode, GClientOrder) Then
                            _cAddresseeData.Name = GGlobal.MyGData.GetLabel(GClientOrder)
                            _cAddresseeData.Address1 = GClientOrder.Address1.Value
                            _cAddresseeData.Address2 = GClientOrder.Address2.Value
                            _cAddresseeData.Address3 = GClientOrder.Address3.Value
                            _cAddresseeData.ZipCode = GClientOrder.PostCode.Value
                            _cAddresseeData.Town = GClientOrder.Town.Value
                            _cCashierName = String.Empty
                        Else
                            GClientOrder = Nothing
                        End If
                    Else
                        GClientOrder = Nothing
                    End If
                Else
                    ' Attributes are applied in array order. A later attribute of the same type
                    ' overwrites an earlier one, and a B2C customer or client attribute overwrites
                    ' all address fields at once. For example, a Name attribute followed by a
                    ' B2CCustomerView ends with the customer's StringRepresentation as the name.
                    For Each _cAttributeItem As AttributeView In attributes
                        Select Case _cAttributeItem.AttributeTypeId
                            Case _cAddresseeNameId
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.Name = String.Empty
                                Else
                                    _cAddresseeData.Name = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeAddress1Id
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.Address1 = String.Empty
                                Else
                                    _cAddresseeData.Address1 = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeAddress2Id
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.Address2 = String.Empty
                                Else
                                    _cAddresseeData.Address2 = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeAddress3Id
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.Address3 = String.Empty
                                Else
                                    _cAddresseeData.Address3 = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeZipCodeId
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.ZipCode = String.Empty
                                Else
                                    _cAddresseeData.ZipCode = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeTownId
                                If _cAttributeItem.Value Is Nothing Then
                                    _cAddresseeData.Town = String.Empty
                                Else
                                    _cAddresseeData.Town = CType(_cAttributeItem.Value, String)
                                End If
                            Case _cAddresseeCommentId
                                Dim _cComment As String = CType(_cAttributeItem.Value, String)
                                _cCashierName = _cComment
                            ' Any attribute type not listed above is treated as a customer
                            ' reference. The check uses an exact type match, so only
                            ' B2CCustomerView itself takes the B2C branch. Any other non-empty
                            ' value must be a ListItemView, or CType throws.
                            Case Else
                                If _cAttributeItem.Value Is Nothing Then
                                    ' No value: the addressee fields are left as they are.
                                ElseIf _cAttributeItem.Value.GetType Is GetType(B2CCustomerView) Then
                                    Dim RB2CCustomer = CType(_cAttributeItem.Value, B2CCustomerView)
                                    _cAddresseeData.Name = RB2CCustomer.StringRepresentation
                                    _cAddresseeData.Address1 = RB2CCustomer.Address1
                                    _cAddresseeData.Address2 = RB2CCustomer.Address2
                                    _cAddresseeData.Address3 = RB2CCustomer.Address3
                                    _cAddresseeData.ZipCode = RB2CCustomer.ZipCode
                                    _cAddresseeData.Town = RB2CCustomer.Town
                                    _cCashierName = String.Empty
                                Else
                                    GClientOrder = New GGCLient.GClient
                                    Dim RClientItem = CType(_cAttributeItem.Value, ListItemView)
                                    ' The list item's Id is split into company code and client
                                    ' code by the GGBasic helpers. An unknown client leaves the
                                    ' address fields untouched.
                                    If GGlobal.MyGClient.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(RClientItem.Id), GBasic.GGBasic.GetCodeFromId(RClientItem.Id), GClientOrder) Then
                                        _cAddresseeData.Name = GGlobal.MyGData.GetLabel(GClientOrder)
                                        ' For an order sent to home, the order's delivery address
                                        ' is printed. If all five order address fields are empty,
                                        ' the client's own address is used instead.
                                        If IsOrder AndAlso Not GOrder Is Nothing AndAlso CBool(GOrder.SendToHome.Value) Then
                                            _cAddresseeData.Address1 = GOrder.Address1.Value
                                            _cAddresseeData.Address2 = GOrder.Address2.Value
                                            _cAddresseeData.Address3 = GOrder.Address3.Value
                                            _cAddresseeData.ZipCode = GOrder.PostCode.Value
                                            _cAddresseeData.Town = GOrder.Town.Value
                                            _cCashierName = String.Empty
                                            If _cAddresseeData.Address1.Length = 0 AndAlso _cAddresseeData.Address2.Length = 0 AndAlso _cAddresseeData.Address3.Length = 0 AndAlso _cAddresseeData.ZipCode.Length = 0 AndAlso _cAddresseeData.Town.Length = 0 Then
                                                _cAddresseeData.Address1 = GClientOrder.Address1.Value
                                                _cAddresseeData.Address2 = GClientOrder.Address2.Value
                                                _cAddresseeData.Address3 = GClientOrder.Address3.Value
                                                _cAddresseeData.ZipCode = GClientOrder.PostCode.Value
                                                _cAddresseeData.Town = GClientOrder.Town.Value
                                                _cCashierName = String.Empty
                                            End If
                                        Else
                                            _cAddresseeData.Address1 = GClientOrder.Address1.Value
                                            _cAddresseeData.Address2 = GClientOrder.Address2.Value
                                            _cAddresseeData.Address3 = GClientOrder.Address3.Value
                                            _cAddresseeData.ZipCode = GClientOrder.PostCode.Value
                                            _cAddresseeData.Town = GClientOrder.Town.Value
                                            _cCashierName = String.Empty
                                        End If
                                    Else
                                        GClientOrder = Nothing
                                    End If
                                End If
                        End Select
                    Next
                End If
            End If
            ' The row is added once, after all branches, so a branch that filled nothing still
            ' produces an empty addressee row.
            DataSetCaddy.Addressee.AddAddresseeRow(_cAddresseeData)
        End If

        ' This starts true only for a contract customer. Any payment whose type differs from the
        ' configured term payment sets it to false. For example, a sale paid only by term payment
        ' keeps it true, so ticket prices are zeroed and PHidePrices is set.
        Dim _cShowPriceOnly As Boolean = Not GCC Is Nothing
        Dim LPayments = New Generic.List(Of GSale.GSOperation)
        If GGlobal.MyGSale.SCashState.FindAllPaymentOperationsFromTransaction(GSOMain.TransactionCode, LPayments) AndAlso (Not LPayments Is Nothing) AndAlso (LPayments.Count > 0) Then
            For Each GSOperation In LPayments
                If GSOperation.PaymentTypeCode.Value <> GGlobal.MyGData.GDConfig.TermPayment_Code.Value Then
                    _cShowPriceOnly = False
                    Exit For
                End If
            Next
        End If

        ' DicClient keeps one B2CCustomer row per distinct client. Its key is "company - code",
        ' and both the lookup and the insert build the key in that same form.
        Dim DicClient As New Generic.Dictionary(Of String, GGCLient.GClient)
        Dim NumberOfTicketToPrint = 0
        Dim LGSO As New Generic.List(Of GSale.GSOperation)
        If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(GSOMain.TransactionCode, 0, LGSO) Then
            For Each GSOAll In LGSO
                ' Every operation becomes a row except a term payment of a contract customer whose
                ' payments are shown. That condition needs GCC set, eDnpNoPayment clear, a payment
                ' operation and the term payment type code all at once.
                If GCC Is Nothing OrElse (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment) = GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment OrElse Not GGlobal.MyGSale.IsPaymentOperation(GSOAll.OperationType) OrElse GSOAll.PaymentTypeCode.Value <> GGlobal.MyGData.GDConfig.TermPayment_Code.Value Then
                    Dim _cSOPerationRow As CashDeskDataSet.SOperationRow = DataSetCaddy.SOperation.NewSOperationRow
                    _cSOPerationRow.Owner_Id = RepportHeader
                    _cSOPerationRow.CashDeskCode = GSOAll.CashDeskCode.Value
                    _cSOPerationRow.CashDeskModelCode = GSOAll.CashDeskModelCode.Value
                    _cSOPerationRow.CautionInternalRef = CSng(GSOAll.CautionInternalRef)
                    _cSOPerationRow.ClientCode = GSOAll.ClientCode.Value
                    _cSOPerationRow.ClientCompanyCode = GSOAll.ClientCompanyCode.Value
                    _cSOPerationRow.CompanyCode = GSOAll.CompanyCode.Value
                    _cSOPerationRow.ContractCustomerCode = GSOAll.ContractCustomerCode.Value
                    _cSOPerationRow.CurrencyCode = GSOAll.CurrencyCode.Value
                    _cSOPerationRow.Deposit = CByte(GSOAll.Deposit.Value)
                    _cSOPerationRow.DiscountRate = CSng(GSOAll.DiscountRate.Value)
                    _cSOPerationRow.EndValidityDate = CDate(GSOAll.EndValidityDate.Value)
                    _cSOPerationRow.ExternalRef = GSOAll.ExternalRef.Value
                    _cSOPerationRow.InternalRef = CSng(GSOAll.InternalRef)
                    _cSOPerationRow.IsAlreadyStored = CBool(GSOAll.IsAlreadyStored.Value)
                    _cSOPerationRow.Label = GSOAll.Label.Value
                    _cSOPerationRow.LinkQuantity = GSOAll.LinkQuantity
                    _cSOPerationRow.MainCurrencyCode = GSOAll.MainCurrencyCode.Value
                    _cSOPerationRow.MainInternalRef = CSng(GSOAll.MainInternalRef)
                    _cSOPerationRow.NumberOfDuplicate = GSOAll.NumberOfDuplicate
                    _cSOPerationRow.NumberOfPrinted = GSOAll.NumberOfPrinted
                    _cSOPerationRow.NumberOfUnit = GSOAll.NumberOfUnit
                    _cSOPerationRow.NumControlTicket = GSOAll.NumControlTicket
                    _cSOPerationRow.NumFirstTicket = GSOAll.NumFirstTicket
                    _cSOPerationRow.OperationDate = GSOAll.OperationDate.Value
                    _cSOPerationRow.OperationType = CType(GSOAll.OperationType, Global.System.SByte)
                    _cSOPerationRow.OrderCode = GSOAll.OrderCode.Value
                    _cSOPerationRow.OrderCompanyCode = GSOAll.OrderCompanyCode.Value
                    _cSOPerationRow.PaymentInternalRef = CSng(GSOAll.PaymentInternalRef)
                    _cSOPerationRow.PaymentTypeCode = GSOAll.PaymentTypeCode.Value
                    _cSOPerationRow.PriceGroupCode = GSOAll.PriceGroupCode.Value
                    ' Cancel operations are negated so they subtract in report totals. For
                    ' example, cancelling 3 units gives Quantity -3.
                    _cSOPerationRow.Quantity = CInt(IIf(GGlobal.MyGSale.IsCancelOperation(GSOAll.OperationType), -1, 1)) * GSOAll.Quantity
                    _cSOPerationRow.RealNumberOfDuplicate = GSOAll.RealNumberOfDuplicate
                    _cSOPerationRow.RealNumberOfPrinted = GSOAll.RealNumberOfPrinted
                    _cSOPerationRow.SCashState_InternalRef = GSOAll.SCashState_InternalRef.Value
                    _cSOPerationRow.StartValidityDate = CDate(GSOAll.StartValidityDate.Value)
                    _cSOPerationRow.TaxRate = CSng(GSOAll.TaxRate.Value)
                    _cSOPerationRow.TicketCode = GSOAll.TicketCode.Value
                    _cSOPerationRow.TicketCompanyCode = GSOAll.TicketCompanyCode.Value
                    _cSOPerationRow.TicketLabel = GSOAll.TicketLabel.Value
                    ' In multi-language mode, the best label for LanguageCode is appended on a new
                    ' line when it differs from the ticket's base label, so both texts print.
                    If MultiLang Then
                        Dim GTicket As New GData.GTicket
                        If GGlobal.MyGData.FindTicket(GSOAll.TicketCompanyCode, GSOAll.TicketCode, GSOAll.TicketMinUnit, GTicket) Then
                            Dim GLabel = GData.GTicket.FindBestLabel(GTicket, LanguageCode)
                            If (GLabel.Label <> GTicket.Label.Value) Then
                                _cSOPerationRow.TicketLabel &= ControlChars.CrLf & GLabel.Label
                            End If
                        End If
                    End If
                    _cSOPerationRow.TicketMinUnit = GSOAll.TicketMinUnit
                    _cSOPerationRow.TransactionCode = GSOAll.TransactionCode
                    _cSOPerationRow.Usage = GSOAll.Usage
                    _cSOPerationRow.UserCode = GSOAll.UserCode.Value
                    _cSOPerationRow.Voucher = GSOAll.Voucher.Value
                    ' Prices stay visible by default. Only ticket lines (non-payment operations
                    ' with a ticket code) of a contract customer with payments shown can be
                    ' zeroed. They are zeroed when _cShowPriceOnly is set or the customer uses
                    ' order entry. Otherwise, cash desk payers keep prices. Non-payers keep them
                    ' only for tickets in the payment group set, and each such line counts toward
                    ' NumberOfTicketToPrint.
                    Dim _cNeedPrintTicket = True
                    If Not GGlobal.MyGSale.IsPaymentOperation(GSOAll.OperationType) AndAlso Not String.IsNullOrEmpty(GSOAll.TicketCode.Value) AndAlso (Not GCC Is Nothing) AndAlso (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment) <> GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment Then
                        If _cShowPriceOnly Then
                            _cNeedPrintTicket = False
                        Else
                            If GCC.OrderEntry.Value Then
                                _cNeedPrintTicket = False
                            Else
                                If GCC.CashDeskPayment.Value Then
                                    'ok
                                Else
                                    If DicIdetifierTickets Is Nothing Then
                                        _cNeedPrintTicket = False
                                    Else
                                        If Not DicIdetifierTickets.ContainsKey(New GBasic.GTicketCodeUsage(GSOAll.TicketCompanyCode.Value, GSOAll.TicketCode.Value, GSOAll.TicketMinUnit)) Then
                                            _cNeedPrintTicket = False
                                        Else
                                            NumberOfTicketToPrint += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A hidden line keeps its label and quantity, but every amount and price field
                    ' is set to zero and AmountLabel is emptied.
                    If Not _cNeedPrintTicket Then
                        _cSOPerationRow.Amount = 0
                        _cSOPerationRow.AmountLabel = String.Empty
                        _cSOPerationRow.CurrencyAmount = 0
                        _cSOPerationRow.CurrencyTicketPrice = 0
                        _cSOPerationRow.Difference = 0
                        _cSOPerationRow.TicketPrice = 0
                    Else
                        ' Amounts take the same cancel sign as Quantity. Unit prices and
                        ' Difference stay unsigned. For example, cancelling 2 tickets at 10 gives
                        ' Amount -20 and TicketPrice 10.
                        _cSOPerationRow.Amount = CSng(CInt(IIf(GGlobal.MyGSale.IsCancelOperation(GSOAll.OperationType), -1, 1)) * GSOAll.Amount.Value)
                        _cSOPerationRow.AmountLabel = GSOAll.Amountlabel.Value
                        _cSOPerationRow.CurrencyAmount = CSng(CInt(IIf(GGlobal.MyGSale.IsCancelOperation(GSOAll.OperationType), -1, 1)) * GSOAll.CurrencyAmount.Value)
                        _cSOPerationRow.CurrencyTicketPrice = CSng(GSOAll.CurrencyTicketPrice.Value)
                        _cSOPerationRow.Difference = CSng(GSOAll.Difference.Value)
                        _cSOPerationRow.TicketPrice = CSng(GSOAll.TicketPrice.Value)
                    End If
                    DataSetCaddy.SOperation.AddSOperationRow(_cSOPerationRow)
                    If Not DicClient.ContainsKey(GSOAll.ClientCompanyCode.Value & " - " & GSOAll.ClientCode.Value) Then
                        Dim GC = New GGCLient.GClient
                        If GGlobal.MyGClient.FindClient(GSOAll.ClientCompanyCode, GSOAll.ClientCode, GC) Then
                            DicClient.Add(GC.CompanyCode.Value & " - " & GC.Code.Value, GC)
                            ' Rows.Add with an object array fills the columns by position: company
                            ' code, code, name, surname.
                            DataSetCaddy.B2CCustomer.Rows.Add(New Object() {GC.CompanyCode.Value, GC.Code.Value, GC.Name.Value, GC.SurName.Value})
                        End If
                    End If
                    ' This query runs once per printed operation. Fill appends to
                    ' AdditionalAttribute, so the table collects the rows of all operations. GCOM
                    ' is the login's company, else the sale's, and it is read here and throughout
                    ' the company section. Without the journal's database provider the query fails,
                    ' and the invoice goes on without the attributes.
                    Try
                        Dim MyCommandAdditionalAttribute As New OleDb.OleDbDataAdapter("SELECT * FROM [SSaleMoreInfo] WHERE [CompanyCode]=? AND [SCashState_InternalRef]=? AND [SOperation_InternalRef]=?", GetDatabaseConnectionString)
                        ' OleDb binds ? placeholders by position, not by name, so these three
                        ' AddWithValue calls must stay in the order of the placeholders in the
                        ' query.
                        MyCommandAdditionalAttribute.SelectCommand.Parameters.AddWithValue("CompanyCode", GCOM.Code.Value)
                        MyCommandAdditionalAttribute.SelectCommand.Parameters.AddWithValue("SCashState_InternalRef", GSOAll.SCashState_InternalRef.Value)
                        MyCommandAdditionalAttribute.SelectCommand.Parameters.AddWithValue("SOperation_InternalRef", GSOAll.InternalRef)
                        MyCommandAdditionalAttribute.Fill(DataSetCaddy, "AdditionalAttribute")
                    Catch ex As Exception
                    End Try
                End If
            Next
        End If

        Dim _cColon As String = Skidata.Internationalization.LocalizedText.Colon
        Dim YYYYMMDD = GGlobal.MyGSale.SCashState.CreationDate.DateFormatStringRevDB
        ' Clearing first keeps exactly one row in CompanyData, the one added below.
        DataSetCaddy.CompanyData.Clear()

        Dim CompanyDataCaddy As CashDeskDataSet.CompanyDataRow = DataSetCaddy.CompanyData.NewCompanyDataRow
        ' Each block writes only its own company fields. With a flag clear, those columns of the
        ' single row stay unset.
        If (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCompanyName) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCompanyName Then
            CompanyDataCaddy.Name = GCOM.Name.Value
            CompanyDataCaddy.LegalStatus = GCOM.LegalStatus.Value
        End If
        If (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowIdentifier) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowIdentifier Then
            ' A formula field's text is a formula, so the localized label is wrapped in double
            ' quotes to form a string literal. Empty text blanks the label when the identifier is
            ' not shown.
            CType(ReportCaddy.Subreports.Item("ICompany").DataDefinition.FormulaFields.Item("FSiretLabel"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = """" & GGlobal.MyGBasic.VBtoCR2(FindMessage(LocalizationEnum.SiretCompany)) & _cColon & """"
            CompanyDataCaddy.Siren = GCOM.ExternRef.Value
        Else
            CType(ReportCaddy.Subreports.Item("ICompany").DataDefinition.FormulaFields.Item("FSiretLabel"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = String.Empty
        End If
        ' The tax identifier needs both the preference bit and a company that uses tax. Otherwise
        ' its label is blanked.
        If (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowTaxeIdentifier) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowTaxeIdentifier AndAlso GCOM.UseTax.Value Then
            CType(ReportCaddy.Subreports.Item("ICompany").DataDefinition.FormulaFields.Item("FTaxIdLabel"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = """" & GGlobal.MyGBasic.VBtoCR2(FindMessage(LocalizationEnum.TaxIdCompany)) & _cColon & """"
            CompanyDataCaddy.VATIdentification = GCOM.TaxID.Value
        Else
            CType(ReportCaddy.Subreports.Item("ICompany").DataDefinition.FormulaFields.Item("FTaxIdLabel"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = String.Empty
        End If
        If (InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCompanyAddress) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCompanyAddress Then
            CompanyDataCaddy.Address1 = GCOM.Address1.Value
            CompanyDataCaddy.Address2 = GCOM.Address2.Value
            CompanyDataCaddy.Address3 = GCOM.Address3.Value
            CompanyDataCaddy.ZipCode = GCOM.PostCode.Value
            CompanyDataCaddy.Town = GCOM.Town.Value
            CompanyDataCaddy.Country = GCOM.Country.Value
            CompanyDataCaddy.PhoneNumber = GCOM.TelephonNumber.Value
            CompanyDataCaddy.FaxNumber = GCOM.FaxNumber.Value
        End If
        DataSetCaddy.CompanyData.AddCompanyDataRow(CompanyDataCaddy)

        ' The invoice number depends on the mode. Orders print the order code, or nothing if the
        ' order was not found. Other sales print date - cash state file name minus its last four
        ' characters - transaction code - control ticket number. For example, a file name
        ' "CS0007.dat", transaction 15 and ticket 42 give "<date>-CS0007-15-42".
        If IsOrder Then
            If Not GOrder Is Nothing Then
                CType(ReportCaddy.ReportDefinition.ReportObjects.Item("InvoiceNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GOrder.Code.Value
                CType(ReportCaddy.DataDefinition.FormulaFields.Item("FOrderExternalRef"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = """" & GGlobal.MyGBasic.VBtoCR2(GOrder.ExternalRef.Value) & """"
            Else
                CType(ReportCaddy.ReportDefinition.ReportObjects.Item("InvoiceNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
                CType(ReportCaddy.DataDefinition.FormulaFields.Item("FOrderExternalRef"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = String.Empty
            End If
        Else
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("InvoiceNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = YYYYMMDD & "-" & Mid(GGlobal.MyGSale.SCashState.GetFileNameWithOutPath(), 1, Len(GGlobal.MyGSale.SCashState.GetFileNameWithOutPath) - 4) & "-" & GSOMain.TransactionCode.ToString & "-" & NumberOfTicket.ToString
            CType(ReportCaddy.DataDefinition.FormulaFields.Item("FOrderExternalRef"), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = String.Empty
        End If
        CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TicketLabel"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Product)
        CType(ReportCaddy.ReportDefinition.ReportObjects.Item("Quantity"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DQuantity)
        ' With tax, the tax column and all three totals are labelled. Without tax, the without-tax
        ' captions are used, the tax column and the first two totals are blanked, and only the
        ' grand total keeps a caption.
        If GCOM.UseTax.Value Then
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("UnitPrice"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DUnitPrice)
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("Amount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DAmount)
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("Tax"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DTax)
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalHT"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FTotalTaxFree) & _cColon
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalTax"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FTotalTax) & _cColon
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalTTC"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FTotalTTC) & _cColon
        Else
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("UnitPrice"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DUnitPriceWithoutTax)
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("Amount"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DAmountWithoutTax)
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("Tax"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalHT"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalTax"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(ReportCaddy.ReportDefinition.ReportObjects.Item("TotalTTC"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.FTotal) & _cColon
        End If
        CType(ReportCaddy.Subreports.Item("IPaymentType").ReportDefinition.ReportObjects.Item("Payment"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PaymentDetail)
        ' PUseTax and PShowCardNumber pass the company tax setting and the eDnpShowCardInfo bit
        ' into the report as parameters.
        ReportCaddy.SetParameterValue("PUseTax", CBool(GCOM.UseTax.Value))
        ReportCaddy.SetParameterValue("PShowCardNumber", ((InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCardInfo) = GData.GDeclaration.EDeliveryNoteProperties.eDnpShowCardInfo))
        ' PHidePrices is true only for a contract customer with payments shown, and only in one of
        ' three cases. The first is order entry. The second is a customer not paying at the cash
        ' desk with no group tickets, or with no priced ticket line (NumberOfTicketToPrint 0). The
        ' third is _cShowPriceOnly. This matches the per-line zeroing above.
        Dim NeedHidePrice = False
        If Not GCC Is Nothing AndAlso ((InvoicePreference And GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment) <> GData.GDeclaration.EDeliveryNoteProperties.eDnpNoPayment) Then
            If GCC.OrderEntry.Value Then
                NeedHidePrice = True
            Else
                If (Not GCC.CashDeskPayment.Value AndAlso (DicIdetifierTickets Is Nothing OrElse NumberOfTicketToPrint = 0)) Then
                    NeedHidePrice = True
                Else
                    If _cShowPriceOnly Then
                        NeedHidePrice = True
                    End If
                End If
            End If
        End If
        ReportCaddy.SetParameterValue("PHidePrices", NeedHidePrice)

        ' Miles history for the transaction is added to the same report and data set last, after
        ' all other tables are filled.
        InitializeInvoiceMilesHistoryFromTransaction(login, transaction, ReportCaddy, DataSetCaddy)
        Return ReportCaddy
    End Function

#End Region

#End Region

End Module
