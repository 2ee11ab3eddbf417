' Builds paylater sales operations from the attributes of a card permission, and maps a product
' operation back to the card and permission it came from. It also builds a ride-history report for
' a card, lists card media for recycling, and queues and watches recycling requests on a card
' printer. Operations made here carry SourceId "PaylaterByCard" and the permission index as their
' single source parameter. GetDataCarrierInformationFromProductOperation later parses that value
' to find the permission in the last read permission data. The fields _lastUsedRecycleMedium,
' _ridesReport and _ridesDataSet are shared between calls. RecycleInternal_ writes the remembered
' medium, and GetRecyclingMedia offers it as the default choice.
Imports Skidata.CashDeskServices
Imports Skidata.Client1Card
Imports Skidata.Services
Imports GSDControl

Namespace AccessControl
    Partial Public Class GDataCarrierService
        Inherits Skidata.CashDeskServices.DataCarrierService

#Region "Paylater"

        ''' <summary>
        ''' Builds one sales operation with quantity 1 from the permission's attribute values. The
        ''' returned array always holds exactly that one element. Customer, price category, product,
        ''' reload time and cancellation price all come from the attributes, while the ids come from
        ''' the ticket matched afterwards.
        ''' </summary>
        Private Function GetProductOperationsFromAccessControlPermissionPaylater(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                                      ByVal dataCarrier As DataCarrierView, ByVal permissionIndex As Integer, ByVal permission As PermissionView, _
                                                                      ByVal attributes As AttributeView()) As ProductOperationView()
            ' Create product operation
            Dim gProductOperation As ProductOperationView = New ProductOperationView
            gProductOperation.Type = ProductOperationTypeEnum.Sales
            ' Copies the inverse of the _unitPriceFound field, so that field's value at call time
            ' decides whether the operation is flagged as having no unit price.
            gProductOperation.NoUnitPrice = Not _unitPriceFound
            gProductOperation.Deposit = productOperation.Deposit
            gProductOperation.OrderVoucher = False
            gProductOperation.NoValidityEndDate = True
            gProductOperation.Quantity = 1

            ' Falls back to the full string representation when the source's short representation
            ' is null or empty.
            gProductOperation.PrimaryShortStringRepresentation = IIf(String.IsNullOrEmpty(productOperation.PrimaryShortStringRepresentation), productOperation.StringRepresentation, productOperation.PrimaryShortStringRepresentation)
            gProductOperation.StringRepresentation = productOperation.StringRepresentation

            ' Initialization of the customers
            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = Nothing
            ' Both shared values are cleared before the attribute loop. A B2B customer or voucher
            ' left over from an earlier card cannot carry over when this card has none; they are
            ' only set again in the B2B customer case below.
            DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = Nothing

            ' Stays Nothing unless a paylater product attribute with a value is present. It is
            ' then passed unchanged to GetGTicket and GetValidityUnitFromId.
            Dim ticketProductId As String = Nothing

            ' Attributes are handled in array order. If two attributes share a type id, the later
            ' one overwrites what the earlier one set on the operation.
            For Each attribute As AttributeView In attributes
                Select Case attribute.AttributeTypeId
                    Case _cB2CCustomerId
                        Dim B2CCustomer As ListItemView = attribute.Value
                        ' A missing list item or the none id leaves the operation without a B2C
                        ' customer.
                        If B2CCustomer Is Nothing OrElse B2CCustomer.Id = _cNoneId Then
                            gProductOperation.B2CCustomerId = Nothing
                        Else
                            gProductOperation.B2CCustomerId = B2CCustomer.Id
                        End If
                    Case _cB2BCustomerId
                        Dim B2BCustomer As ListItemView = attribute.Value
                        ' The B2B customer is loaded only for a real id. The permission's voucher
                        ' is copied only in that case, and only when it is non-empty.
                        If B2BCustomer IsNot Nothing AndAlso B2BCustomer.Id <> _cNoneId Then
                            DataCarrierFeature.GB2BCustomerService.MyInstance.B2BCustomerFromDataCarrier = B2BCustomerFeature.GB2BCustomerService.MyInstance.GetB2BCustomer(login, B2BCustomer.Id)
                            If permission.Voucher IsNot Nothing AndAlso permission.Voucher.Length > 0 Then
                                DataCarrierFeature.GTransactionAdditionalDataService.MyInstance.VoucherFromDataCarrier = permission.Voucher
                            End If
                        End If
                    Case _cPriceCategoryId
                        Dim priceCategory As ListItemView = attribute.Value
                        ' With no list item, the price category falls back to the login company's
                        ' price group, built with FormatId from its company code and code. If
                        ' login or company is missing, PriceCategoryId stays unset.
                        If priceCategory IsNot Nothing Then
                            gProductOperation.PriceCategoryId = priceCategory.Id
                        ElseIf login IsNot Nothing Then
                            Dim gCompany As GData.GCompany = GetGCompany(login.CompanyId)
                            If gCompany IsNot Nothing Then gProductOperation.PriceCategoryId = GBasic.GGBasic.FormatId(gCompany.PriceGroup_CompanyCode, gCompany.PriceGroup_Code)
                        End If
                    Case _cPaylaterProductId
                        Dim ticketProduct As ListItemView = attribute.Value
                        If ticketProduct IsNot Nothing Then ticketProductId = ticketProduct.Id
                    Case _cPaylaterTimeReloadId
                        ' Applied only when _lastFoundProduct is set. The attribute text is parsed
                        ' as a date, and only its time of day is kept, in minutes. For example,
                        ' 14:30 gives 14 * 60 + 30 = 870. Unparseable text leaves VariableValue
                        ' untouched.
                        If _lastFoundProduct IsNot Nothing Then
                            Dim reloadValidityEndDate As Date = Nothing
                            If Date.TryParse(attribute.Value.ToString, reloadValidityEndDate) Then
                                gProductOperation.VariableValue = reloadValidityEndDate.Hour * 60 + reloadValidityEndDate.Minute
                            End If
                        End If
                    Case _cCancellationPriceId
                        ' Because Quantity was set to 1 above, Amount equals the unit price. For
                        ' example, a price of 25 gives an amount of 25.
                        gProductOperation.UnitPrice = attribute.Value
                        gProductOperation.Amount = gProductOperation.Quantity * gProductOperation.UnitPrice
                End Select
            Next

            ' The ticket is looked up from the price category and product id gathered in the loop.
            ' When none is found, the product, category, consumer and validity ids stay unset.
            Dim ticket As GData.GTicket = GetGTicket(gProductOperation.PriceCategoryId, ticketProductId)

            If ticket IsNot Nothing Then
                ' ProductId and ValidityCategoryId both end with the validity unit taken from
                ' ticketProductId. Two products that differ only in that unit get distinct ids.
                gProductOperation.ProductId = GBasic.GGBasic.FormatId(ticket.CompanyCode, ticket.Code, GBasic.GGBasic.GetValidityUnitFromId(ticketProductId))
                gProductOperation.ProductCategoryId = GBasic.GGBasic.FormatId(ticket.ProductType_CompanyCode, ticket.ProductType_Code)
                gProductOperation.ConsumerCategoryId = GBasic.GGBasic.FormatId(ticket.CustomerType_CompanyCode, ticket.CustomerType_Code)
                gProductOperation.ValidityCategoryId = GBasic.GGBasic.FormatId(ticket.Unit_CompanyCode, ticket.Unit_Code, GBasic.GGBasic.GetValidityUnitFromId(ticketProductId))
            End If

            gProductOperation.ValidityStartDate = Date.Today
            ' Runs only after ValidityStartDate and the ticket ids have been filled in on the
            ' operation it receives.
            GProductOperationService.MyInstance.SetProductValidityEndDate(login, shift, transaction, gProductOperation)
            gProductOperation.CurrencyId = GBasic.GGBasic.FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)

            gProductOperation.DataCarrierId = dataCarrier.Id
            ' These two values are the keys read back by
            ' GetDataCarrierInformationFromProductOperation. For example, permission index 2 is
            ' stored as the single parameter "2".
            gProductOperation.SourceId = "PaylaterByCard"
            gProductOperation.SourceParameterIds = New String() {permissionIndex.ToString()}

            Return New ProductOperationView() {gProductOperation}
        End Function

#End Region

        ''' <summary>
        ''' Resolves the card id and permission for an operation created from a card. A numeric
        ''' parameter is used as an index into the last read permission data. A non-numeric
        ''' parameter is matched against permission Ids read from access control for the operation's
        ''' card. Every path that finds nothing ends by setting the outputs to an empty string and
        ''' Nothing.
        ''' </summary>
        Public Sub GetDataCarrierInformationFromProductOperation(login As LoginView, productOperation As ProductOperationView, ByRef dataCarrierId As String, ByRef gPermission As PermissionView)

            If productOperation.SourceId IsNot Nothing Then
                Select Case productOperation.SourceId
                    ' Only these four sources carry a single permission parameter. Any other
                    ' SourceId falls through to the reset at the end.
                    Case "CancellationByCard", "RefundByCard", "ReloadingByCard", "PaylaterByCard"
                        If productOperation.SourceParameterIds IsNot Nothing AndAlso productOperation.SourceParameterIds.Length = 1 Then
                            Dim permissionIndex As Integer
                            If Integer.TryParse(productOperation.SourceParameterIds(0), permissionIndex) Then
                                ' Find the permission in the last read permission data
                                Dim permissionData As IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, New DataCarrierView(productOperation.DataCarrierId, productOperation.DataCarrierId))
                                ' The index must be below the array length. For example, "2" with
                                ' three permissions returns the third one. A missing or shorter
                                ' array falls through and clears both outputs.
                                If permissionData.Permissions IsNot Nothing AndAlso permissionIndex < permissionData.Permissions.Length Then
                                    dataCarrierId = permissionData.SerialNumberAndChipId
                                    gPermission = permissionData.Permissions(permissionIndex)
                                    Exit Sub
                                End If
                            Else
                                ' A non-numeric parameter is treated as a permission Id.
                                ' Permissions are read again for the operation's card under the
                                ' login company.
                                Dim readPermissionData As IReaderPermission.ReadPermissionData = GACPermission.GGACPermission.GetPermissions(login.CompanyId, productOperation.DataCarrierId, True)
                                If readPermissionData IsNot Nothing AndAlso readPermissionData.Permissions IsNot Nothing AndAlso readPermissionData.Permissions.Length > 0 Then
                                    dataCarrierId = readPermissionData.SerialNumberAndChipId
                                    For Each permission As PermissionView In readPermissionData.Permissions
                                        ' The first permission whose Id equals the parameter is
                                        ' returned. With no match, the loop ends and the outputs
                                        ' are cleared.
                                        If permission.Id = productOperation.SourceParameterIds(0) Then
                                            gPermission = permission
                                            Exit Sub
                                        End If
                                    Next
                                End If
                            End If
                        End If
                End Select
            End If
            ' Reached whenever no earlier Exit Sub ran, so callers get an empty card id and no
            ' permission.
            dataCarrierId = String.Empty
            gPermission = Nothing
        End Sub

        ''' <summary>
        ''' Builds the ride-history report for a card, either for one chosen permission or for all
        ''' permissions last read from it. Returns Nothing when no card is given.
        ''' </summary>
        Private Function GetUseHistoryReportDocument(ByVal login As LoginView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal permission As DataCarrierPermissionView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
            If dataCarrier Is Nothing Then Return Nothing

            ' The report and data set are fields reused across calls. The previous ones are closed
            ' and disposed before new ones are created and bound together.
            If _ridesReport IsNot Nothing Then _ridesReport.Close() : _ridesReport.Dispose()
            If _ridesDataSet IsNot Nothing Then _ridesDataSet.Dispose()

            _ridesDataSet = New CashDeskDataSet
            _ridesReport = New RidesReport
            _ridesReport.SetDataSource(_ridesDataSet)

            ' Starts empty and is handed to InitializeReport. Whatever value it holds afterwards
            ' is written to every permission row below.
            Dim companyId As String = String.Empty
            InitializeReport(login, "SkiData.Resources.Objects.FreemotionReader", FindMessage(LocalizationEnum.TitleReport), _ridesReport, _ridesDataSet, companyId, True)

            ' The begin date comes from the configured start date, replaced by the current
            ' preference's RideStartDate when a preference exists. The end date is always the
            ' configured end date.
            Dim beginDate As Date = GGlobal.MyGData.GDConfig.StartDate.Value
            Dim currentPreference As Skidata.ConfiguratorServices.PreferenceView = HelperModule.GetCurrentPreference(login)
            If Not currentPreference Is Nothing Then beginDate = currentPreference.RideStartDate

            ' Without an access control, no rows are added, but the header texts below are still
            ' filled in.
            If Not GAccessControl.CurrentAccessControl Is Nothing Then
                Dim rideFilter As GRideFilter = New GRideFilter()
                rideFilter.CardSerialNumber = dataCarrier.Id
                Dim readPermissionData As IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
                ' When the last read contains permissions, each listed permission gets one
                ' permission row and its rides. Otherwise a single row keyed by the card id holds
                ' the rides for the whole card.
                If readPermissionData.Permissions IsNot Nothing AndAlso readPermissionData.Permissions.Length > 0 Then
                    Dim permissions As List(Of PermissionView) = New List(Of PermissionView)
                    If Not permission Is Nothing Then
                        ' The chosen permission's Id is parsed as an index into the last read
                        ' permissions, and the header shows that permission's Id. When all
                        ' permissions are listed, the header shows "*".
                        permissions.Add(readPermissionData.Permissions(Integer.Parse(permission.Id)))
                        CType(_ridesReport.ReportHeaderSection3.ReportObjects("TextPermissionNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = permissions(0).Id
                    Else
                        permissions.AddRange(readPermissionData.Permissions)
                        CType(_ridesReport.ReportHeaderSection3.ReportObjects("TextPermissionNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "*"
                    End If

                    For Each permissionItem As PermissionView In permissions
                        Dim permissionRow As CashDeskDataSet.PermissionRow = _ridesDataSet.Permission.NewPermissionRow()
                        permissionRow.CompanyId = companyId
                        permissionRow.Id = permissionItem.Id
                        ' When all permissions are listed, each label gets its Id in parentheses,
                        ' so label "Pass" with Id "1" becomes "Pass (1)".
                        If Not permission Is Nothing Then
                            permissionRow.Label = permissionItem.Label
                        Else
                            permissionRow.Label = permissionItem.Label & " (" & permissionItem.Id & ")"
                        End If
                        _ridesDataSet.Permission.AddPermissionRow(permissionRow)

                        ' The same filter object is reused for every permission. These fields are
                        ' overwritten on each pass, while CardSerialNumber stays the card id.
                        rideFilter.PermissionId = permissionItem.Id
                        rideFilter.PermissionSerialNumber = permissionItem.AccessControlPermId
                        rideFilter.TicketCompanyCode = permissionItem.TicketCompanyCode
                        rideFilter.TicketCode = permissionItem.TicketCode
                        rideFilter.Usage = permissionItem.TicketUsage

                        Dim rideHistory As GCollectionGRideView = GAccessControl.CurrentAccessControl.GetRideHistory(login.CompanyId, beginDate, GGlobal.MyGData.GDConfig.EndDate.Value, rideFilter, True)

                        If rideHistory IsNot Nothing Then
                            For Each ride As GRideView In rideHistory
                                Dim historyReportRow As CashDeskDataSet.HistoryReportRow = _ridesDataSet.HistoryReport.NewHistoryReportRow()

                                historyReportRow.PermissionId = permissionItem.Id
                                historyReportRow.HistorySource = FindMessage(LocalizationEnum.AccessControl)
                                historyReportRow.Location = ride.Location
                                historyReportRow._Date = ride.RideDate
                                historyReportRow.Operation = ride.Operation
                                historyReportRow.DebitCredit = ride.DebitCredit
                                historyReportRow.Remaining = ride.Remaining
                                historyReportRow.ErrorStatus = ride.ErrorStatus

                                _ridesDataSet.HistoryReport.AddHistoryReportRow(historyReportRow)
                            Next
                        End If

                        ' A used permission with no history object gets one row showing the
                        ' no-communication message. A used permission with an empty history,
                        ' handled next, gets the no-ride-data message instead. An unused
                        ' permission with no rides gets no history row.
                        If permissionItem.IsAlreadyUsed AndAlso rideHistory Is Nothing Then
                            Dim historyReportRow As CashDeskDataSet.HistoryReportRow = _ridesDataSet.HistoryReport.NewHistoryReportRow()

                            historyReportRow.PermissionId = permissionItem.Id
                            historyReportRow.HistorySource = FindMessage(LocalizationEnum.AccessControl)
                            historyReportRow.Location = FindMessage(LocalizationEnum.NoCommunication)

                            _ridesDataSet.HistoryReport.AddHistoryReportRow(historyReportRow)
                        End If

                        If permissionItem.IsAlreadyUsed AndAlso Not rideHistory Is Nothing AndAlso rideHistory.Count = 0 Then
                            Dim historyReportRow As CashDeskDataSet.HistoryReportRow = _ridesDataSet.HistoryReport.NewHistoryReportRow()

                            historyReportRow.PermissionId = permissionItem.Id
                            historyReportRow.HistorySource = FindMessage(LocalizationEnum.AccessControl)
                            historyReportRow.Location = FindMessage(LocalizationEnum.NoRideData)

                            _ridesDataSet.HistoryReport.AddHistoryReportRow(historyReportRow)
                        End If
                    Next
                    ' The group header text differs by branch. Here it is the unused-permission
                    ' message; the card-level branch uses the unused-data-carrier message.
                    CType(_ridesReport.GroupHeaderSection1.ReportObjects("UnusedPermission"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.UnusedPermission)
                Else
                    ' With no permissions read, one permission row keyed by the card id is added.
                    ' The rides are fetched with a filter that only sets the card serial number.
                    Dim permissionRow As CashDeskDataSet.PermissionRow = _ridesDataSet.Permission.NewPermissionRow()
                    permissionRow.CompanyId = companyId
                    permissionRow.Id = dataCarrier.Id
                    permissionRow.Label = FindMessage(LocalizationEnum.Rides)
                    _ridesDataSet.Permission.AddPermissionRow(permissionRow)

                    Dim rideHistory As GCollectionGRideView = GAccessControl.CurrentAccessControl.GetRideHistory(login.CompanyId, beginDate, GGlobal.MyGData.GDConfig.EndDate.Value, rideFilter, True)

                    If rideHistory IsNot Nothing Then
                        For Each ride As GRideView In rideHistory
                            Dim historyReportRow As CashDeskDataSet.HistoryReportRow = _ridesDataSet.HistoryReport.NewHistoryReportRow()

                            historyReportRow.PermissionId = dataCarrier.Id
                            historyReportRow.HistorySource = FindMessage(LocalizationEnum.AccessControl)
                            historyReportRow.Location = ride.Location
                            historyReportRow._Date = ride.RideDate
                            historyReportRow.Operation = ride.Operation
                            historyReportRow.DebitCredit = ride.DebitCredit
                            historyReportRow.Remaining = ride.Remaining
                            historyReportRow.ErrorStatus = ride.ErrorStatus

                            _ridesDataSet.HistoryReport.AddHistoryReportRow(historyReportRow)
                        Next
                    End If
                    CType(_ridesReport.GroupHeaderSection1.ReportObjects("UnusedPermission"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.UnusedDataCarrier)
                End If
            End If

            ' The header fields are always written, even without access control. Dates use
            ' day/month/year, so 5 March 2024 prints as 05/03/2024.
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("TextSerialNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dataCarrier.StringRepresentation
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("TextBeginDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = beginDate.ToString("dd/MM/yyyy")
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("TextEndDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GGlobal.MyGData.GDConfig.EndDate.Value.ToString("dd/MM/yyyy")

            CType(_ridesReport.ReportHeaderSection1.ReportObjects("Features"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Filters)
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("SerialNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.SerialNumber)
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("PermissionNumber"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.PermissionNumber)
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("BeginDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.BeginDate)
            CType(_ridesReport.ReportHeaderSection3.ReportObjects("EndDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.EndDate)

            CType(_ridesReport.GroupHeaderSection1.ReportObjects("HistorySource"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.HistorySource)
            CType(_ridesReport.GroupHeaderSection1.ReportObjects("Location"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Location)
            CType(_ridesReport.GroupHeaderSection1.ReportObjects("Date"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DateTranslation)
            CType(_ridesReport.GroupHeaderSection1.ReportObjects("Operation"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Operation)
            CType(_ridesReport.GroupHeaderSection1.ReportObjects("DebitCredit"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.DebitCredit)
            CType(_ridesReport.GroupHeaderSection1.ReportObjects("Remaining"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(LocalizationEnum.Remaining)

            ' Returns the field itself. The next call to this function closes and disposes this
            ' same instance.
            Return _ridesReport
        End Function

        ''' <summary>
        ''' Offers every card-type print support as a choice, with ids built by FormatId from
        ''' company code and code. Only values from the list are accepted. The default is the entry
        ''' matching the medium last used for recycling, or Nothing.
        ''' </summary>
        Public Overrides Function GetRecyclingMedia(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As ListAttributeTypeView

            Dim listAttributeType As New ListAttributeTypeView()
            listAttributeType.Id = _cRecyclingMediaId
            listAttributeType.ValueOutsideListAuthorized = False

            Dim listItemViews As New List(Of ListItemView)
            Dim lastUsedSupportListItemView As ListItemView = Nothing
            For Each printerSupport As GData.GPrintSupport In GData.GPrintSupport.GetSupports(GDevice.GDeclaration.SupportTypeEnum.Card)
                Dim listItem As New ListItemView
                listItem.Id = GBasic.GGBasic.FormatId(printerSupport.Support.CompanyCode, printerSupport.Support.Code)
                listItem.StringRepresentation = GGlobal.MyGData.GetLabel(printerSupport.Support)

                listItemViews.Add(listItem)
                ' Matching is by id. If the remembered medium is no longer among the supports, no
                ' default is set.
                If Not _lastUsedRecycleMedium Is Nothing AndAlso _lastUsedRecycleMedium.Id = listItem.Id Then
                    lastUsedSupportListItemView = listItem
                End If
            Next

            listAttributeType.DefaultValue = lastUsedSupportListItemView
            listAttributeType.List = listItemViews.ToArray
            Return listAttributeType
        End Function

        ''' <summary>
        ''' A missing medium, or one whose value is not a list item, gives a failed validation with
        ''' no message. Otherwise the recycle runs with no card and no permission, which is the bulk
        ''' recycling path.
        ''' </summary>
        Public Overrides Function RecycleDataCarriers(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, medium As AttributeView) As ValidationView
            If medium Is Nothing OrElse Not TypeOf medium.Value Is ListItemView Then
                Return New ValidationView(False)
            End If
            Return RecycleInternal_(login, productOperation, Nothing, Nothing, CType(medium.Value, ListItemView))
        End Function

        ''' <summary>
        ''' Accepts the medium as a list item or as a print support. Any other value fails with the
        ''' recycling error. With a card and permission, only that permission is sent along with the
        ''' request.
        ''' </summary>
        Private Function RecycleInternal_(login As LoginView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, permission As DataCarrierPermissionView, attributeValue As Object) As ValidationView
            Dim companyCode As String = String.Empty
            Dim code As String = String.Empty
            Dim paperSource As GDevice.GDeclaration.EPaperSource
            Dim localPrinterCode As Short = 0
            Dim distantPrinterCode As Short = 0

            If TypeOf attributeValue Is ListItemView Then
                Dim medium As ListItemView = CType(attributeValue, ListItemView)
                ' The list item id is split into company code and code, then used to find the
                ' printer and paper for card supports. An invalid result returns its own error
                ' message.
                companyCode = GBasic.GGBasic.GetCompanyCodeFromId(medium.Id).Value
                code = GBasic.GGBasic.GetCodeFromId(medium.Id).Value
                Dim printerAndPaper As GIssuingService.PrinterAndPaperStruct = GIssuingService.FindPrinterAndPaper(companyCode, code, GDevice.GDeclaration.SupportTypeEnum.Card)
                If Not printerAndPaper.Valid Then
                    Return New ValidationView(False, printerAndPaper.ErrorMessage)
                End If
                paperSource = printerAndPaper.PaperSource
                localPrinterCode = printerAndPaper.Printer.LocalPrinterCode
                distantPrinterCode = printerAndPaper.Printer.DistantPrinterCode
                ' The medium is remembered only when no permission is given, so GetRecyclingMedia
                ' preselects it the next time.
                If permission Is Nothing Then
                    _lastUsedRecycleMedium = medium
                End If
            ElseIf TypeOf attributeValue Is GData.GPrintSupport Then
                Dim printSupport As GData.GPrintSupport = CType(attributeValue, GData.GPrintSupport)
                companyCode = printSupport.Support.CompanyCode.Value
                code = printSupport.Support.Code.Value
                paperSource = printSupport.PrinterSource.Value
                localPrinterCode = printSupport.Printer.LocalPrinterCode
                distantPrinterCode = printSupport.Printer.DistantPrinterCode
            Else
                Return New ValidationView(False, FindMessage(LocalizationEnum.RecyclingError))
            End If

            Dim message As String = String.Empty
            Dim request As New GDevice.GRequest()
            ' This code, together with the cash desk code and the printer codes, is what
            ' FindRequestInProcess uses later to find the request while it runs.
            request.Code.Value = "Recycle" & GGlobal.MyGBasic.InternalRef().ToString()
            request.CompanyCode.Value = companyCode
            request.CashDeskCode.Value = GGlobal.MyGSale.SCashState.CashDeskCode.Value
            request.RequestType = GDevice.GDeclaration.ERequestType.Recycle
            request.PaperSource = paperSource
            request.Support = New GBasic.GCodeAndCompany(code, companyCode)
            request.LocalPrinterCode = localPrinterCode
            request.DistantPrinterCode = distantPrinterCode
            request.Status = GDevice.GDeclaration.ERequestStatus.Waiting
            request.IsSpecimen = False
            request.Quantity = 0

            ' With a card, the same id is set both as the serial number and as the serial number
            ' to check.
            If dataCarrier IsNot Nothing Then
                request.SerialNumber.Value = dataCarrier.Id
                request.SerialNumberToCheck.Value = dataCarrier.Id
                If permission IsNot Nothing Then
                    Dim readPermissionData As IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
                    ' When the card id differs from the one in the last read data, the function
                    ' returns Nothing, not a validation view.
                    If dataCarrier.Id <> readPermissionData.SerialNumberAndChipId Then
                        Return Nothing
                    End If
                    If GAccessControl.CurrentAccessControl Is Nothing Then
                        Return New ValidationView(False, FindMessage(LocalizationEnum.AccessControlNotAvailable))
                    End If
                    Dim permissionToRecycle As PermissionView = Nothing
                    Dim permissionIndex As Integer
                    ' The permission Id must parse as an index inside the last read permissions.
                    ' Otherwise the request is queued without PermissionsRawData.
                    If Integer.TryParse(permission.Id, permissionIndex) AndAlso readPermissionData.Permissions IsNot Nothing AndAlso permissionIndex < readPermissionData.Permissions.Length Then
                        permissionToRecycle = readPermissionData.Permissions(permissionIndex)
                    End If
                    If permissionToRecycle IsNot Nothing Then
                        Dim permissionResponse As New PermissionResponseView()
                        permissionResponse.Permissions = New GPermissionCollection()
                        permissionResponse.Permissions.Add(permissionToRecycle)
                        ' Only the one chosen permission is serialized into the request.
                        request.PermissionsRawData = permissionResponse.Serialize()
                    End If
                End If
            End If

            ' If the request cannot be stored, a failed validation carrying the exception text is
            ' returned before any waiting happens.
            If Not request.AddNew() Then
                Return New ValidationView(False, HelperModule.GetExceptionString())
            End If

            ' When the printer does not start within the wait, the queued request is deleted and
            ' printing is unpaused. The method then returns a failed validation with the
            ' recycling error.
            If Not request.WaitUntilBeginningTreatingRequest(10) Then
                request.DeleteWait()
                GGlobal.MyGDevice.StopPausePrint(request.LocalPrinterCode)
                Return New ValidationView(False, FindMessage(LocalizationEnum.RecyclingError))
            End If

            ' FindRequestInProcess fills resultRequest by the request's codes, and it is polled
            ' every 250 ms while the status is Waiting, InProcess, Printing or Encoding. The loop
            ' itself has no time limit.
            Dim resultRequest As New GDevice.GRequest()
            While resultRequest.Status = GDevice.GDeclaration.ERequestStatus.Waiting OrElse resultRequest.Status = GDevice.GDeclaration.ERequestStatus.InProcess OrElse resultRequest.Status = GDevice.GDeclaration.ERequestStatus.Printing OrElse resultRequest.Status = GDevice.GDeclaration.ERequestStatus.Encoding
                System.Threading.Thread.Sleep(250)
                GGlobal.MyGDevice.FindRequestInProcess(request.CashDeskCode, request.Code, request.LocalPrinterCode, request.DistantPrinterCode, resultRequest)
            End While

            ' The keycard and badge-history updates run on the finished request before its
            ' in-process entry is deleted.
            AddNewUpdateRKeycard(resultRequest)
            RemoveClientBadgeHisto(resultRequest, New GBasic.GBString(login.CompanyId))
            resultRequest.DeleteInProcess(True)

            ' With a card, the message reports "1." if the status is Done and "0." otherwise.
            ' After a failure it adds the recycling error, the status and any status text. It
            ' always ends by asking for the card to be read again on the last used reading medium.
            If dataCarrier IsNot Nothing Then
                message = FindMessage(LocalizationEnum.RecyclingQuantity)
                If permission IsNot Nothing Then
                    message = FindMessage(LocalizationEnum.RecyclingPermissionQuantity)
                End If
                message = message & " " & IIf(resultRequest.Status = GDevice.GDeclaration.ERequestStatus.Done, "1.", "0.").ToString()
                If resultRequest.Status <> GDevice.GDeclaration.ERequestStatus.Done Then
                    message = message & vbCrLf & FindMessage(LocalizationEnum.RecyclingError)
                    message = message & " " & resultRequest.GetStatus()
                    If Not String.IsNullOrEmpty(resultRequest.StatusText) Then
                        message = message & " - " & resultRequest.StatusText
                    End If
                End If
                If Not String.IsNullOrEmpty(message) Then
                    message &= vbCrLf & vbCrLf
                End If
                message = message & FindMessage(LocalizationEnum.ReadDataCarrierNeeded) & " " & _lastUsedReadingMedium.StringRepresentation & "."
            Else
                ' In bulk mode, the message reports the number printed. Stops by the user, an
                ' empty feeder, an empty hopper and Done count as normal ends and add no error
                ' text.
                message = FindMessage(LocalizationEnum.RecyclingQuantity) & " " & resultRequest.NumberOfPrinted.ToString() & "."
                If resultRequest.Status <> GDevice.GDeclaration.ERequestStatus.StoppedByUser AndAlso resultRequest.Status <> GDevice.GDeclaration.ERequestStatus.FeederEmpty AndAlso resultRequest.Status <> GDevice.GDeclaration.ERequestStatus.HopperEmpty AndAlso resultRequest.Status <> GDevice.GDeclaration.ERequestStatus.Done Then
                    message = message & vbCrLf & FindMessage(LocalizationEnum.RecyclingError) & " " & resultRequest.GetStatus()
                    If Not String.IsNullOrEmpty(resultRequest.StatusText) Then
                        message = message & " - " & resultRequest.StatusText
                    End If
                End If
            End If

            request = Nothing
            ' Success is reported whenever this point is reached. A failed printer status only
            ' shows in the message text.
            Return New ValidationView(True, message)
        End Function

    End Class
End Namespace
