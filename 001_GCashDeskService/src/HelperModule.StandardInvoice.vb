Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.CRMServices
Imports Skidata.Internationalization
Imports DNP = GData.GDeclaration.EDeliveryNoteProperties

Partial Module HelperModule

#Region "Reports"

#Region "Invoice"

    ''' <summary>
    ''' Icon of the invoice reports in the report header.
    ''' </summary>
    Private Const _cInvoiceIconName As String = "Resources.Objects.Invoice"

    ''' <summary>
    ''' Builds the standard (full page) invoice, or a delivery note when the transaction is not a
    ''' capture order: the data of GetReducedInvoiceReport in the full format. The invoice number,
    ''' date, order reference, B2B customer, addressee comment and page count go into the
    ''' OrderInvoice table. Returns Nothing for a missing transaction or an unknown sale operation.
    ''' Building the report also assigns and saves a receipt number.
    ''' </summary>
    Friend Function GetStandardInvoiceReport(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal attributes() As AttributeView, ByVal invoiceReport As InvoiceReportView) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Returning here, before any lookup, means no receipt number is assigned for a missing
        ' transaction.
        If transaction Is Nothing Then Return Nothing

        ' Capture mode decides two things: the title (order or quote versus delivery note) and
        ' whether the invoice number comes from the order code or is built from the cash state.
        Dim IsOrder = (GetTransactionOrderMode(transaction) = OrderModeEnum.Capture)

        Dim GSOMain = New GSale.GSOperation
        ' The transaction Id string is parsed as an integer to find the main sale operation. When
        ' no operation is found, the function returns Nothing before any report object exists.
        If Not GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transaction.Id), GSOMain) Then Return Nothing

        ' The contract customer is looked up by the id formed from the main operation's company
        ' code and contract customer code. It can be Nothing, and most later branches test for
        ' that before using it.
        Dim GCC = GetGContractCustomer(GBasic.GGBasic.FormatId(GSOMain.CompanyCode, GSOMain.ContractCustomerCode))
        ' The preference is a set of delivery note property bits. HasFlag is true only when every
        ' bit of the given flag is set. For example, with a preference of 0110 and a flag of 0100,
        ' 0110 And 0100 gives 0100, which equals the flag, so the result is true.
        Dim InvoicePreference = GetInvoicePreference(login, GCC, invoiceReport)
        Dim HasFlag = Function(flag As DNP) (InvoicePreference And flag) = flag

        Dim GOrder As GGCLient.GOrder = Nothing
        ' The order is read only for a capture order that has an order id. Otherwise GOrder stays
        ' Nothing, and the title, addressee and invoice number all fall back to their non-order
        ' forms.
        If IsOrder AndAlso Not String.IsNullOrEmpty(transaction.OrderId) Then
            GOrder = GetGOrder(transaction.OrderId)
        End If

        ' A quote order is titled as a quote.
        Dim Title = LocalizationEnum.HDeliveryNote
        If IsOrder Then
            ' A capture order whose order could not be read is titled as an order invoice, not as
            ' a quote.
            Title = If(GOrder IsNot Nothing AndAlso GOrder.IsQuote.Value, LocalizationEnum.HQuoteInvoice, LocalizationEnum.HOrderInvoice)
        End If

        Dim DataSetCaddy As New CashDeskDataSet
        Dim ReportCaddy As New StandardInvoiceReport
        ' The data set is bound before it is filled. All rows added below go into this same
        ' DataSetCaddy object.
        ReportCaddy.SetDataSource(DataSetCaddy)
        Dim RepportHeader As String = String.Empty
        ' RepportHeader is handed to InitializeReport and is later written as the Owner_Id of
        ' every operation row. The header is shown only when eDnpShowReportHeader is set.
        InitializeReport(login, _cInvoiceIconName, FindMessage(Title), ReportCaddy, DataSetCaddy, RepportHeader, HasFlag(DNP.eDnpShowReportHeader))

        Dim GCOM As GData.GCompany = Nothing
        ' The logged-in user's company takes precedence. Without a login, the company of the main
        ' operation is used. GCOM is then read without a Nothing check by the company and tax
        ' sections.
        If Not login Is Nothing Then
            GCOM = GetGCompany(login.CompanyId)
        Else
            GCOM = GetGCompany(GSOMain.CompanyCode.Value)
        End If

        ' The receipt number is given once per transaction, as for the reduced invoice: the cash
        ' desk counter plus one, stored on the first operation and on the desk.
        Dim GSO = New GSale.GSOperation
        Dim NumberOfTicket As Integer
        ' GSO is the first operation of the transaction. It carries the receipt number and also
        ' serves as the client source when no attributes are given. The search is closed at once,
        ' before the other cash state searches start.
        Dim HasPrintTicket = GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(GSOMain.TransactionCode, False, GSO)
        GGlobal.MyGSale.SCashState.EndFindSOperationFromTransaction()
        ' The receipt number is assigned only when the first operation has none yet (0). For
        ' example, a desk counter of 41 gives receipt 42, which is written to the operation and to
        ' the desk. The desk counter is saved only after the operation update succeeds. If the
        ' desk is not found, NumberOfTicket stays 0 and goes into the invoice number as such.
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
            ' When the first operation already has a number, it is reused. This way, printing the
            ' same transaction again keeps the same receipt number.
            NumberOfTicket = GSO.NumControlTicket
        End If

        ' The tickets of the payment group of a contract customer who does not pay at the cash desk;
        ' Nothing when the group or its tickets cannot be read.
        Dim DicIdetifierTickets As Generic.Dictionary(Of GBasic.GTicketCodeUsage, GData.GTicket) = Nothing
        ' The ticket set is loaded only for a contract customer who does not pay at the cash desk,
        ' has a payment group code, and when eDnpNoPayment is off.
        If GCC IsNot Nothing AndAlso Not HasFlag(DNP.eDnpNoPayment) AndAlso Not GCC.CashDeskPayment.Value AndAlso Not String.IsNullOrEmpty(GCC.PaymentGroup_Code.Value) Then
            DicIdetifierTickets = New Generic.Dictionary(Of GBasic.GTicketCodeUsage, GData.GTicket)
            Dim GGroup = New GData.GGroup
            ' Setting Nothing on a failed group or ticket read matters later. Every item line of
            ' such a customer then loses its price, and PHidePrices becomes true.
            If Not GGlobal.MyGData.FindGroup(GCC.PaymentGroup_CompanyCode, GCC.PaymentGroup_Type, GCC.PaymentGroup_Code, GGroup) OrElse Not GGroup.GetIncludedTickets(DicIdetifierTickets) Then
                DicIdetifierTickets = Nothing
            End If
        End If

        ' The addressee, chosen as for the reduced invoice; the comment of the contract customer or
        ' of the attributes goes into OrderInvoice.
        Dim _cComment As String = String.Empty
        Dim GClientOrder As GGCLient.GClient = Nothing
        ' Without eDnpShowAddressee, no Addressee row is added and _cComment stays empty.
        If HasFlag(DNP.eDnpShowAddressee) Then
            Dim _cAddresseeData As CashDeskDataSet.AddresseeRow = DataSetCaddy.Addressee.NewAddresseeRow
            ' The contract customer branch wins over the attributes. With a contract customer and
            ' B2C customers allowed, the attributes are not read for the addressee.
            If Not GCC Is Nothing And Not HasFlag(DNP.eDnpNoB2CCustomer) Then
                ' The last operation of the transaction that carries a client gives the client.
                Dim _cClientCode As New GBasic.GBString
                Dim _cClientCompanyCode As New GBasic.GBString
                Dim GSOSecond As New GSale.GSOperation
                Dim _cFindClientCode As Boolean = GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(GSOMain.TransactionCode, False, GSOSecond)
                ' Every operation is walked, and each one carrying both codes overwrites the
                ' previous pair, so the last one wins. For example, if operation 1 has client A
                ' and operation 3 has client B, client B is used.
                Do While _cFindClientCode
                    If Not String.IsNullOrEmpty(GSOSecond.ClientCode.Value) AndAlso Not String.IsNullOrEmpty(GSOSecond.ClientCompanyCode.Value) Then
                        _cClientCode.Value = GSOSecond.ClientCode.Value
                        _cClientCompanyCode.Value = GSOSecond.ClientCompanyCode.Value
                    End If
                    _cFindClientCode = GGlobal.MyGSale.SCashState.FindNextSOperationFromTransaction(GSOSecond)
                Loop
                GClientOrder = New GGCLient.GClient
                ' The client is used only when it is found and has a post code. Otherwise the
                ' contract customer's name, address and comment are used. In the client case, the
                ' comment stays empty.
                If (Not String.IsNullOrEmpty(_cClientCode.Value)) AndAlso (Not String.IsNullOrEmpty(_cClientCompanyCode.Value)) AndAlso GGlobal.MyGClient.FindClient(_cClientCompanyCode, _cClientCode, GClientOrder) AndAlso (Not String.IsNullOrEmpty(GClientOrder.PostCode.Value)) Then
                    SetInvoiceAddressee(_cAddresseeData, GGlobal.MyGData.GetLabel(GClientOrder), GClientOrder.Address1.Value, GClientOrder.Address2.Value, GClientOrder.Address3.Value, GClientOrder.PostCode.Value, GClientOrder.Town.Value)
                Else
                    SetInvoiceAddressee(_cAddresseeData, GCC.Name.Value, GCC.Address1.Value, GCC.Address2.Value, GCC.Address3.Value, GCC.PostCode.Value, GCC.Town.Value)
                    _cComment = GCC.Comment.Value
                End If
            ElseIf attributes Is Nothing Then
                ' Only the client of the first operation of the transaction is considered.
                GClientOrder = Nothing
                ' Both codes must exist and be non-empty before the client is searched.
                If (Not GSO.ClientCompanyCode Is Nothing) AndAlso GSO.ClientCompanyCode.Value.Length > 0 AndAlso (Not GSO.ClientCode Is Nothing) AndAlso GSO.ClientCode.Value.Length > 0 Then
                    GClientOrder = New GGCLient.GClient
                    If GGlobal.MyGClient.FindClient(GSO.ClientCompanyCode, GSO.ClientCode, GClientOrder) Then
                        SetInvoiceAddressee(_cAddresseeData, GGlobal.MyGData.GetLabel(GClientOrder), GClientOrder.Address1.Value, GClientOrder.Address2.Value, GClientOrder.Address3.Value, GClientOrder.PostCode.Value, GClientOrder.Town.Value)
                    Else
                        ' When the client is not found, the addressee row is added with its fields
                        ' unset.
                        GClientOrder = Nothing
                    End If
                End If
            Else
                ' Attributes are applied in order, so a later one overwrites what an earlier one set.
                For Each _cAttributeItem As AttributeView In attributes
                    ' The attribute type id selects the addressee field. Any id not listed is
                    ' treated as a customer selection.
                    Select Case _cAttributeItem.AttributeTypeId
                        Case _cAddresseeNameId
                            ' A null attribute value becomes an empty field.
                            _cAddresseeData.Name = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeAddress1Id
                            _cAddresseeData.Address1 = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeAddress2Id
                            _cAddresseeData.Address2 = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeAddress3Id
                            _cAddresseeData.Address3 = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeZipCodeId
                            _cAddresseeData.ZipCode = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeTownId
                            _cAddresseeData.Town = CStr(If(_cAttributeItem.Value, String.Empty))
                        Case _cAddresseeCommentId
                            ' A comment attribute replaces any comment set so far, and a later
                            ' customer selection clears it again.
                            _cComment = CType(_cAttributeItem.Value, String)
                        Case Else
                            ' A B2C customer, or a list item whose Id holds the company code and the
                            ' code of a client.
                            If _cAttributeItem.Value.GetType Is GetType(B2CCustomerView) Then
                                Dim RB2CCustomer = CType(_cAttributeItem.Value, B2CCustomerView)
                                SetInvoiceAddressee(_cAddresseeData, RB2CCustomer.StringRepresentation, RB2CCustomer.Address1, RB2CCustomer.Address2, RB2CCustomer.Address3, RB2CCustomer.ZipCode, RB2CCustomer.Town)
                                ' Picking a B2C customer clears a comment set by an earlier
                                ' comment attribute, because the comment belongs to the previous
                                ' addressee.
                                _cComment = String.Empty
                            Else
                                GClientOrder = New GGCLient.GClient
                                Dim RClientItem = CType(_cAttributeItem.Value, ListItemView)
                                ' The list item id is split by GetCompanyCodeFromId and
                                ' GetCodeFromId into the two keys of the client.
                                If GGlobal.MyGClient.FindClient(GBasic.GGBasic.GetCompanyCodeFromId(RClientItem.Id), GBasic.GGBasic.GetCodeFromId(RClientItem.Id), GClientOrder) Then
                                    ' A send-to-home order address comes first, unless all its fields
                                    ' are empty.
                                    If IsOrder AndAlso Not GOrder Is Nothing AndAlso CBool(GOrder.SendToHome.Value) AndAlso (GOrder.Address1.Value & GOrder.Address2.Value & GOrder.Address3.Value & GOrder.PostCode.Value & GOrder.Town.Value).Length > 0 Then
                                        SetInvoiceAddressee(_cAddresseeData, GGlobal.MyGData.GetLabel(GClientOrder), GOrder.Address1.Value, GOrder.Address2.Value, GOrder.Address3.Value, GOrder.PostCode.Value, GOrder.Town.Value)
                                    Else
                                        SetInvoiceAddressee(_cAddresseeData, GGlobal.MyGData.GetLabel(GClientOrder), GClientOrder.Address1.Value, GClientOrder.Address2.Value, GClientOrder.Address3.Value, GClientOrder.PostCode.Value, GClientOrder.Town.Value)
                                    End If
                                    ' The address comes from a client, so no contract customer or
                                    ' attribute comment is kept.
                                    _cComment = String.Empty
                                Else
                                    ' When the client is not found, the addressee fields set by
                                    ' earlier attributes are left as they are.
                                    GClientOrder = Nothing
                                End If
                            End If
                    End Select
                Next
            End If
            ' The row is added even when no branch filled any of its fields.
            DataSetCaddy.Addressee.AddAddresseeRow(_cAddresseeData)
        End If

        ' True only for a contract customer whose payments all use the term payment code.
        Dim TermPaymentCode As String = GGlobal.MyGData.GDConfig.TermPayment_Code.Value
        ' This starts true only for a contract customer. Any payment whose type differs from the
        ' term payment code makes it false. For example, a term payment plus a cash payment gives
        ' false. When no payments are found, it stays true for a contract customer.
        Dim _cShowPriceOnly As Boolean = Not GCC Is Nothing
        Dim LPayments = New Generic.List(Of GSale.GSOperation)
        If GGlobal.MyGSale.SCashState.FindAllPaymentOperationsFromTransaction(GSOMain.TransactionCode, LPayments) AndAlso (Not LPayments Is Nothing) Then
            For Each GSOPayment In LPayments
                If GSOPayment.PaymentTypeCode.Value <> TermPaymentCode Then _cShowPriceOnly = False
            Next
        End If

        Dim DicClient As New Generic.Dictionary(Of String, GGCLient.GClient)
        Dim NumberOfTicketToPrint = 0
        Dim LGSO As New Generic.List(Of GSale.GSOperation)
        If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(GSOMain.TransactionCode, 0, LGSO) Then
            For Each GSOAll In LGSO
                ' IsPayment separates payment lines from item lines. This separation drives both
                ' the skipping of term payments and the price rule below.
                Dim IsPayment = GGlobal.MyGSale.IsPaymentOperation(GSOAll.OperationType)
                ' A contract customer's term payment lines are left off unless eDnpNoPayment is set.
                If GCC IsNot Nothing AndAlso Not HasFlag(DNP.eDnpNoPayment) AndAlso IsPayment AndAlso GSOAll.PaymentTypeCode.Value = TermPaymentCode Then Continue For

                ' Cancel operations get sign -1, so their quantity and amounts subtract. For
                ' example, a cancelled quantity of 2 at an amount of 30 appears as -2 and -30.
                ' Unit prices are not signed.
                Dim Sign = If(GGlobal.MyGSale.IsCancelOperation(GSOAll.OperationType), -1, 1)
                Dim _cSOPerationRow As CashDeskDataSet.SOperationRow = DataSetCaddy.SOperation.NewSOperationRow
                ' Owner_Id links each operation row to the report header built by
                ' InitializeReport.
                _cSOPerationRow.Owner_Id = RepportHeader
                _cSOPerationRow.CashDeskCode = GSOAll.CashDeskCode.Value
                _cSOPerationRow.CashDeskModelCode = GSOAll.CashDeskModelCode.Value
                _cSOPerationRow.CautionInternalRef = GSOAll.CautionInternalRef
                _cSOPerationRow.ClientCode = GSOAll.ClientCode.Value
                _cSOPerationRow.ClientCompanyCode = GSOAll.ClientCompanyCode.Value
                _cSOPerationRow.CompanyCode = GSOAll.CompanyCode.Value
                _cSOPerationRow.ContractCustomerCode = GSOAll.ContractCustomerCode.Value
                _cSOPerationRow.CurrencyCode = GSOAll.CurrencyCode.Value
                _cSOPerationRow.Deposit = CByte(GSOAll.Deposit.Value)
                _cSOPerationRow.DiscountRate = GSOAll.DiscountRate.Value
                _cSOPerationRow.EndValidityDate = CDate(GSOAll.EndValidityDate.Value)
                _cSOPerationRow.ExternalRef = GSOAll.ExternalRef.Value
                _cSOPerationRow.InternalRef = GSOAll.InternalRef
                _cSOPerationRow.IsAlreadyStored = CBool(GSOAll.IsAlreadyStored.Value)
                _cSOPerationRow.Label = GSOAll.Label.Value
                _cSOPerationRow.LinkQuantity = GSOAll.LinkQuantity
                _cSOPerationRow.MainCurrencyCode = GSOAll.MainCurrencyCode.Value
                _cSOPerationRow.MainInternalRef = GSOAll.MainInternalRef
                _cSOPerationRow.NumberOfDuplicate = GSOAll.NumberOfDuplicate
                _cSOPerationRow.NumberOfPrinted = GSOAll.NumberOfPrinted
                _cSOPerationRow.NumberOfUnit = GSOAll.NumberOfUnit
                _cSOPerationRow.NumControlTicket = GSOAll.NumControlTicket
                _cSOPerationRow.NumFirstTicket = GSOAll.NumFirstTicket
                _cSOPerationRow.OperationDate = GSOAll.OperationDate.Value
                _cSOPerationRow.OperationType = CType(GSOAll.OperationType, Global.System.SByte)
                _cSOPerationRow.OrderCode = GSOAll.OrderCode.Value
                _cSOPerationRow.OrderCompanyCode = GSOAll.OrderCompanyCode.Value
                _cSOPerationRow.PaymentInternalRef = GSOAll.PaymentInternalRef
                _cSOPerationRow.PaymentTypeCode = GSOAll.PaymentTypeCode.Value
                _cSOPerationRow.PriceGroupCode = GSOAll.PriceGroupCode.Value
                _cSOPerationRow.Quantity = Sign * GSOAll.Quantity
                _cSOPerationRow.RealNumberOfDuplicate = GSOAll.RealNumberOfDuplicate
                _cSOPerationRow.RealNumberOfPrinted = GSOAll.RealNumberOfPrinted
                _cSOPerationRow.SCashState_InternalRef = GSOAll.SCashState_InternalRef.Value
                _cSOPerationRow.StartValidityDate = CDate(GSOAll.StartValidityDate.Value)
                _cSOPerationRow.TaxRate = GSOAll.TaxRate.Value
                _cSOPerationRow.TicketCode = GSOAll.TicketCode.Value
                _cSOPerationRow.TicketCompanyCode = GSOAll.TicketCompanyCode.Value
                _cSOPerationRow.TicketLabel = GSOAll.TicketLabel.Value
                ' The label in the second language is added when it differs from the ticket's own.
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

                ' The item lines of a contract customer keep their price only when paid at the cash
                ' desk or, when not, for a ticket of the payment group.
                Dim _cNeedPrintTicket = True
                ' Only item lines carrying a ticket code, for a contract customer, with
                ' eDnpNoPayment off, can lose their price. Payment lines always keep their
                ' amounts.
                If Not IsPayment AndAlso Not String.IsNullOrEmpty(GSOAll.TicketCode.Value) AndAlso (Not GCC Is Nothing) AndAlso Not HasFlag(DNP.eDnpNoPayment) Then
                    ' With order entry, or when only term payments were used, every such item line
                    ' is zeroed.
                    If _cShowPriceOnly OrElse GCC.OrderEntry.Value Then
                        _cNeedPrintTicket = False
                    ElseIf Not GCC.CashDeskPayment.Value Then
                        ' For a customer not paying at the cash desk, a ticket outside the payment
                        ' group is zeroed. A ticket inside the group keeps its price and is
                        ' counted. For example, one group ticket and one other ticket give a count
                        ' of 1, with one priced line and one zero line.
                        If DicIdetifierTickets Is Nothing OrElse Not DicIdetifierTickets.ContainsKey(New GBasic.GTicketCodeUsage(GSOAll.TicketCompanyCode.Value, GSOAll.TicketCode.Value, GSOAll.TicketMinUnit)) Then
                            _cNeedPrintTicket = False
                        Else
                            ' NumberOfTicketToPrint counts the priced group tickets. A count of
                            ' zero later hides every price.
                            NumberOfTicketToPrint += 1
                        End If
                    End If
                End If
                If _cNeedPrintTicket Then
                    ' Amount and CurrencyAmount carry the cancel sign. TicketPrice,
                    ' CurrencyTicketPrice and Difference are copied unsigned.
                    _cSOPerationRow.Amount = Sign * GSOAll.Amount.Value
                    _cSOPerationRow.AmountLabel = GSOAll.Amountlabel.Value
                    _cSOPerationRow.CurrencyAmount = Sign * GSOAll.CurrencyAmount.Value
                    _cSOPerationRow.CurrencyTicketPrice = GSOAll.CurrencyTicketPrice.Value
                    _cSOPerationRow.Difference = GSOAll.Difference.Value
                    _cSOPerationRow.TicketPrice = GSOAll.TicketPrice.Value
                Else
                    ' A zeroed line is still added below, so its ticket and quantity appear
                    ' without any amount.
                    _cSOPerationRow.Amount = 0
                    _cSOPerationRow.AmountLabel = String.Empty
                    _cSOPerationRow.CurrencyAmount = 0
                    _cSOPerationRow.CurrencyTicketPrice = 0
                    _cSOPerationRow.Difference = 0
                    _cSOPerationRow.TicketPrice = 0
                End If
                DataSetCaddy.SOperation.AddSOperationRow(_cSOPerationRow)

                ' One B2CCustomer row per client, keyed "company - code".
                If Not DicClient.ContainsKey(GSOAll.ClientCompanyCode.Value & " - " & GSOAll.ClientCode.Value) Then
                    Dim GC = New GGCLient.GClient
                    If GGlobal.MyGClient.FindClient(GSOAll.ClientCompanyCode, GSOAll.ClientCode, GC) Then
                        DicClient.Add(GC.CompanyCode.Value & " - " & GC.Code.Value, GC)
                        ' The B2CCustomer row holds the company code, code, name and surname, in
                        ' that column order.
                        DataSetCaddy.B2CCustomer.Rows.Add(New Object() {GC.CompanyCode.Value, GC.Code.Value, GC.Name.Value, GC.SurName.Value})
                    End If
                End If

                ' The attributes of the operation, read from the journal.
                Dim SaleMoreInfos As New Generic.List(Of GSale.GSSaleMoreInfo)
                ' Each stored attribute of the operation becomes an AdditionalAttribute row.
                ' Quantity is narrowed to Short, and the last four columns are filled with empty
                ' strings, 0 and Nothing.
                If GSOAll.FindAllSSaleMoreInfos(SaleMoreInfos) Then
                    For Each SaleMoreInfo In SaleMoreInfos
                        DataSetCaddy.AdditionalAttribute.AddAdditionalAttributeRow(SaleMoreInfo.CompanyCode.Value, SaleMoreInfo.SCashState_InternalRef.Value, SaleMoreInfo.SOperation_InternalRef, SaleMoreInfo.InternalRef, SaleMoreInfo.Code.Value, SaleMoreInfo.Info.Value, SaleMoreInfo.Store.Value, CShort(SaleMoreInfo.Quantity), SaleMoreInfo.NumOrder, String.Empty, String.Empty, 0, Nothing)
                    Next
                End If
            Next
        End If

        Dim _cColon As String = LocalizedText.Colon
        ' SetText sets a text object of the main report by name. SetCompanyFormula sets a formula
        ' of the ICompany subreport. Both look the object up by its name, so the report layout
        ' must contain that name.
        Dim SetText = Sub(name As String, text As String) CType(ReportCaddy.ReportDefinition.ReportObjects.Item(name), CrystalDecisions.CrystalReports.Engine.TextObject).Text = text
        Dim SetCompanyFormula = Sub(name As String, text As String) CType(ReportCaddy.Subreports.Item("ICompany").DataDefinition.FormulaFields.Item(name), CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition).Text = text

        ' The company: fields whose flag is off stay empty.
        Dim CompanyDataCaddy As CashDeskDataSet.CompanyDataRow = DataSetCaddy.CompanyData.NewCompanyDataRow
        If HasFlag(DNP.eDnpShowCompanyName) Then
            CompanyDataCaddy.Name = GCOM.Name.Value
            CompanyDataCaddy.LegalStatus = GCOM.LegalStatus.Value
        End If
        ' Both labels are cleared first, so they stay empty when their flags are off. When set,
        ' the label is wrapped in double quotes so the formula yields the converted message
        ' followed by the colon.
        SetCompanyFormula("FSiretLabel", String.Empty)
        SetCompanyFormula("FTaxIdLabel", String.Empty)
        If HasFlag(DNP.eDnpShowIdentifier) Then
            SetCompanyFormula("FSiretLabel", """" & GGlobal.MyGBasic.VBtoCR2(FindMessage(LocalizationEnum.SiretCompany)) & _cColon & """")
            CompanyDataCaddy.Siren = GCOM.ExternRef.Value
        End If
        ' The tax id is shown only when the flag is set and the company uses tax.
        If HasFlag(DNP.eDnpShowTaxeIdentifier) AndAlso GCOM.UseTax.Value Then
            SetCompanyFormula("FTaxIdLabel", """" & GGlobal.MyGBasic.VBtoCR2(FindMessage(LocalizationEnum.TaxIdCompany)) & _cColon & """")
            CompanyDataCaddy.VATIdentification = GCOM.TaxID.Value
        End If
        If HasFlag(DNP.eDnpShowCompanyAddress) Then
            CompanyDataCaddy.Address1 = GCOM.Address1.Value
            CompanyDataCaddy.Address2 = GCOM.Address2.Value
            CompanyDataCaddy.Address3 = GCOM.Address3.Value
            CompanyDataCaddy.ZipCode = GCOM.PostCode.Value
            CompanyDataCaddy.Town = GCOM.Town.Value
            CompanyDataCaddy.Country = GCOM.Country.Value
            CompanyDataCaddy.PhoneNumber = GCOM.TelephonNumber.Value
            CompanyDataCaddy.FaxNumber = GCOM.FaxNumber.Value
        End If
        ' The company row is added even when every flag is off, leaving all its fields empty.
        DataSetCaddy.CompanyData.AddCompanyDataRow(CompanyDataCaddy)

        ' An order is numbered with its code; otherwise the number is the cash state date, the cash
        ' state file name without its extension, the transaction code and the receipt number.
        Dim InvoiceNumber As String = String.Empty
        Dim OrderExternalRef As String = String.Empty
        ' A capture order whose order could not be read gets an empty invoice number and an empty
        ' order reference.
        If IsOrder Then
            If Not GOrder Is Nothing Then
                InvoiceNumber = GOrder.Code.Value
                OrderExternalRef = GOrder.ExternalRef.Value
            End If
        Else
            Dim FileName As String = GGlobal.MyGSale.SCashState.GetFileNameWithOutPath()
            ' Mid drops the last four characters of the file name. For example, a cash state file
            ' CS0007.xml, transaction 12 and receipt 42 give the formatted creation date followed
            ' by -CS0007-12-42.
            InvoiceNumber = GGlobal.MyGSale.SCashState.CreationDate.DateFormatStringRevDB & "-" & Mid(FileName, 1, Len(FileName) - 4) & "-" & GSOMain.TransactionCode.ToString & "-" & NumberOfTicket.ToString
        End If
        ' The columns are filled in order: invoice number, formatted operation date, order
        ' reference, contract customer name, comment. The row is kept so the page count can be
        ' written once the report is complete.
        Dim OrderInvoiceRow As DataRow = DataSetCaddy.OrderInvoice.Rows.Add(InvoiceNumber, GSOMain.OperationDate.DateFormatString, OrderExternalRef, If(GCC Is Nothing, String.Empty, GCC.Name.Value), _cComment)

        ' The captions of the full format are named after their messages.
        For Each Caption In {LocalizationEnum.Sender, LocalizationEnum.Addressee, LocalizationEnum.HDate, LocalizationEnum.HReference, LocalizationEnum.HOrder, LocalizationEnum.HB2BCustomer, LocalizationEnum.HB2CCustomer, LocalizationEnum.HPage,
                             LocalizationEnum.DReference, LocalizationEnum.DDesignation, LocalizationEnum.DTicketNumber, LocalizationEnum.DStart, LocalizationEnum.DEnd, LocalizationEnum.DQuantity,
                             LocalizationEnum.PaymentDetail, LocalizationEnum.HPaymentType, LocalizationEnum.HAmount}
            ' The enum member name is also the name of the report's text object. Renaming either
            ' one breaks this lookup.
            SetText(Caption.ToString, FindMessage(Caption))
        Next
        ' Without tax, the tax columns and subtotals are blank and only a plain total remains.
        Dim UseTax As Boolean = CBool(GCOM.UseTax.Value)
        For Each Caption In {LocalizationEnum.DTax, LocalizationEnum.TaxesCalculation, LocalizationEnum.HTax, LocalizationEnum.HTotalTaxFree, LocalizationEnum.HTotalTax}
            SetText(Caption.ToString, If(UseTax, FindMessage(Caption), String.Empty))
        Next
        ' With tax, the unit price and amount captions use their standard wording. Without tax,
        ' the WithoutTax wording is used.
        SetText("DUnitPrice", FindMessage(If(UseTax, LocalizationEnum.DUnitPrice, LocalizationEnum.DUnitPriceWithoutTax)))
        SetText("DAmount", FindMessage(If(UseTax, LocalizationEnum.DAmount, LocalizationEnum.DAmountWithoutTax)))
        SetText("FTotalTaxFree", If(UseTax, FindMessage(LocalizationEnum.FTotalTaxFree) & _cColon, String.Empty))
        SetText("FTotalTax", If(UseTax, FindMessage(LocalizationEnum.FTotalTax) & _cColon, String.Empty))
        ' The grand total caption is always shown. It reads as an all-taxes-included total with
        ' tax and as a plain total without it.
        SetText("FTotalTTC", FindMessage(If(UseTax, LocalizationEnum.FTotalTTC, LocalizationEnum.FTotal)) & _cColon)

        ReportCaddy.SetParameterValue("PUseTax", UseTax)
        ' The card number column is shown only when eDnpShowCardInfo is set.
        ReportCaddy.SetParameterValue("PShowCardNumber", HasFlag(DNP.eDnpShowCardInfo))
        ' Every price is hidden for order entry, for a customer not paying at the cash desk when no
        ' ticket of the payment group was sold, and when only term payments were used.
        Dim NeedHidePrice = False
        If Not GCC Is Nothing AndAlso Not HasFlag(DNP.eDnpNoPayment) Then
            ' Take a contract customer not paying at the cash desk, whose group was read and two
            ' of whose group tickets were sold. The count is 2, so prices stay visible unless
            ' order entry is set or only term payments were used.
            NeedHidePrice = GCC.OrderEntry.Value OrElse (Not GCC.CashDeskPayment.Value AndAlso (DicIdetifierTickets Is Nothing OrElse NumberOfTicketToPrint = 0)) OrElse _cShowPriceOnly
        End If
        ReportCaddy.SetParameterValue("PHidePrices", NeedHidePrice)

        ' The miles history is added after the operations and before the page count, so the count
        ' is taken on the filled report.
        InitializeInvoiceMilesHistoryFromTransaction(login, transaction, ReportCaddy, DataSetCaddy)
        ' The page count is computed from the finished report and written back into the
        ' OrderInvoice row kept above.
        OrderInvoiceRow("PagesNumber") = GetPagesNumberOfReport(ReportCaddy)
        Return ReportCaddy
    End Function

    ''' <summary>
    ''' Sets the six fields of an invoice addressee.
    ''' </summary>
    Private Sub SetInvoiceAddressee(ByVal row As CashDeskDataSet.AddresseeRow, ByVal name As String, ByVal address1 As String, ByVal address2 As String, ByVal address3 As String, ByVal zipCode As String, ByVal town As String)
        ' All six fields are overwritten, so this replaces any values set by earlier attributes.
        row.Name = name
        row.Address1 = address1
        row.Address2 = address2
        row.Address3 = address3
        row.ZipCode = zipCode
        row.Town = town
    End Sub

#End Region

#End Region

End Module
