' Builds a sales-history report for a data carrier or one of its permissions, works out which
' actions to offer for a permission read from a carrier, and checks a chosen action before it
' runs. Both the report code and the action code resolve a permission the same way: they take the
' last read permission data for the carrier and use the permission Id as a zero-based index into
' its Permissions array. The report document and its dataset are kept in fields and are replaced
' on every call. The cancellation checks may also write the loyalty card read into
' _readLoyaltyCard. ValidatePermissionAction then accepts or delegates the action ids that
' GetPermissionActions hands out.
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports GBasic
Imports GBasicCS
Imports GData
Imports GSale
Imports Skidata
Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports Skidata.Services

Namespace AccessControl
    Partial Public Class GDataCarrierService
        Inherits DataCarrierService

        ''' <summary>
        ''' Fills a fresh DataCarrierDataSet with one row per matching sale operation, localizes the
        ''' header and column captions, and returns the report. The sale operations are searched
        ''' through more-info records: "CTNUM" matched against the data carrier Id for a DataCarrier
        ''' report, and "UPID" matched against the permission Id for Permission and
        ''' AdditionalProducts reports.
        ''' </summary>
        Private Function GetDataCarrierSaleOperationsReportDocument(login As LoginView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, reportType As SaleOperationsReportType) As ReportDocument
            ' Only the latest report and dataset are held. The document returned by the previous
            ' call is closed and disposed here, so a caller must be finished with it before
            ' requesting another report.
            If _dataCarrierSaleOperationsReport IsNot Nothing Then
                _dataCarrierSaleOperationsReport.Close()
                _dataCarrierSaleOperationsReport.Dispose()
            End If

            If _dataCarrierSaleOperationsDataSet IsNot Nothing Then
                _dataCarrierSaleOperationsDataSet.Dispose()
            End If

            _dataCarrierSaleOperationsDataSet = New DataCarrierDataSet()
            _dataCarrierSaleOperationsReport = New DataCarrierSaleOperationsReport()

            ' The dataset is bound before any rows are added. Rows added later in this method
            ' still appear, because the report reads from the same dataset object.
            _dataCarrierSaleOperationsReport.SetDataSource(_dataCarrierSaleOperationsDataSet)
            Dim companyid As String = String.Empty
            ' The title is the additional-products text for AdditionalProducts and the
            ' sales-history text for every other report type. IIf evaluates both FindMessage calls
            ' either way. companyid is passed in here and is later written into each row.
            InitializeReport(login, "SkiData.Resources.Actions.DataCarrier-View", IIf(reportType = SaleOperationsReportType.AdditionalProducts, FindMessage(LocalizationEnum.AdditionalProducts), FindMessage(LocalizationEnum.SalesHistory)).ToString(), _dataCarrierSaleOperationsReport, _dataCarrierSaleOperationsDataSet, companyid, True)

            ' Find the global company object
            Dim gcompany As GCompany = Nothing
            ' Without a login, gcompany stays Nothing and no more-info search below can run. The
            ' report then has headers but no rows.
            If login IsNot Nothing Then
                gcompany = GetGCompany(login.CompanyId)
            End If

            Dim colSOperation As New GCollectionGSOperation
            Dim dictQuantity As New Dictionary(Of GSOperation, Integer)
            Dim sdPermissionView As GSDControl.PermissionView = Nothing
            ' A DataCarrier report needs a company. If gcompany is Nothing, a DataCarrier request
            ' falls into the Else branch instead, where it can still set the permission header but
            ' matches neither inner report type.
            If reportType = SaleOperationsReportType.DataCarrier AndAlso gcompany IsNot Nothing Then

                Dim moreInfo As New GMoreInfo
                ' The search runs only when the company has a "CTNUM" more-info definition.
                ' FindSOperationsFromMoreInfo also fills dictQuantity, which sets row quantities
                ' later.
                If moreInfo.Find(gcompany.Code, New GBString("CTNUM")) = True Then
                    MyGSale.FindSOperationsFromMoreInfo(moreInfo, New GBasic.GBString(dataCarrier.Id), colSOperation, dictQuantity)
                End If

            Else
                ' permission.Id is taken as a zero-based index. For example, Id "2" with three
                ' read permissions selects the third one, and Id "3" selects nothing.
                Dim readPermissions As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
                If readPermissions.Permissions IsNot Nothing AndAlso _
                    readPermissions.Permissions.Length > 0 AndAlso _
                    Integer.Parse(permission.Id) < readPermissions.Permissions.Length Then

                    ' This value drives the permission label and number headers and the
                    ' PSuppressPermission parameter, even when no operations are found.
                    sdPermissionView = readPermissions.Permissions(Integer.Parse(permission.Id))

                    If reportType = SaleOperationsReportType.Permission AndAlso
                    gcompany IsNot Nothing Then
                        Dim moreInfo As New GMoreInfo
                        ' A Permission report looks up operations whose "UPID" more-info equals
                        ' the permission's Id, and it receives per-operation quantities.
                        If moreInfo.Find(gcompany.Code, New GBasic.GBString("UPID")) = True Then
                            MyGSale.FindSOperationsFromMoreInfo(moreInfo, New GBasic.GBString(sdPermissionView.Id), colSOperation, dictQuantity)
                        End If
                    ElseIf reportType = SaleOperationsReportType.AdditionalProducts AndAlso gcompany IsNot Nothing Then
                        Dim moreInfo As New GMoreInfo
                        If moreInfo.Find(gcompany.Code, New GBasic.GBString("UPID")) = True Then
                            ' The link-ticket search does not fill dictQuantity. For additional
                            ' products, the row quantity therefore comes from each operation's
                            ' LinkQuantity.
                            MyGSale.FindSOperationsLinkTicketFromMoreInfo(moreInfo, New GBasic.GBString(sdPermissionView.Id), colSOperation)
                        End If
                    End If
                End If
            End If


            If colSOperation IsNot Nothing Then
                ' The cash state is cached across iterations. It is reloaded only when an
                ' operation's company code or cash-state reference differs from the one last
                ' loaded, so consecutive operations of the same cash state cost one lookup.
                Dim gscashstate As New GSCashState
                For Each gsoperation As GSOperation In colSOperation
                    'If we are looking for permission report
                    If reportType = SaleOperationsReportType.Permission AndAlso dataCarrier IsNot Nothing Then
                        'If data carrier selected initially contains this operation
                        If CheckDataCarrier(gsoperation, dataCarrier) = False Then
                            ' In a Permission report, an operation is dropped unless one of its
                            ' CTNUM sale more-info entries names the currently selected data
                            ' carrier.
                            Continue For
                        End If
                    End If

                    If (gscashstate.CompanyCode.Value <> gsoperation.CompanyCode.Value) OrElse (gscashstate.InternalRef.Value <> gsoperation.SCashState_InternalRef.Value) Then
                        MyGSale.FindSCashState(gsoperation.CompanyCode, gsoperation.SCashState_InternalRef, gscashstate)
                    End If

                    Dim row As DataCarrierDataSet.SaleOperationRow = _dataCarrierSaleOperationsDataSet.SaleOperation.NewSaleOperationRow()
                    row.CompanyId = companyid
                    ' An open cash state shows only the shift text. A closed one shows its
                    ' accounting date, then "  -  ", then the shift text.
                    row.SCashState = IIf(gscashstate.Status = GSale.GDeclaration.ECashStateStatus.eCSSOpen,
                                         String.Empty,
                                         gscashstate.AccountingDate.DateFormatString()).ToString()

                    If Not String.IsNullOrEmpty(row.SCashState) Then row.SCashState &= "  -  "

                    row.SCashState &= GShiftService.GetShiftViewFromSCashState(login, gscashstate).StringRepresentation()

                    row.TransactionCode = gsoperation.TransactionCode.ToString()
                    row.SortOperationDate = gsoperation.OperationDate.Value
                    row.OperationDate = gsoperation.OperationDate.DateTimeFormatString()
                    row.ProductLabel = gsoperation.TicketLabel.Value

                    ' The sign comes from the operation's Quantity, and the magnitude comes from
                    ' dictQuantity, from LinkQuantity (additional products only), or stays 1. A
                    ' cancel operation flips the result. Example: Quantity -3, dictQuantity 2,
                    ' cancel type gives -1 * 2 * -1 = 2.
                    If gsoperation.Quantity >= 0 Then
                        row.Quantity = 1
                    Else
                        row.Quantity = -1
                    End If

                    If dictQuantity.ContainsKey(gsoperation) Then
                        row.Quantity *= dictQuantity(gsoperation)
                    ElseIf reportType = SaleOperationsReportType.AdditionalProducts Then
                        row.Quantity *= gsoperation.LinkQuantity
                    End If

                    If MyGSale.IsCancelOperation(gsoperation.OperationType) Then
                        row.Quantity *= -1
                    End If

                    row.ValidityValue = MakeValidityLabel(gsoperation)
                    row.UnitPrice = gsoperation.TicketPrice.Value
                    row.Credit = String.Empty

                    ' Credit stays blank for a zero unit count. Otherwise it shows NumberOfUnit as
                    ' text.
                    If gsoperation.NumberOfUnit <> 0 Then
                        row.Credit = gsoperation.NumberOfUnit.ToString()
                    End If

                    _dataCarrierSaleOperationsDataSet.SaleOperation.AddSaleOperationRow(row)
                Next
            End If

            ' The captions are localized by object name. Each string key must match the name of
            ' the text object in the report layout.
            CType(_dataCarrierSaleOperationsReport.ReportHeaderSection2.ReportObjects.Item("Identification"), TextObject).Text = FindMessage(LocalizationEnum.Identification)
            CType(_dataCarrierSaleOperationsReport.ReportHeaderSection4.ReportObjects.Item("DataCarrierText"), TextObject).Text = FindMessage(LocalizationEnum.SerialNumber)
            CType(_dataCarrierSaleOperationsReport.ReportHeaderSection6.ReportObjects.Item("PermissionLabelText"), TextObject).Text = FindMessage(LocalizationEnum.PermissionLabel)
            CType(_dataCarrierSaleOperationsReport.ReportHeaderSection8.ReportObjects.Item("PermissionNumberText"), TextObject).Text = FindMessage(LocalizationEnum.PermissionNumber)
            CType(_dataCarrierSaleOperationsReport.ReportHeaderSection10.ReportObjects.Item("SaleOperations"), TextObject).Text =
                IIf(reportType = SaleOperationsReportType.AdditionalProducts,
                    FindMessage(LocalizationEnum.AdditionalProducts),
                    FindMessage(LocalizationEnum.SalesHistory)).ToString()

            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("OperationDateColumn"), TextObject).Text = FindMessage(LocalizationEnum.Operation)
            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("ShiftTransactionColumn"), TextObject).Text = FindMessage(LocalizationEnum.ShiftTransaction)
            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("QuantityProductColumn"), TextObject).Text = FindMessage(LocalizationEnum.QuantityProduct)
            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("ValidityValueColumn"), TextObject).Text = FindMessage(LocalizationEnum.Validity)
            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("CreditColumn"), TextObject).Text = FindMessage(LocalizationEnum.Credit)
            CType(_dataCarrierSaleOperationsReport.Section2.ReportObjects.Item("AmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.Amount)

            ' The data-carrier value is cleared when no carrier is given. This stops the header
            ' from showing a stale value.
            If dataCarrier IsNot Nothing Then
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection5.ReportObjects.Item("DataCarrierValue"), TextObject).Text = dataCarrier.StringRepresentation
            Else
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection5.ReportObjects.Item("DataCarrierValue"), TextObject).Text = String.Empty
            End If

            If sdPermissionView IsNot Nothing Then
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection7.ReportObjects.Item("PermissionLabelValue"), TextObject).Text = sdPermissionView.Label
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection9.ReportObjects.Item("PermissionNumberValue"), TextObject).Text = sdPermissionView.Id
            Else
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection7.ReportObjects.Item("PermissionLabelValue"), TextObject).Text = String.Empty
                CType(_dataCarrierSaleOperationsReport.ReportHeaderSection9.ReportObjects.Item("PermissionNumberValue"), TextObject).Text = String.Empty
            End If
            ' The parameter is True whenever no permission was resolved. This is always the case
            ' for a DataCarrier report with a company, because sdPermissionView is set only in the
            ' Else branch above.
            _dataCarrierSaleOperationsReport.SetParameterValue("PSuppressPermission", sdPermissionView Is Nothing)

            ' The returned document stays referenced by the field, and the next call to this
            ' method closes and disposes it.
            Return _dataCarrierSaleOperationsReport
        End Function

        ''' <summary>
        ''' Walks every CTNUM sale more-info entry of the operation and returns True if any entry's
        ''' Info equals the carrier Id. The loop runs to the last entry even after a match. An
        ''' operation without CTNUM entries gives False.
        ''' </summary>
        Private Function CheckDataCarrier(operation As GSOperation, datacarrier As DataCarrierView) As Boolean
            Dim sSaleMoreInfo As New GSSaleMoreInfo
            Dim found As Boolean = False
            Dim hasInfo As Boolean = operation.FindFirstSSaleMoreInfo(sSaleMoreInfo, False, New GBString("CTNUM"), 0)
            While hasInfo
                If sSaleMoreInfo.Info.Value = datacarrier.Id Then found = True
                hasInfo = operation.FindNextSSaleMoreInfo(sSaleMoreInfo, False)
            End While
            Return found
        End Function

        ''' <summary>
        ''' Returns Nothing for a missing carrier or a foreign application. Otherwise it returns an
        ''' array, which is empty when no permission could be resolved. When present, actions are
        ''' added in this order: web ride history, recycling, blocking, unblocking, cancellation,
        ''' reloading, refund, paylater.
        ''' </summary>
        Public Overrides Function GetPermissionActions(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView) As DataCarrierActionView()
            If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then
                Return Nothing
            Else
                Dim readPermissions As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
                Dim sdPermissionView As GSDControl.PermissionView = Nothing

                Dim permissionIndex As Integer = 0
                ' TryParse is used here, so a non-numeric or out-of-range permission Id leaves
                ' sdPermissionView as Nothing and yields an empty action list.
                If Integer.TryParse(permission.Id, permissionIndex) AndAlso _
                    readPermissions.Permissions IsNot Nothing AndAlso _
                    permissionIndex < readPermissions.Permissions.Length Then

                    sdPermissionView = readPermissions.Permissions(permissionIndex)
                End If

                Dim priceGroupId As String = Nothing
                Dim gcompany As GCompany = HelperModule.GetGCompany(login.CompanyId)
                If login IsNot Nothing AndAlso gcompany IsNot Nothing Then
                    ' The price group id identifies which ticket definition to load at the
                    ' GetGTicket call below. It stays Nothing when no company is found.
                    priceGroupId = GGBasic.FormatId(gcompany.PriceGroup_CompanyCode, gcompany.PriceGroup_Code)
                End If

                Dim actions As New List(Of DataCarrierActionView)

                If sdPermissionView IsNot Nothing Then
                    ' Web ride history is offered for any resolved permission, provided the shared
                    ' action object exists.
                    If _ActionWebRideHistory IsNot Nothing Then
                        actions.Add(_ActionWebRideHistory)
                    End If
                    ' Recycling needs both the PermissionRecycling right and a permission the
                    ' reader marks as deletable.
                    If GetRight(login, RightEnum.PermissionRecycling) AndAlso sdPermissionView.IsDeleteable Then
                        actions.Add(New DataCarrierActionView(_cRecyclingId, FindMessage(LocalizationEnum.Recycling), DataCarrierActionTypeEnum.eDCASync))
                    End If

                End If
                ' All remaining actions depend on the permission's ticket, so they are skipped
                ' when it has no ticket code.
                If sdPermissionView IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(sdPermissionView.TicketCode) Then

                    ' The ticket is loaded by price group plus ticket company, code and usage. It
                    ' may be Nothing, and reloading, refund and paylater each check for that.
                    Dim gticket As GTicket = HelperModule.GetGTicket(priceGroupId, GGBasic.FormatId(New GBString(sdPermissionView.TicketCompanyCode), New GBString(sdPermissionView.TicketCode), sdPermissionView.TicketUsage))

                    ' Blocking requires the Block right, an active access control that supports
                    ' blocking, and a permission that is not yet blocked.
                    If GetRight(login, RightEnum.Block) AndAlso
                        GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing AndAlso
                        GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.GAC_Blocking) AndAlso
                        Not sdPermissionView.IsBlocked Then

                        Dim BlockingActionView As New DataCarrierActionView(_cBlockingId, FindMessage(LocalizationEnum.Blocking), DataCarrierActionTypeEnum.eDCASync)
                        BlockingActionView.Image = _imgBlocking
                        BlockingActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                        actions.Add(BlockingActionView)
                    End If
                    ' Unblocking also needs block-event support and a blocked permission. Because
                    ' IsBlocked is tested with opposite values, blocking and unblocking are never
                    ' both offered.
                    If GetRight(login, RightEnum.Unblock) AndAlso
                        GSDControl.GAccessControl.CurrentAccessControl IsNot Nothing AndAlso
                        GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.GAC_Blocking) AndAlso
                        GSDControl.GAccessControl.CurrentAccessControl.IsAccessControlFeatureSupported(GSDControl.GAccessControl.AccessControlFeaturesEnum.GAC_CheckPermissionBlockEvent) AndAlso
                        sdPermissionView.IsBlocked Then
                        Dim UnBlockingActionView As New DataCarrierActionView(_cUnblockingId, FindMessage(LocalizationEnum.Unblocking), DataCarrierActionTypeEnum.eDCASync)
                        UnBlockingActionView.Image = _imgUnblocking
                        UnBlockingActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                        actions.Add(UnBlockingActionView)
                    End If

                    ' Cancellation requires the right and, on an auto cash desk, a permission
                    ' context that can be read for this carrier.
                    If GetRight(login, RightEnum.CancellationByCard) AndAlso IsCancelationContextEnabled(login, dataCarrier.Id) Then
                        Dim colSOperation As New GCollectionGSOperation
                        Dim dictQuantity As New Dictionary(Of GSOperation, Integer)
                        Dim moreInfo As New GMoreInfo

                        ' This flag starts True and is only ever ANDed. Any linked permission that
                        ' blocks cancellation, or a failed miles check, turns it off for good.
                        Dim readyForLoyaltyCancellation As Boolean = True

                        ' The linked-ticket checks run only when exactly one sale operation
                        ' carries this permission's UPID. Zero or several matches fall to the
                        ' plain check in the outer Else.
                        If moreInfo.Find(New GBasic.GBString(login.CompanyId), New GBasic.GBString("UPID")) = True AndAlso
                            MyGSale.FindSOperationsFromMoreInfo(moreInfo, New GBasic.GBString(sdPermissionView.Id), colSOperation, dictQuantity) = True AndAlso
                            colSOperation.Count = 1 Then

                            Dim gsoperation As GSOperation = colSOperation.Item(1)

                            ' For a link operation, the main operation is loaded through
                            ' MainInternalRef. If that lookup fails, the link operation itself is
                            ' used.
                            If MyGSale.IsLinkOperation(colSOperation.Item(1).OperationType) Then
                                gsoperation = New GSOperation()
                                If Not MyGSale.FindSOperation(colSOperation.Item(1).MainInternalRef, gsoperation) Then
                                    gsoperation = colSOperation.Item(1)
                                End If
                            End If

                            ' The main ticket is looked up with the login company and the
                            ' operation's price group, using TicketMinUnit as the usage part of
                            ' the id.
                            Dim gMainticket As GTicket = HelperModule.GetGTicket(GGBasic.FormatId(New GBString(login.CompanyId), gsoperation.PriceGroupCode), GGBasic.FormatId(gsoperation.TicketCompanyCode, gsoperation.TicketCode, gsoperation.TicketMinUnit))

                            ' A ticket whose linked tickets are cancelable requires every linked
                            ' permission to be cancelable as well.
                            If (gMainticket IsNot Nothing AndAlso gMainticket.LinkedCancelable.Value) Then
                                ' The InternalRefs are equal only when the found operation was not
                                ' a link, or when its main operation could not be loaded. When a
                                ' separate main operation was found, no cancellation action is
                                ' added at all.
                                If gsoperation.InternalRef = colSOperation.Item(1).InternalRef Then
                                    ' The keys are compared with SerialNumberAndChipId. The
                                    ' carrier just read reuses readPermissions, and every other
                                    ' carrier is read again through GetPermissions.
                                    Dim dictTicketLinkedTickets As Dictionary(Of String, List(Of String)) = MyGSale.GetTicketAndLinkTicketPermissionInformationFromUPID(login.CompanyId, sdPermissionView.Id)
                                    If dictTicketLinkedTickets IsNot Nothing Then

                                        For Each stringTicket As String In dictTicketLinkedTickets.Keys

                                            Dim tmpReadPermissions As GSDControl.IReaderPermission.ReadPermissionData = readPermissions
                                            If readPermissions.SerialNumberAndChipId <> stringTicket Then
                                                tmpReadPermissions = GACPermission.GGACPermission.GetPermissions(login.CompanyId, stringTicket, True)
                                            End If

                                            If tmpReadPermissions IsNot Nothing AndAlso tmpReadPermissions.Permissions IsNot Nothing AndAlso tmpReadPermissions.Permissions.Length > 0 Then
                                                For Each linkedPermission As GSDControl.PermissionView In tmpReadPermissions.Permissions
                                                    ' A single linked permission that is not cancelable,
                                                    ' or is already cancelled, blocks the cancellation.
                                                    ' The inner loop stops at the first such permission.
                                                    readyForLoyaltyCancellation = readyForLoyaltyCancellation AndAlso linkedPermission.IsCancelable AndAlso Not linkedPermission.IsCanceled
                                                    If readyForLoyaltyCancellation = False Then
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            ' Leaves the loop over linked tickets as soon as one
                                            ' blocks the cancellation, so the remaining carriers
                                            ' are not read.
                                            If readyForLoyaltyCancellation = False Then Exit For
                                        Next
                                    End If

                                    If readyForLoyaltyCancellation Then
                                        ' The miles check runs only when every linked permission
                                        ' passed. It can also update _readLoyaltyCard.
                                        readyForLoyaltyCancellation = ValidateMilesCancelation(login, shift, transaction, sdPermissionView, gcompany)
                                    End If

                                    If readyForLoyaltyCancellation AndAlso sdPermissionView.IsCancelable AndAlso Not sdPermissionView.IsCanceled Then
                                        Dim CancellationActionView As New DataCarrierActionView(_cCancellationId, FindMessage(LocalizationEnum.Cancellation), DataCarrierActionTypeEnum.eDCATransaction)
                                        CancellationActionView.Image = _imgCancellation
                                        CancellationActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                                        actions.Add(CancellationActionView)
                                    End If
                                End If
                            Else
                                ' Without linked cancelation, the permission's own state decides.
                                ' ValidateMilesCancelation comes last in the AndAlso chain, so it
                                ' runs and touches _readLoyaltyCard only for a cancelable,
                                ' uncancelled permission.
                                If sdPermissionView.IsCancelable AndAlso Not sdPermissionView.IsCanceled AndAlso
                                ValidateMilesCancelation(login, shift, transaction, sdPermissionView, gcompany) Then

                                    Dim CancellationActionView As New DataCarrierActionView(_cCancellationId, FindMessage(LocalizationEnum.Cancellation), DataCarrierActionTypeEnum.eDCATransaction)
                                    CancellationActionView.Image = _imgCancellation
                                    CancellationActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                                    actions.Add(CancellationActionView)
                                End If

                            End If
                        Else
                            ' This is the same plain check for the case where the UPID lookup did
                            ' not give exactly one sale operation.
                            If sdPermissionView.IsCancelable AndAlso Not sdPermissionView.IsCanceled AndAlso
                            ValidateMilesCancelation(login, shift, transaction, sdPermissionView, gcompany) Then

                                Dim CancellationActionView As New DataCarrierActionView(_cCancellationId, FindMessage(LocalizationEnum.Cancellation), DataCarrierActionTypeEnum.eDCATransaction)
                                CancellationActionView.Image = _imgCancellation
                                CancellationActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                                actions.Add(CancellationActionView)
                            End If
                        End If
                    End If

                    ' Reloading needs a reloadable permission and a ticket whose reload group
                    ' ticket company and code are both non-empty.
                    If sdPermissionView.IsReloadable() AndAlso
                        gticket IsNot Nothing AndAlso
                        gticket.ReloadGroupTicket_CompanyCode.Value.Length > 0 AndAlso
                        gticket.ReloadGroupTicket_Code.Value.Length > 0 Then

                        Dim ReloadingActionView As New DataCarrierActionView(_cReloadingId, FindMessage(LocalizationEnum.Reloading), DataCarrierActionTypeEnum.eDCATransaction)
                        ReloadingActionView.Image = _imgReloading
                        ReloadingActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                        actions.Add(ReloadingActionView)
                    End If

                    ' Refund needs the Refund right, a refundable permission, and a ticket naming
                    ' both a refund ticket company and a refund ticket code.
                    If GetRight(login, RightEnum.Refund) AndAlso
                        sdPermissionView.IsRefundable AndAlso
                        gticket IsNot Nothing AndAlso
                        gticket.RefundTicket_CompanyCode.Value.Length > 0 AndAlso
                        gticket.RefundTicket_Code.Value.Length > 0 Then

                        Dim RefundActionView As New DataCarrierActionView(_cRefundId, FindMessage(LocalizationEnum.Refund), DataCarrierActionTypeEnum.eDCATransaction)
                        RefundActionView.Image = _imgRefund
                        RefundActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                        actions.Add(RefundActionView)
                    End If

                    ' Paylater is offered only for a negative remaining credit. For example, -5
                    ' qualifies but 0 does not. The ticket must also have a paylater contract type
                    ' other than none, with its company and code filled in.
                    If GetRight(login, RightEnum.Paylater) AndAlso
                        sdPermissionView.RemainingCredit < 0 AndAlso
                        sdPermissionView.IsPaylaterAble AndAlso
                        gticket IsNot Nothing AndAlso
                        gticket.PaylaterContractOver_Type <> GData.GDeclaration.ETicketPaylaterContractType.eCTNone AndAlso
                        Not String.IsNullOrEmpty(gticket.PaylaterContractOver_CompanyCode.Value) AndAlso
                        Not String.IsNullOrEmpty(gticket.PaylaterContractOver_Code.Value) Then

                        Dim PaylaterActionView As New DataCarrierActionView(_cPaylaterId, FindMessage(LocalizationEnum.PaylaterAction), DataCarrierActionTypeEnum.eDCATransaction)
                        PaylaterActionView.Image = _imgPaylater
                        PaylaterActionView.ImagePlacement = ImagePlacementEnum.eIPCenter
                        actions.Add(PaylaterActionView)
                    End If

                End If

                ' With no resolved permission, nothing has been added and the array is empty, not
                ' Nothing.
                Return actions.ToArray()
            End If
        End Function

        ''' <summary>
        ''' On an auto cash desk, cancellation needs a fresh permission read for the carrier that
        ''' returns at least one permission. Every other access control type passes without reading.
        ''' </summary>
        Private Function IsCancelationContextEnabled(login As LoginView, dataCarrierId As String) As Boolean

            ' context must be enabled if cancellation is possible.
            If GSDControl.GAccessControl.CurrentAccessControlType = GSDControl.GAccessControl.AccessControlTypeEnum.eGACAutoCashDesk Then
                Dim readPermissions As GSDControl.IReaderPermission.ReadPermissionData = GACPermission.GGACPermission.GetPermissions(login.CompanyId, dataCarrierId, True)
                If readPermissions Is Nothing OrElse _
                    readPermissions.Permissions Is Nothing OrElse _
                    readPermissions.Permissions.Length = 0 Then
                    'Must read permission context.
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' The miles check applies only to companies that allow "SEPLoyaltyMilesCard". Without a
        ''' company it passes. Without a matching sale operation it passes and leaves
        ''' _readLoyaltyCard unchanged. On success it stores the card read. On failure it clears the
        ''' card and refuses.
        ''' </summary>
        Private Function ValidateMilesCancelation(login As LoginView, shift As ShiftView, transaction As TransactionView, permission As GSDControl.PermissionView, company As GCompany) As Boolean
            ' The helper call receives this variable as the card read. Its value is copied into
            ' _readLoyaltyCard only when the helper reports success.
            Dim siLoyaltyReadCard As String = String.Empty

            If company IsNot Nothing AndAlso company.Allow("SEPLoyaltyMilesCard") Then
                ' The sale operation is found through the permission Id. That same operation is
                ' what the miles check evaluates.
                Dim sOperation As GSOperation = HelperModule.GetSoperationWithPermissionId(login, permission.Id)
                If sOperation Is Nothing Then
                    Return True
                End If
                If HelperModule.ValidateMilesCancelation(login, shift, sOperation, siLoyaltyReadCard) Then
                    _readLoyaltyCard = siLoyaltyReadCard
                Else
                    _readLoyaltyCard = String.Empty
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing for a foreign application. Blocking, unblocking and web ride history are
        ''' accepted without checks. The four transactional actions need a carrier and are handed to
        ''' ValidateAccessControlPermissionAction. Any other id, including recycling, gets a
        ''' not-implemented result.
        ''' </summary>
        Public Overrides Function ValidatePermissionAction(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, dataCarrier As DataCarrierView, application As DataCarrierApplicationView, permission As DataCarrierPermissionView, action As DataCarrierActionView) As ValidationView
            If application Is Nothing OrElse application.Id <> _cApplicationId Then
                Return Nothing
            ElseIf action.Id = _cBlockingId OrElse action.Id = _cUnblockingId OrElse action.Id = _cWebRideHistory Then
                Return New ValidationView(True)
            ElseIf action.Id = _cCancellationId OrElse action.Id = _cReloadingId OrElse action.Id = _cRefundId OrElse action.Id = _cPaylaterId Then

                If dataCarrier Is Nothing Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.NullDataCarrier))
                Else
                    Dim readPermissions As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
                    Dim sdPermissionView As GSDControl.PermissionView = Nothing

                    Dim permissionIndex As Integer = 0
                    ' This uses the same index resolution as GetPermissionActions. An unparsable
                    ' or out-of-range Id passes Nothing on as the permission.
                    If Integer.TryParse(permission.Id, permissionIndex) AndAlso _
                        readPermissions.Permissions IsNot Nothing AndAlso _
                        permissionIndex < readPermissions.Permissions.Length Then

                        sdPermissionView = readPermissions.Permissions(permissionIndex)
                    End If

                    ' The delegated check receives the action itself, so the one method validates
                    ' cancellation, reloading, refund and paylater.
                    Return ValidateAccessControlPermissionAction(login, shift, transaction, sdPermissionView, action)
                End If

            Else
                ' Any action id not listed above ends here and is refused with the
                ' not-yet-implemented text.
                Return New ValidationView(False, Skidata.Internationalization.LocalizedText.NotYetImplemented)
            End If
        End Function

    End Class
End Namespace
