' Builds and checks loyalty-miles data for invoices, reads cached invoice settings, and maps
' delivery flags to an invoice production mode. The miles-history routine finds the sale operation
' for a transaction and asks the client service for the balance before that operation. It splits
' the signed loyalty-miles values stored on the transaction into credit and debit, then adds one
' MilesHisto row to the invoice dataset. The cancellation check gathers every operation of the
' transaction that owns a sale operation and totals their miles and price. It then checks them
' against the loyalty card's debit calculation and the client's account balance. Footer text,
' footer font and e-mail body are read from the Invoice section of GSeason.ini once and then
' served from module-level fields.
Imports System.Drawing.Printing

Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports Skidata.Services

Imports System.Drawing.Drawing2D
Imports System.IO
Imports Skidata.CRMServices


Partial Module HelperModule


#Region "Invoice form creator"

    ''' <summary>
    ''' Counts pages by binding the report to a temporary Crystal Reports viewer, jumping to the
    ''' last page and reading its page number, so the last page's number is the page count; for
    ''' example a three-page report ends on page 3 and returns 3. The result starts at 0 as a
    ''' default.
    ''' </summary>
    Friend Function GetPagesNumberOfReport(ByVal report As CrystalDecisions.CrystalReports.Engine.ReportDocument) As Integer

        GetPagesNumberOfReport = 0

        Using viewer As New CrystalDecisions.Windows.Forms.CrystalReportViewer()

            viewer.ReportSource = report
            viewer.ShowLastPage()
            GetPagesNumberOfReport = viewer.GetCurrentPageNumber()

            ' The report stays owned by the caller; only the temporary viewer is released here.
            viewer.ReportSource = Nothing
            viewer.Dispose()

        End Using

    End Function

#End Region

    ''' <summary>
    ''' Sets the miles subreport captions and the PUseMiles parameter, then adds a MilesHisto row;
    ''' nothing happens unless both the report and the dataset are given, and with no transaction
    ''' only the captions and a False parameter are set. Example: previous balance 120 and stored
    ''' values "50", "-20" and "abc" give credit 50 and debit -20, with "abc" skipped, so NextMiles
    ''' is 150.
    ''' </summary>
    Private Sub InitializeInvoiceMilesHistoryFromTransaction(ByVal login As LoginView, ByVal transaction As TransactionView, ByVal reportDocument As CrystalDecisions.CrystalReports.Engine.ReportClass, ByVal invoiceDataSet As CashDeskDataSet)
        Dim betweenBegin As Integer = 0
        Dim betweenCredit As Integer = 0
        Dim betweenDebit As Integer = 0
        Dim betweenCurrent As Integer = 0

        If reportDocument IsNot Nothing AndAlso invoiceDataSet IsNot Nothing Then

            ' The report shows miles only when a transaction exists and carries a non-empty data
            ' carrier id.
            reportDocument.SetParameterValue("PUseMiles", transaction IsNot Nothing AndAlso
                                             Not String.IsNullOrEmpty(transaction.DataCarrierId))

            ' Each caption is found by object name in the IMilesHisto subreport, so these names
            ' (and the one held in cDebitMiles) must exist in that report definition.
            CType(CType(reportDocument.Subreports("IMilesHisto").ReportDefinition.ReportObjects("MilesDetail"),
                   CrystalDecisions.CrystalReports.Engine.ReportObject), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.MilesDetail)
            CType(CType(reportDocument.Subreports("IMilesHisto").ReportDefinition.ReportObjects("PreviousMiles"),
                   CrystalDecisions.CrystalReports.Engine.ReportObject), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PreviousMiles)
            CType(CType(reportDocument.Subreports("IMilesHisto").ReportDefinition.ReportObjects("CreditMiles"),
                   CrystalDecisions.CrystalReports.Engine.ReportObject), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.CreditMiles)
            CType(CType(reportDocument.Subreports("IMilesHisto").ReportDefinition.ReportObjects(cDebitMiles),
                   CrystalDecisions.CrystalReports.Engine.ReportObject), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DebitMiles)
            CType(CType(reportDocument.Subreports("IMilesHisto").ReportDefinition.ReportObjects("NextMiles"),
                   CrystalDecisions.CrystalReports.Engine.ReportObject), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.NextMiles)

            If transaction IsNot Nothing Then

                ' The previous balance is fetched only for a carrier id while the client service
                ' is connected; otherwise PreviousMiles stays 0.
                If transaction IsNot Nothing AndAlso
                   Not String.IsNullOrEmpty(transaction.DataCarrierId) AndAlso GGlobal.MyGClient.IsConnected Then
                    Dim MySOperation As New GSale.GSOperation
                    ' The first operation of the transaction supplies the company code and
                    ' operation date used below, and the matching End call closes that find;
                    ' transaction.Id must parse as an integer or Integer.Parse throws.
                    GGlobal.MyGSale.SCashState.FindFirstSOperationFromTransaction(Integer.Parse(transaction.Id), False, MySOperation)
                    GGlobal.MyGSale.SCashState.EndFindSOperationFromTransaction()
                    Dim ClientCode As New GBasic.GBString
                    ' The card serial number is mapped to a client code; if no client is found,
                    ' the previous balance stays 0.
                    If GGlobal.MyGClient.FindClientFromSerialNumber(MySOperation.CompanyCode, New GBasic.GBString(transaction.DataCarrierId), ClientCode, False) Then
                        With New GGCLient.GClient
                            .CompanyCode.Value = MySOperation.CompanyCode.Value
                            .Code.Value = ClientCode.Value
                            ' The balance is taken as of before this operation's date, so that
                            ' adding this transaction's credit and debit yields the following
                            ' balance.
                            betweenBegin = .GetMilesAmountBeforeDate(MySOperation.OperationDate)
                        End With
                    End If
                End If

                Dim LoyaltyCardMilesList As New GBasic.GCompanyCodeLabelCollection()
                Dim LoyaltyCardMiles As Int16 = 0
                ' Every value stored under _cLoyaltyMiles for the transaction is a signed miles
                ' amount; values that are not numeric or don't fit Int16 fail TryParse and are
                ' ignored.
                If GGlobal.MyGSale.FindAllSSaleMoreInfoValuesFromTransaction(Integer.Parse(transaction.Id), New GBasic.GBString(_cLoyaltyMiles), LoyaltyCardMilesList) Then

                    For Each miles As GBasic.GCompanyCodeLabel In LoyaltyCardMilesList
                        If Int16.TryParse(miles.Label, LoyaltyCardMiles) Then
                            If LoyaltyCardMiles > 0 Then
                                betweenCredit += LoyaltyCardMiles
                            Else
                                betweenDebit += LoyaltyCardMiles
                            End If
                        End If
                    Next miles

                End If
                ' Debit is kept negative, so the next balance is a plain sum of all three parts,
                ' not a subtraction.
                betweenCurrent = betweenBegin + betweenCredit + betweenDebit

                ' One row is added per call, so calling twice for the same dataset leaves two
                ' rows.
                Dim milesRow = invoiceDataSet.MilesHisto.NewMilesHistoRow()
                milesRow.PreviousMiles = betweenBegin
                milesRow.Credit = betweenCredit
                milesRow.Debit = betweenDebit
                milesRow.NextMiles = betweenCurrent
                invoiceDataSet.MilesHisto.AddMilesHistoRow(milesRow)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies a sale operation into a sold product with Credit forced to 0 and the variable manual
    ''' unit taken from NumberOfUnit; Nothing in gives Nothing out. It differs from
    ''' InitDebitParameterWithSaleOperation, which rejects no Nothing input, sets no Credit or
    ''' manual unit, and tests only two operation types.
    ''' </summary>
    Friend Function GetGSoldProductFromGSOperation(ByVal sOperation As GSale.GSOperation) As GBCard.GSoldProduct

        GetGSoldProductFromGSOperation = Nothing

        If sOperation IsNot Nothing Then
            GetGSoldProductFromGSOperation = New GBCard.GSoldProduct
            GetGSoldProductFromGSOperation.Amount.Value = sOperation.Amount.Value
            GetGSoldProductFromGSOperation.Credit = 0
            GetGSoldProductFromGSOperation.PriceGroupCode.Value = sOperation.PriceGroupCode.Value
            GetGSoldProductFromGSOperation.PriceGroupCompanyCode.Value = sOperation.CompanyCode.Value

            GetGSoldProductFromGSOperation.Quantity = sOperation.Quantity
            GetGSoldProductFromGSOperation.TicketCode.Value = sOperation.TicketCode.Value
            GetGSoldProductFromGSOperation.TicketCompanyCode.Value = sOperation.TicketCompanyCode.Value
            GetGSoldProductFromGSOperation.TicketMinUnit = sOperation.TicketMinUnit
            GetGSoldProductFromGSOperation.TicketUsage = sOperation.Usage
            GetGSoldProductFromGSOperation.TicketVariableManualUnit = sOperation.NumberOfUnit

            ' Any cancel-type operation, or a negative quantity on any type (for example a sale
            ' with quantity -1), becomes PRINTING; everything else becomes NEW_SALE.
            If GGlobal.MyGSale.IsCancelOperation(sOperation.OperationType) OrElse sOperation.Quantity < 0 Then
                GetGSoldProductFromGSOperation.Type = GBCard.GDeclaration.ESoldProductType.PRINTING
            Else
                GetGSoldProductFromGSOperation.Type = GBCard.GDeclaration.ESoldProductType.NEW_SALE
            End If

            GetGSoldProductFromGSOperation.ValidityStartDate.Value = sOperation.StartValidityDate.Value

        End If

    End Function

    ''' <summary>
    ''' Returns a client only when both codes are non-empty, the client service is connected and
    ''' FindClient succeeds in filling the new object; in every other case the result is Nothing.
    ''' The GBString arguments themselves must not be Nothing, since their Value is read.
    ''' </summary>
    Friend Function GetGClient(ByVal client_CompanyCode As GBasic.GBString, ByVal client_Code As GBasic.GBString) As GGCLient.GClient

        GetGClient = Nothing

        If Not String.IsNullOrEmpty(client_CompanyCode.Value) AndAlso
           Not String.IsNullOrEmpty(client_Code.Value) AndAlso GGlobal.MyGClient.IsConnected Then

            GetGClient = New GGCLient.GClient

            If Not GGlobal.MyGClient.FindClient(client_CompanyCode, client_Code, GetGClient) Then
                GetGClient = Nothing
            End If

        End If

    End Function

    ''' <summary>
    ''' Same pattern as GetGClient, for the badge history of a serial number: empty codes, a
    ''' disconnected service or a failed lookup all give Nothing.
    ''' </summary>
    Friend Function GetGBadgeHistoFromSerialNumber(ByVal companyCode As GBasic.GBString, ByVal serialNumber As GBasic.GBString) As GGCLient.GBadgeHisto

        GetGBadgeHistoFromSerialNumber = Nothing

        If Not String.IsNullOrEmpty(companyCode.Value) AndAlso
           Not String.IsNullOrEmpty(serialNumber.Value) AndAlso GGlobal.MyGClient.IsConnected Then

            GetGBadgeHistoFromSerialNumber = New GGCLient.GBadgeHisto

            If Not GGlobal.MyGClient.FindBadgeHistoFromSerialNumber(companyCode, serialNumber, False, GetGBadgeHistoFromSerialNumber) Then
                GetGBadgeHistoFromSerialNumber = Nothing
            End If


        End If

    End Function

    ''' <summary>
    ''' A missing login is passed on as Nothing instead of a services login, so preferences are
    ''' still requested.
    ''' </summary>
    Friend Function GetCurrentPreference(ByVal login As LoginView) As PreferenceView
        Dim preference As PreferenceView = Nothing

        If login Is Nothing Then
            preference = PreferenceServiceManager.MyInstance.GetCurrentPreference(Nothing)
        Else
            preference = PreferenceServiceManager.MyInstance.GetCurrentPreference(login.GetServicesLogin)
        End If

        Return preference
    End Function


    ''' <summary>
    ''' Looks up the "UPID" more-info definition for the login's company and finds the operations
    ''' whose value equals the permission id. An operation is returned only when exactly one matches
    ''' and it is not a link operation; zero or several matches give Nothing. The collection is read
    ''' at index 1 as its single item, and login must not be Nothing.
    ''' </summary>
    Friend Function GetSoperationWithPermissionId(ByVal login As LoginView, ByVal PermissionId As String) As GSale.GSOperation

        Dim SOperationByUPID As New GSale.GCollectionGSOperation
        Dim SOoperationsDict As New Dictionary(Of GSale.GSOperation, Integer)

        Dim UPIDSalesMoreInfo As New GData.GMoreInfo()
        If UPIDSalesMoreInfo.Find(New GBasic.GBString(login.CompanyId), New GBasic.GBString("UPID")) Then

            If GGlobal.MyGSale.FindSOperationsFromMoreInfo(UPIDSalesMoreInfo, New GBasic.GBString(PermissionId), SOperationByUPID, SOoperationsDict) Then

                If SOperationByUPID.Count = 1 Then

                    If Not GGlobal.MyGSale.IsLinkOperation(SOperationByUPID.Item(1).OperationType) Then
                        Return (SOperationByUPID.Item(1))
                    End If

                End If

            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Inspects every operation of the transaction that owns sOperation and returns False in four
    ''' cases: the card's badge history can't be found, the card can't be shown, the card debit
    ''' doesn't match the miles price while credit miles exist, or the client's balance is below the
    ''' miles recorded on sOperation. Every other path returns True. LoyaltyCardNumber is cleared
    ''' first and ends up holding the last card number found.
    ''' </summary>
    Friend Function ValidateMilesCancelation(ByVal login As LoginView,
                                             ByVal shift As ShiftView,
                                             ByVal sOperation As GSale.GSOperation,
                                             ByRef LoyaltyCardNumber As String) As Boolean

        Dim LoyaltyMiles As Integer = 0
        Dim LoyaltyCardPrice As Decimal = 0
        Dim LoyaltyPurchaseOperationCount As Integer = 0
        Dim HasCreditMiles As Boolean = False

        LoyaltyCardNumber = String.Empty

        If sOperation Is Nothing Then
            Return True
        Else
            Dim SOperationTransaction As New GSale.GSOperation()
            ' The transaction header is found first so that all operations of that transaction are
            ' checked, not just sOperation; if it can't be found, the check passes.
            If GGlobal.MyGSale.FindSOperationTransaction(sOperation.CompanyCode, sOperation.SCashState_InternalRef, sOperation.TransactionCode, SOperationTransaction) Then

                Dim SOperationNextList As New List(Of GSale.GSOperation)
                GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(SOperationTransaction.CompanyCode, SOperationTransaction.SCashState_InternalRef, SOperationTransaction.TransactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.AllOperations, SOperationNextList)

                If SOperationNextList Is Nothing OrElse SOperationNextList.Count = 0 Then
                    Return True
                Else

                    For Each operation As GSale.GSOperation In SOperationNextList

                        Dim sOperationMoreInfoList As New List(Of GSale.GSSaleMoreInfo)
                        operation.FindAllSSaleMoreInfos(sOperationMoreInfoList, False, Nothing, 0)

                        If sOperationMoreInfoList IsNot Nothing AndAlso sOperationMoreInfoList.Count <> 0 Then

                            For Each sOperationMoreInfo As GSale.GSSaleMoreInfo In sOperationMoreInfoList

                                If sOperationMoreInfo.Code.Value = _cLoyaltyMiles Then
                                    ' Quantity and Amount are added once per matching more-info
                                    ' entry. Example: two operations with quantities 1 and -1
                                    ' total 0, which the LoyaltyMiles = 0 test then accepts.
                                    LoyaltyMiles += operation.Quantity
                                    LoyaltyCardPrice += CDec(operation.Amount.Value)

                                    ' A SALE or DEBIT_SALE carrying a negative miles value marks
                                    ' the transaction as having credit miles. The stored Info
                                    ' value must convert to an integer.
                                    If (operation.OperationType = GSale.GDeclaration.EOperation.SALE Or operation.OperationType = GSale.GDeclaration.EOperation.DEBIT_SALE) AndAlso CType(sOperationMoreInfo.Info.Value, Integer) < 0 Then
                                        HasCreditMiles = True
                                    End If

                                    ' The miles recorded on the operation being cancelled are kept
                                    ' for the account balance test at the end.
                                    If operation.InternalRef = sOperation.InternalRef Then
                                        LoyaltyPurchaseOperationCount = CType(sOperationMoreInfo.Info.Value, Integer)
                                    End If
                                End If

                                ' If several operations carry a card number, the last one seen
                                ' wins.
                                If sOperationMoreInfo.Code.Value = _cLoyaltyMilesCard Then
                                    LoyaltyCardNumber = sOperationMoreInfo.Info.Value
                                End If
                            Next

                        End If

                    Next

                    ' With no net miles there is nothing to reverse, so the cancellation passes.
                    If LoyaltyMiles = 0 Then
                        Return True
                    End If

                    ' Miles that cost nothing are accepted without checking the card or the
                    ' account.
                    If LoyaltyMiles > 0 AndAlso LoyaltyCardPrice = 0 Then
                        Return True
                    End If

                    If Not String.IsNullOrEmpty(LoyaltyCardNumber) Then

                        'lecture des miles a partir de la carte
                        If GGlobal.MyGCard.MLoyaltyCard.Card Is Nothing OrElse CType(GGlobal.MyGCard.MLoyaltyCard.Card, GBCard.GCardCard).CardNumber <> LoyaltyCardNumber Then
                            ' bagde à lire
                            Dim newBadgeHisto = New GGCLient.GBadgeHisto
                            ' The loaded loyalty card is replaced only when none is loaded or its
                            ' number differs; the badge history is fetched with the True flag and
                            ' then the card is shown, and failure at either step rejects the
                            ' cancellation.
                            If GGlobal.MyGClient.FindBadgeHistoFromSerialNumber(sOperation.CompanyCode, New GBasic.GBString(LoyaltyCardNumber), True, newBadgeHisto) Then

                                Dim cardNumber As New GBasic.GBString
                                If GGlobal.MyGCard.MLoyaltyCard.ShowLoyaltyCard(newBadgeHisto, cardNumber) Then
                                Else
                                    Return False
                                End If

                            Else
                                Return False
                            End If

                        End If

                        ' Asks the card's management model how many units sOperation would debit
                        ' on the currently loaded card, using one sold product and a credit unit
                        ' of 1. This must come after the card check above so that the right card
                        ' is loaded.
                        Dim DebitParamater As New GBCard.GDebitParameter
                        Dim SoldProduct As GBCard.GSoldProduct = InitDebitParameterWithSaleOperation(sOperation)

                        DebitParamater.PriceGroupCode.Value = sOperation.PriceGroupCode.Value
                        DebitParamater.PriceGroupCompanyCode.Value = sOperation.CompanyCode.Value
                        DebitParamater.CreditUnit = 1

                        DebitParamater.SoldProducts.Add(SoldProduct)

                        GGlobal.MyGCard.MLoyaltyCard.ManagementModel.GetDebitParameterBeforePayment(GGlobal.MyGCard.MLoyaltyCard.Card, DebitParamater)

                        ' recherche du nombre de miles à déduire dans la target
                        If DebitParamater.DebitUnit * -1 = LoyaltyCardPrice Or sOperation.Amount.Value = System.Math.Abs(LoyaltyCardPrice) Then
                            ' Matches when the negated DebitUnit equals the summed price, or when
                            ' sOperation's amount equals its absolute value. Example: price -30
                            ' and DebitUnit 30 give -30 = -30, so it passes.
                            Return True
                        Else

                            ' On a mismatch without credit miles, control falls through to the
                            ' account balance test.
                            If HasCreditMiles Then
                                'avoir de miles
                                Return False
                            End If

                        End If

                    End If

                    ' recherche du nombre de miles à déduire dans le compte client
                    If GGlobal.MyGClient.IsConnected Then

                        ' The account test runs only while the client service is connected and a
                        ' client matches the card number; if either is missing the check passes.
                        ' An empty card number is still looked up as an empty serial.
                        Dim Client_Code As New GBasic.GBString
                        If GGlobal.MyGClient.FindClientFromSerialNumber(sOperation.CompanyCode, New GBasic.GBString(LoyaltyCardNumber), Client_Code, False) Then

                            With New GGCLient.GClient
                                .CompanyCode.Value = sOperation.CompanyCode.Value
                                .Code.Value = Client_Code.Value

                                ' Example: a balance of 40 with 50 miles recorded on sOperation
                                ' rejects the cancellation.
                                If .GetMilesAmount() < LoyaltyPurchaseOperationCount Then
                                    Return False
                                End If
                            End With


                        End If

                    End If

                    Return True

                End If

            Else
                ' An operation whose transaction can't be found passes the check.
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Builds the sold product for a card debit from a sale operation, which must not be Nothing.
    ''' Only CANCEL_SALE and CANCEL_CREDIT become PRINTING, so a negative quantity alone stays
    ''' NEW_SALE, unlike GetGSoldProductFromGSOperation.
    ''' </summary>
    Friend Function InitDebitParameterWithSaleOperation(ByVal so As GSale.GSOperation) As GBCard.GSoldProduct

        InitDebitParameterWithSaleOperation = New GBCard.GSoldProduct
        With InitDebitParameterWithSaleOperation

            .Amount.Value = so.Amount.Value

            .PriceGroupCode.Value = so.PriceGroupCode.Value
            .PriceGroupCompanyCode.Value = so.CompanyCode.Value

            .Quantity = so.Quantity

            .TicketCode.Value = so.TicketCode.Value
            .TicketCompanyCode.Value = so.TicketCompanyCode.Value
            .TicketMinUnit = so.TicketMinUnit
            .TicketUsage = so.Usage

            If so.OperationType = GSale.GDeclaration.EOperation.CANCEL_SALE Or so.OperationType = GSale.GDeclaration.EOperation.CANCEL_CREDIT Then
                .Type = GBCard.GDeclaration.ESoldProductType.PRINTING
            Else
                .Type = GBCard.GDeclaration.ESoldProductType.NEW_SALE
            End If

            .ValidityStartDate.Value = so.StartValidityDate.Value

        End With

    End Function

    ''' <summary>
    ''' Returns the miles value stored on the single operation matching the permission id. It
    ''' returns 0 when the permission is Nothing, no unique non-link operation exists, or no miles
    ''' entry is found.
    ''' </summary>
    Friend Function GetMilesFromPermission(ByVal login As LoginView, ByVal permission As GSDControl.PermissionView) As Integer
        Dim miles As Integer

        If permission Is Nothing Then
            miles = 0
        Else
            Dim SOperationBD As GSale.GSOperation = GetSoperationWithPermissionId(login, permission.Id)

            If SOperationBD Is Nothing Then
                miles = 0
            Else
                Dim SsaleMoreInfos As New GSale.GSSaleMoreInfo
                Dim SopMoreInfoLine As New GBasic.GBInteger
                ' Only the first more-info line of the miles entry is read.
                SopMoreInfoLine.Value = 1
                If SOperationBD.FindSSaleMoreInfo(New GBasic.GBString(_cLoyaltyMiles), SopMoreInfoLine, SsaleMoreInfos) Then
                    miles = SsaleMoreInfos.Info.Value
                Else
                    miles = 0
                End If
            End If
        End If

        Return miles
    End Function

    ''' <summary>
    ''' Loads the Invoice settings from GSeason.ini on first call and returns the cached footer
    ''' afterwards. The loaded flag is set before reading, so the file is read at most once even
    ''' when keys are missing; a missing Footer key leaves the previous footer value. Literal "\n"
    ''' sequences become line breaks.
    ''' </summary>
    Friend Function LoadInvoiceFooter() As String
        If Not IsInvoiceFooterLoaded Then
            IsInvoiceFooterLoaded = True
            Dim pathConfig As String = GGlobal.MyGBasic.GPath & "\ini\GSeason.ini"
            Dim value As String = String.Empty

            Dim config As New GBasic.GConfig
            config.Init(pathConfig)

            If config.ReadString("Invoice", "Footer", "", value, False) Then
                InvoiceFooterString = value.Replace("\n", vbCrLf)
            End If

            Dim fontName As String = String.Empty
            Dim fontSize As Double = 0
            Dim fontStyle As String = String.Empty

            ' A custom font needs all three font keys; if any read fails, the footer font falls
            ' back to Arial 9.75 regular.
            Dim provResult As Boolean = config.ReadString("Invoice", "FooterFontName", "", fontName, False)
            If provResult Then
                ' The size key falls back to 9 points when absent.
                provResult = config.ReadDouble("Invoice", "FooterFontSize", 9, fontSize)
            End If
            If provResult Then
                provResult = config.ReadString("Invoice", "FooterFontStyle", "", fontStyle, False)
            End If
            If provResult Then
                ' The style key is an integer value of FontStyle flags; for example "3" gives Bold
                ' plus Italic.
                Dim convStyle As FontStyle = CInt(fontStyle)
                footerFont = New Font(fontName, CSng(fontSize), convStyle, GraphicsUnit.Point)
            Else
                footerFont = New Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, GraphicsUnit.Point)
            End If

            ' The second language code is read only when MultiLang is true, and it must be an
            ' integer value of EListLanguage.
            provResult = config.ReadBoolean("Invoice", "MultiLang", False, MultiLang)
            If provResult AndAlso MultiLang Then
                If config.ReadString("Invoice", "SecondLang", "", value, False) Then
                    LanguageCode = CType(CInt(value), GData.GDeclaration.EListLanguage)
                End If
            End If
        End If

        Return InvoiceFooterString
    End Function

    ''' <summary>
    ''' Reads the whole Invoice section once and caches the e-mail body with "\n" turned into line
    ''' breaks. A missing file, section or EMailBody key leaves an empty body.
    ''' </summary>
    Friend Function LoadInvoiceEMailBody() As String

        If Not IsInvoiceEMailBodyLoaded Then
            IsInvoiceEMailBodyLoaded = True

            Dim iniConfig As Dictionary(Of String, String) = (New GBasic.GConfig).ReadSection(GGlobal.MyGBasic.GPath + "\ini\GSeason.ini", "Invoice")

            InvoiceEMailBodyString = String.Empty
            If Not iniConfig Is Nothing AndAlso iniConfig.ContainsKey("EMailBody") Then
                InvoiceEMailBodyString = iniConfig("EMailBody").Replace("\n", vbCrLf)
            End If
        End If

        Return InvoiceEMailBodyString

    End Function

    ''' <summary>
    ''' Looks for logo.bmp under the shared path's logos folder, in a subfolder named after the code
    ''' of the cash desk found by company and lock key. Any missing folder, file or cash desk gives
    ''' Nothing; otherwise the image is returned as bytes. The bitmap is disposed once the bytes
    ''' have been taken.
    ''' </summary>
    Private Function ExistsPOSLogo(ByVal login As LoginView) As Byte()
        Dim logoPath As String = System.IO.Path.Combine(GGlobal.MyGData.GSharedPath, "logos")
        If Not Directory.Exists(logoPath) Then
            Return Nothing
        End If

        Dim myGCashDesk As New GData.GCashDesk
        If Not GGlobal.MyGData.FindCashDeskWithLockKey(New GBasic.GBString(login.CompanyId), New GBasic.GBString(GGlobal.MyGBasic.GetLockKey), myGCashDesk) Then
            Return Nothing
        End If
        logoPath = System.IO.Path.Combine(logoPath, myGCashDesk.Code.Value)
        If Not Directory.Exists(logoPath) Then
            Return Nothing
        End If

        logoPath = System.IO.Path.Combine(logoPath, "logo.bmp")
        If Not System.IO.File.Exists(logoPath) Then
            Return Nothing
        End If

        Using logoBitmap As New Bitmap(logoPath)
            Return GGlobal.MyGBasic.ImageToBytes(logoBitmap)
        End Using
    End Function

    ''' <summary>
    ''' Maps the TICKET, PRINTER and EMAIL flags to a production mode. Each branch tests all three
    ''' flags, so every combination reaches exactly one branch, and the final Else is reached only
    ''' when all three are set; other bits are ignored. Example: TICKET plus EMAIL gives
    ''' TICKET_EMAIL.
    ''' </summary>
    Friend Function ConvertDeliveryMode(deliveryMode As InvoiceDeliveryModeEnum) As InvoiceProductionModeEnum
        Dim productionMode As InvoiceProductionModeEnum

        If Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.NONE
        ElseIf deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET
        ElseIf Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.INVOICE
        ElseIf Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.EMAIL
        ElseIf Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.INVOICE_EMAIL
        ElseIf deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET_EMAIL
        ElseIf deliveryMode.HasFlag(InvoiceDeliveryModeEnum.TICKET) AndAlso
            deliveryMode.HasFlag(InvoiceDeliveryModeEnum.PRINTER) AndAlso
            Not deliveryMode.HasFlag(InvoiceDeliveryModeEnum.EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET_INVOICE
        Else
            productionMode = InvoiceProductionModeEnum.ALL
        End If

        Return productionMode
    End Function

    ''' <summary>
    ''' Same mapping for delivery note properties, with PRINT_YES_TICKET, PRINT_YES_INVOICE and
    ''' SEND_YES_EMAIL in place of ticket, printer and e-mail; the two overloads must be changed
    ''' together to stay consistent.
    ''' </summary>
    Friend Function ConvertDeliveryMode(deliveryMode As GData.GDeclaration.EDeliveryNoteProperties) As InvoiceProductionModeEnum
        Dim productionMode As InvoiceProductionModeEnum

        If Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.NONE
        ElseIf deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET
        ElseIf Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.INVOICE
        ElseIf Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.EMAIL
        ElseIf Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.INVOICE_EMAIL
        ElseIf deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET_EMAIL
        ElseIf deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_TICKET) AndAlso
            deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.PRINT_YES_INVOICE) AndAlso
            Not deliveryMode.HasFlag(GData.GDeclaration.EDeliveryNoteProperties.SEND_YES_EMAIL) Then
            productionMode = InvoiceProductionModeEnum.TICKET_INVOICE
        Else
            productionMode = InvoiceProductionModeEnum.ALL
        End If

        Return productionMode
    End Function

End Module
