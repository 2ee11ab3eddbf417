' Builds the permission-features printout for one permission on an access-control data carrier, as
' a Crystal Reports document bound to a typed dataset. The single function gets the last-read
' permission data for the carrier, picks one permission by its numeric id, and then fills
' captions, values, section-visibility parameters and dataset rows section by section. The report
' and dataset live in class fields, so each call first disposes whatever the previous call left
' behind. The returned report remains owned by those fields and is disposed on the next call to
' this function. Wherever a source value or lookup is missing, the matching value text is cleared
' or its section parameter is set False.
Imports GSDControl
Imports System.Drawing
Imports System.IO

Namespace AccessControl
Partial Public Class GDataCarrierService
    Inherits Skidata.CashDeskServices.DataCarrierService

#Region "Customization"
    ''' <summary>
    ''' Returns Nothing for carriers or applications this printout does not serve. Otherwise it
    ''' returns the freshly built report, which stays referenced by
    ''' _dataCarrierPermissionFeaturesReport, so callers must stop using it before this function
    ''' runs again. Each section of the report is written in both branches (permission found or
    ''' not), so no text survives from the layout defaults by accident.
    ''' </summary>
    Private Function GetPermissionFeaturesReportDocument(ByVal login As Skidata.CashDeskServices.LoginView, ByVal productOperation As Skidata.CashDeskServices.ProductOperationView, ByVal dataCarrier As Skidata.CashDeskServices.DataCarrierView, ByVal application As Skidata.CashDeskServices.DataCarrierApplicationView, ByVal permission As Skidata.CashDeskServices.DataCarrierPermissionView) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Only the application whose Id equals _cApplicationId gets a report. The cached report
        ' and dataset are still released in this branch, so switching to another carrier or
        ' application does not keep the previous printout's resources alive.
        If (dataCarrier Is Nothing) OrElse (application Is Nothing) OrElse (application.Id <> _cApplicationId) Then
            'we only want to print permission features for the accesscontrol carrier type (permissions)
            'Reset the report an all our datasets in a save way to prevent memory leak
            If _dataCarrierPermissionFeaturesReport IsNot Nothing Then
                ' Close and detaching the data source come before Dispose, so the engine lets go
                ' of the dataset before either object is torn down. The field is then set to
                ' Nothing so later calls see no stale instance.
                _dataCarrierPermissionFeaturesReport.Close()
                _dataCarrierPermissionFeaturesReport.SetDataSource(Nothing)
                _dataCarrierPermissionFeaturesReport.Dispose()
                _dataCarrierPermissionFeaturesReport = Nothing
            End If

            ' The dataset is disposed after the report that was bound to it, which keeps the
            ' teardown in the reverse order of construction.
            If _dataCarrierPermissionFeaturesDataSet IsNot Nothing Then
                _dataCarrierPermissionFeaturesDataSet.Dispose()
                _dataCarrierPermissionFeaturesDataSet = Nothing
            End If

            ' A Nothing result tells the caller there is no permission-features page for this
            ' carrier or application.
            Return Nothing
        End If

        'get the product information from the temporary storage
        'for ExtendedDisplay we reread the permission data from the backend to be sure that we have up to date data
        Dim permissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)

        'reset the report an all our datasets in a save way to prevent memory leak
        If _dataCarrierPermissionFeaturesReport IsNot Nothing Then
            ' Same teardown as the early-exit branch, repeated here because this call is about to
            ' replace both fields with new instances.
            _dataCarrierPermissionFeaturesReport.Close()
            _dataCarrierPermissionFeaturesReport.SetDataSource(Nothing)
            _dataCarrierPermissionFeaturesReport.Dispose()
            _dataCarrierPermissionFeaturesReport = Nothing
        End If

        If _dataCarrierPermissionFeaturesDataSet IsNot Nothing Then
            _dataCarrierPermissionFeaturesDataSet.Dispose()
            _dataCarrierPermissionFeaturesDataSet = Nothing
        End If

        'build the permission-specific datasets out of the permissionData
        _dataCarrierPermissionFeaturesDataSet = New DataCarrierDataSet()

        'build the permission-specific reports out of the permissionData
        _dataCarrierPermissionFeaturesReport = New DataCarrierPermissionFeaturesReport()
        ' The empty dataset is bound before any rows exist. The owner and specific-feature rows
        ' added further down go into this same dataset object.
        _dataCarrierPermissionFeaturesReport.SetDataSource(_dataCarrierPermissionFeaturesDataSet)

        ' companyId starts empty and is passed to InitializeReport together with the new report
        ' and dataset. Whatever value it holds after that call is stored on the owner row.
        Dim companyId As String = String.Empty
        Call HelperModule.InitializeReport(login, "SkiData.Resources.Actions.DataCarrier-View", FindMessage(GDataCarrierService.LocalizationEnum.AccessControlPermission), _dataCarrierPermissionFeaturesReport, _dataCarrierPermissionFeaturesDataSet, companyId, True)

        ' selectedPermission stays Nothing unless every check below passes. Each later section
        ' then tests it and falls back to empty text or hidden sections.
        Dim selectedPermission As GSDControl.PermissionView = Nothing
        Dim permId As Integer
        ' The view's Id is used as a position in the Permissions array, not matched against
        ' permission ids. For example, an Id of "2" with five entries selects the third element.
        ' An Id of "7" with five entries, or a non-numeric Id, leaves the selection empty.
        If Integer.TryParse(permission.Id, permId) = True Then
            If permissionData.Permissions IsNot Nothing AndAlso permId < permissionData.Permissions.Length Then
                selectedPermission = permissionData.Permissions(permId)
            End If
        End If

        ' The consumption warning text only carries the permission's status message for
        ' limited-usage permissions. In every other case, including no selection, it is set to an
        ' empty string.
        If selectedPermission IsNot Nothing AndAlso selectedPermission.StatusCode = GSDControl.PermissionView.StatusCodeEnum.LimitedUsagePermission Then
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection11.ReportObjects("TextConsumptionWarning"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.StatusMsg
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection11.ReportObjects("TextConsumptionWarning"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        ''''''' Contract Customer from Permission '''''''
        Dim permissionContractCustomer As GData.GContractCustomer = Nothing
        ' The B2B contract customer is resolved from the permission's company code and customer
        ' code combined by FormatId. The result, possibly Nothing, later decides whether the B2B
        ' and voucher sections show.
        If selectedPermission IsNot Nothing Then
            permissionContractCustomer = HelperModule.GetGContractCustomer(GBasic.GGBasic.FormatId(New GBasic.GBString(selectedPermission.B2BCustomerCompanyCode), New GBasic.GBString(selectedPermission.B2BCustomerCode)))
        End If
        '''''''''''''''''''''''''''

        ''''''' B2C Customer from Permission '''''''
        Dim ownerId As String = "DummyOwnerId"
        ' ownerId keeps its placeholder value unless a B2C client is found below. The owner row
        ' and every specific-feature row are keyed with this same value.
        Dim permissionGClient As GGCLient.GClient = Nothing

        'centralize the code for calculating remaining miles
        Dim miles As Integer = HelperModule.GetMilesFromPermission(login, selectedPermission)

        ' The client lookup runs only when the client service reports it is connected. FindClient
        ' fills the object passed to it, and a False result resets permissionGClient to Nothing.
        ' The photo, owner id and B2C section all depend on that outcome. Miles are computed above
        ' regardless of this lookup, but are only printed when a client is found.
        If selectedPermission IsNot Nothing AndAlso GGlobal.MyGClient.IsConnected Then
            permissionGClient = New GGCLient.GClient
            If GGlobal.MyGClient.FindClient(New GBasic.GBString(selectedPermission.B2CCustomerCompanyCode), New GBasic.GBString(selectedPermission.B2CCustomerCode), permissionGClient) = False Then
                permissionGClient = Nothing
            Else
                ownerId = permissionGClient.Code.Value
            End If
        End If
        '''''''''''''''''''''''''''''''''

        Dim ownerPhoto() As Byte = Nothing
        Dim ownerPhotoImage As Bitmap = Nothing

        ' The Finally block disposes the bitmap even if saving it to the stream throws. A Bitmap
        ' opened from a file keeps that file locked until it is disposed.
        Try
            ' The photo path is the client photo folder plus the client code with a .jpg
            ' extension. A missing file, or no client at all, falls back to the NoOwnerPicture
            ' resource, so ownerPhotoImage is never Nothing when it is saved.
            If permissionGClient IsNot Nothing Then
                Dim photoFileName As String = Path.Combine(GGlobal.MyGClient.GClientPhotoPath, permissionGClient.Code.Value & ".jpg")
                If File.Exists(photoFileName) Then
                    ownerPhotoImage = New Bitmap(photoFileName)
                Else
                    ownerPhotoImage = My.Resources.NoOwnerPicture
                End If
            Else
                ownerPhotoImage = My.Resources.NoOwnerPicture
            End If

            ' The image is re-encoded as BMP into a byte array, because the owner row stores the
            ' picture as bytes rather than as an image object.
            Using memoryStream As New MemoryStream()
                ownerPhotoImage.Save(memoryStream, Imaging.ImageFormat.Bmp)
                ownerPhoto = memoryStream.ToArray()
                memoryStream.Close()
            End Using
        Finally
            ' This disposes whichever image was used, the loaded file or the resource image, once
            ' its bytes have been copied out.
            If ownerPhotoImage IsNot Nothing Then
                ownerPhotoImage.Dispose()
            End If
        End Try

        ' Exactly one owner row is added per report. Its Id must equal the OwnerId written on the
        ' specific-feature rows below, which is why both use the same ownerId variable.
        Dim ownerRow As DataCarrierDataSet.OwnerRow = _dataCarrierPermissionFeaturesDataSet.Owner.NewOwnerRow
        ownerRow.CompanyId = companyId
        ownerRow.Id = ownerId
        ownerRow.Picture = ownerPhoto
        _dataCarrierPermissionFeaturesDataSet.Owner.AddOwnerRow(ownerRow)

        ' Every caption below is filled from the localized message table. The ReportObjects names
        ' must match text objects in the report layout, because each one is looked up by name and
        ' cast to TextObject.
        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection3.ReportObjects("Identification"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Identification)

        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection5.ReportObjects("DataCarrierText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.SerialNumber)
        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection7.ReportObjects("PermissionLabelText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.PermissionLabel)
        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection9.ReportObjects("TicketingNumberText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.TicketingNumber)
        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection16.ReportObjects("PermissionNumberText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.PermissionNumber)
        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection18.ReportObjects("ControlPermissionNumberText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.ControlPermissionNumber)

        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection11.ReportObjects("Consumption"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Consumption)

        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection13.ReportObjects("LastUseText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.LastUse)

        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection1.ReportObjects("Validity"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Validity)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection3.ReportObjects("ValidityPeriodText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.ValidityPeriod)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection5.ReportObjects("DomainText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.DomainString)

        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection9.ReportObjects("Features"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Features)

        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection11.ReportObjects("PriceCategoryText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.PriceCategory)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection13.ReportObjects("PriceText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Price)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection15.ReportObjects("B2BCustomerText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.B2BCustomer)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection17.ReportObjects("VoucherText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Voucher)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection19.ReportObjects("B2CCustomerText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.B2CCustomer)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection19.ReportObjects("MilesText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Miles)

        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection21.ReportObjects("Issuer"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Issuer)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection23.ReportObjects("CompanyText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.Company)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.CashDesk)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection27.ReportObjects("TicketNumberText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.TicketNumber)

        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection29.ReportObjects("ReservedForExperts"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.ReservedForExperts)
        CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection31.ReportObjects("DetailedInfoText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.DetailedInfo)

        'SERIAL NUMBER
        If dataCarrier IsNot Nothing Then
            ' The block status stays None when there is no current access-control instance, so the
            ' carrier then prints as not blocked.
            Dim dataCarrierStatus As DataCarrierStatusEnum = DataCarrierStatusEnum.None
            If GAccessControl.CurrentAccessControl Is Nothing = False Then
                dataCarrierStatus = GAccessControl.CurrentAccessControl.IsDataCarrierBlocked(login.CompanyId, New DataCarrierIdView(dataCarrier.Id))
            End If
            Dim dataCarrierText As String = String.Empty
            ' Only the BlockedApplication status marks the carrier as blocked. Its text becomes
            ' the carrier's string form, a space, the localized blocked word, and the blocking
            ' message in parentheses when one exists, for example "<carrier> <blocked word>
            ' (<message>)".
            If dataCarrierStatus = DataCarrierStatusEnum.BlockedApplication Then
                dataCarrierText = dataCarrier.StringRepresentation & " " & FindMessage(GDataCarrierService.LocalizationEnum.BlockedApplication)
                Dim blockingMsg As String = GAccessControl.CurrentAccessControl.GetBlockingMessage(login.CompanyId, New DataCarrierIdView(dataCarrier.Id))
                If String.IsNullOrEmpty(blockingMsg) = False Then
                    dataCarrierText &= " (" & blockingMsg & ")"
                End If
                ' PDataCarrierBlocked is the only output that differs between the blocked and
                ' not-blocked cases apart from the text itself.
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PDataCarrierBlocked", True)
            Else
                dataCarrierText = dataCarrier.StringRepresentation
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PDataCarrierBlocked", False)
            End If
            ' Both the normal and the blocked value objects receive identical text.
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection5.ReportObjects("DataCarrierValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dataCarrierText
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection5.ReportObjects("DatacarrierBlockedValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = dataCarrierText
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection5.ReportObjects("DataCarrierValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection5.ReportObjects("DatacarrierBlockedValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        'PERMISSIONS
        If selectedPermission IsNot Nothing Then
            ' TicketingPermId and AccessControlPermId are optional. An empty one prints as empty
            ' text, and PControlPermissionSectionVisible follows whether AccessControlPermId has a
            ' value.
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection7.ReportObjects("PermissionLabelValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.Label
            If String.IsNullOrEmpty(selectedPermission.TicketingPermId) = False Then
                CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection9.ReportObjects("TicketingNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.TicketingPermId
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection9.ReportObjects("TicketingNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection16.ReportObjects("PermissionNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.Id
            ' The visibility parameter and the value text below use the same emptiness test, so
            ' the control-permission section is shown exactly when it has a number to print.
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PControlPermissionSectionVisible", String.IsNullOrEmpty(selectedPermission.AccessControlPermId) = False)
            If String.IsNullOrEmpty(selectedPermission.AccessControlPermId) = False Then
                CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection18.ReportObjects("ControlPermissionNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.AccessControlPermId
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection18.ReportObjects("ControlPermissionNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection7.ReportObjects("PermissionLabelValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection9.ReportObjects("TicketingNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection16.ReportObjects("PermissionNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection18.ReportObjects("ControlPermissionNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        'CONSUMPTION
        'LAST USE
        If selectedPermission IsNot Nothing Then
            ' IsCapableLastUse decides whether the last-use section is shown at all. IsAlreadyUsed
            ' then chooses between the localized not-used text and a formatted date.
            If selectedPermission.IsCapableLastUse = True Then

                'Last use section
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PLastUseSectionVisible", True)

                ' A last-use time of exactly 00:00:00 is treated as date-only and printed with
                ' ToShortDateString. Any other time, even one second past midnight, prints the
                ' full date and time.
                If selectedPermission.IsAlreadyUsed = False Then
                    'Not used yet
                    CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection13.ReportObjects("LastUseValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.NotUsedYet)
                Else
                    'The last consumption date could be in some cases just a date (without time) 
                    'these cases were the product was used from the management application and user couldn't select between dates and date time.

                    If selectedPermission.LastUseDate.Hour = 0 AndAlso selectedPermission.LastUseDate.Minute = 0 AndAlso selectedPermission.LastUseDate.Second = 0 Then
                        'Case product sold over DK front-end and the user selected translation only for a specific date.
                        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection13.ReportObjects("LastUseValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.LastUseDate.ToShortDateString()
                    Else
                        'Case product sold over DK front-end and the user selected translation for a specific period.
                        'or
                        'In case of a season permission we will print just the last translation to see the last use of the product.
                        CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection13.ReportObjects("LastUseValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.LastUseDate.ToString()
                    End If
                End If
            Else
                'here is not time for last use
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PLastUseSectionVisible", False)
            End If

            '''''''''''''''''''''''''''''''''''''''' Specific feature section ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'offer permission features in the permission specific features section; if the permission was sold over GSDCard: the GSDCard doesn't have feature properties
            Dim displayProps() As GSDControl.PermissionView.DisplayProperty = selectedPermission.GetDisplayProperties

            ' Display properties are copied unchanged as name/value rows. A Nothing or empty array
            ' adds no rows.
            If displayProps Is Nothing = False AndAlso displayProps.Length > 0 Then
                'add all permission features of the selected permission
                For Each displayProp As GSDControl.PermissionView.DisplayProperty In displayProps
                    Dim specificFeatureRow As DataCarrierDataSet.SpecificFeatureRow = _dataCarrierPermissionFeaturesDataSet.SpecificFeature.NewSpecificFeatureRow
                    specificFeatureRow.OwnerId = ownerId
                    specificFeatureRow.Name = displayProp.Name
                    specificFeatureRow.Value = displayProp.Value
                    _dataCarrierPermissionFeaturesDataSet.SpecificFeature.AddSpecificFeatureRow(specificFeatureRow)
                Next
            End If

            ' Each more-info entry is resolved through the data service: the MoreInfo definition
            ' supplies the row name, and its type decides how the raw value is translated into a
            ' label. Entries whose definition is not found are skipped entirely and produce no
            ' row.
            Dim moreInfoProps() As GSDControl.PermissionView.MoreInfoProperty = selectedPermission.GetMoreInfoProperties
            If moreInfoProps IsNot Nothing Then
                For Each kvp As GSDControl.PermissionView.MoreInfoProperty In moreInfoProps
                    Dim moreInfo As New GData.GMoreInfo
                    ' FindMoreInfo fills the moreInfo object passed in. Its return value alone
                    ' decides whether a row is added.
                    If GGlobal.MyGData.FindMoreInfo(New GBasic.GBString(kvp.CompanyCode), New GBasic.GBString(kvp.Code), moreInfo) = True Then
                        ' The raw property value is the fallback text whenever the period-type or
                        ' info-list lookup below fails or is not attempted.
                        Dim valueText As String = kvp.Value
                        Dim subInfoItem As New GData.GInfoListItem
                        ' Period-type entries look the value up as a period-type code in the
                        ' calendar data. Other types look it up in the info list only when the
                        ' definition names an info list code.
                        If moreInfo.MIType = GData.GDeclaration.EMoreInfoType.PeriodType Then
                            Dim periodType As New GData.GPeriodType
                            If GGlobal.MyGData.FindPeriodType(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, GData.GDeclaration.ECalendarType.PeriodType, New GBasic.GBString(kvp.Value), periodType) = True Then
                                valueText = periodType.Label.Value
                            End If
                        Else
                            If String.IsNullOrEmpty(moreInfo.InfoListCode.Value) = False Then
                                If GGlobal.MyGData.FindInfoListItem(moreInfo.InfoList_CompanyCode, moreInfo.InfoListCode, New GBasic.GBString(kvp.Value), subInfoItem) = True Then
                                    valueText = subInfoItem.Label.Value
                                End If
                            End If
                        End If

                        ' More-info rows share the owner key and table with the display-property
                        ' rows, so both kinds appear together in the features list, display
                        ' properties first.
                        Dim specificFeatureRow As DataCarrierDataSet.SpecificFeatureRow = _dataCarrierPermissionFeaturesDataSet.SpecificFeature.NewSpecificFeatureRow
                        specificFeatureRow.OwnerId = ownerId
                        specificFeatureRow.Name = moreInfo.Label.Value
                        specificFeatureRow.Value = valueText
                        _dataCarrierPermissionFeaturesDataSet.SpecificFeature.AddSpecificFeatureRow(specificFeatureRow)
                    End If
                Next
            End If
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportHeaderSection13.ReportObjects("LastUseValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty

            'here is no time for last use
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PLastUseSectionVisible", False)
        End If

        'VALIDITY
        If selectedPermission IsNot Nothing Then
            ' The validity text has the form "[deposit prefix - ]start -> end". For example, a
            ' date-only deposit ticket prints "<deposit text> - <start date> -> <end date>". An
            ' unknown start date prints the localized unknown-date text in place of the start.
            Dim validityText As String = String.Empty
            If selectedPermission.IsKnownStartValididityDate = False Then
                If selectedPermission.IsDeposit Then
                    validityText &= FindMessage(GDataCarrierService.LocalizationEnum.DepositTicket) & " - "
                End If
                validityText &= FindMessage(GDataCarrierService.LocalizationEnum.UnknownDate)
            Else
                ' The start is printed as a date only when the permission is not flagged as
                ' date-and-hour or its time part is 00:00:00. Otherwise the full date and time is
                ' used. The deposit prefix is added in every branch.
                If selectedPermission.IsValidityDateAndHour = False OrElse (selectedPermission.StartValididityDate.Hour = 0 AndAlso selectedPermission.StartValididityDate.Minute = 0 AndAlso selectedPermission.StartValididityDate.Second = 0) Then
                    If selectedPermission.IsDeposit Then
                        validityText &= FindMessage(GDataCarrierService.LocalizationEnum.DepositTicket) & " - "
                    End If
                    validityText &= selectedPermission.StartValididityDate.ToShortDateString()
                Else
                    If selectedPermission.IsDeposit Then
                        validityText &= FindMessage(GDataCarrierService.LocalizationEnum.DepositTicket) & " - "
                    End If
                    validityText &= selectedPermission.StartValididityDate.ToString
                End If
            End If
            ' The arrow is always appended. When the end date is Date.MinValue or Date.MaxValue,
            ' nothing follows it, so an open-ended validity prints as "<start> -> ".
            validityText &= " -> "
            ' The end date uses the same date-only rule as the start date. The Min/Max guards
            ' inside both branches keep sentinel dates from being printed.
            If selectedPermission.IsValidityDateAndHour = False OrElse (selectedPermission.EndValidityDate.Hour = 0 AndAlso selectedPermission.EndValidityDate.Minute = 0 AndAlso selectedPermission.EndValidityDate.Second = 0) Then
                If selectedPermission.EndValidityDate > Date.MinValue AndAlso selectedPermission.EndValidityDate < Date.MaxValue Then
                    validityText &= selectedPermission.EndValidityDate.ToShortDateString()
                End If
            Else
                If selectedPermission.EndValidityDate > Date.MinValue AndAlso selectedPermission.EndValidityDate < Date.MaxValue Then
                    validityText &= selectedPermission.EndValidityDate.ToString()
                End If
            End If
            ' The finished validity text is written once, after both ends have been appended.
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection3.ReportObjects("ValidityPeriodValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = validityText

            'DOMAIN
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PDomainSectionVisible", (selectedPermission.DomainLabel Is Nothing = False AndAlso selectedPermission.DomainLabel.Length > 0))
            ' The domain value is filled only when DomainLabel has text, which matches the test
            ' used for PDomainSectionVisible just above.
            If selectedPermission Is Nothing = False AndAlso String.IsNullOrEmpty(selectedPermission.DomainLabel) = False Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection5.ReportObjects("DomainValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.DomainLabel
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection5.ReportObjects("DomainValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
            End If

            'FEATURES
            If selectedPermission.IsBlocked Then
                ' Only the blocked case shows text here. An unblocked permission clears
                ' BlockedValue to an empty string.
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection1.ReportObjects("BlockedValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FindMessage(GDataCarrierService.LocalizationEnum.BlockedValue)
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection1.ReportObjects("BlockedValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
            End If

        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection3.ReportObjects("ValidityPeriodValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PDomainSectionVisible", False)
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection5.ReportObjects("DomainText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        'PRICE CATEGORY
        If selectedPermission IsNot Nothing Then
            ' The price group is resolved from its company code and code joined by FormatId. When
            ' found, it prints as "label (code)" and the price-category section is shown;
            ' otherwise that section is hidden.
            Dim priceGroup As GData.GPriceGroup = HelperModule.GetGPriceGroup(GBasic.GGBasic.FormatId(New GBasic.GBString(selectedPermission.PriceGroupCompanyCode), New GBasic.GBString(selectedPermission.PriceGroupCode)))
            If priceGroup Is Nothing = False Then
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceCategorySectionVisible", True)
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection11.ReportObjects("PriceCategoryValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GGlobal.MyGData.GetLabel(priceGroup) & " (" & priceGroup.Code.Value & ")"
            Else
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceCategorySectionVisible", False)
            End If

            ' The price section depends only on IsKnownTicketPrice. The amount is formatted with
            ' the main currency's formatter, not with the permission's own currency.
            If selectedPermission.IsKnownTicketPrice = True Then
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceSectionVisible", True)
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection13.ReportObjects("PriceValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GGlobal.MyGData.MainCurrency.FormatCurr(selectedPermission.TicketPrice)
            Else
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceSectionVisible", False)
            End If

            'B2B CUSTOMER
            If permissionContractCustomer Is Nothing = False Then
                ' The B2B section shows the contract customer's label. The voucher section's
                ' visibility takes NumberOfVoucher.Value from that contract customer directly,
                ' while the voucher text comes from the permission.
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2BCustomerSectionVisible", True)
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection15.ReportObjects("B2BCustomerValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GGlobal.MyGData.GetLabel(permissionContractCustomer)

                _dataCarrierPermissionFeaturesReport.SetParameterValue("PVoucherSectionVisible", permissionContractCustomer.NumberOfVoucher.Value)
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection17.ReportObjects("VoucherValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.Voucher

            Else
                'the selected permission does not allow sale to a B2B customer
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2BCustomerSectionVisible", False)
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PVoucherSectionVisible", False)
            End If

            'B2C CUSTOMER
            If permissionGClient Is Nothing = False Then
                ' The B2C section prints the client as "label (code)" and adds the miles computed
                ' earlier. It is shown only when the client lookup above succeeded.
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2CCustomerSectionVisible", True)
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection19.ReportObjects("B2CCustomerValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GGlobal.MyGData.GetLabel(permissionGClient) & " (" & permissionGClient.Code.Value & ")"
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection19.ReportObjects("MilesValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = miles.ToString
            Else
                _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2CCustomerSectionVisible", False)
            End If

        Else
            ' With no selected permission, all price and customer sections are hidden, so no
            ' leftover values from the layout are shown.
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceCategorySectionVisible", False)
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PPriceSectionVisible", False)
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2BCustomerSectionVisible", False)
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PB2CCustomerSectionVisible", False)
            _dataCarrierPermissionFeaturesReport.SetParameterValue("PVoucherSectionVisible", False)
        End If

        'ISSUER
        If selectedPermission IsNot Nothing Then
            ' The issuer company prefers IssuerCompanyLabel. When that is empty it falls back to
            ' IssuerControlId, but only if that id is positive, and otherwise prints nothing.
            If selectedPermission.IssuerCompanyLabel IsNot Nothing AndAlso selectedPermission.IssuerCompanyLabel.Length > 0 Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection23.ReportObjects("CompanyValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.IssuerCompanyLabel
            ElseIf selectedPermission.IssuerControlId > 0 Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection23.ReportObjects("CompanyValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.IssuerControlId.ToString
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection23.ReportObjects("CompanyValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If

            Dim permissionCashDesk As New GData.GCashDesk
            ' The cash desk record is looked up only when both the company code and the cash desk
            ' code are non-empty. The code stored on the found record is printed in that case.
            If selectedPermission.IssuerG7CompanyCode IsNot Nothing AndAlso selectedPermission.IssuerG7CompanyCode.Length > 0 AndAlso selectedPermission.CashDeskCode IsNot Nothing AndAlso selectedPermission.CashDeskCode.Length > 0 AndAlso GGlobal.MyGData.FindCashDesk(New GBasic.GBString(selectedPermission.IssuerG7CompanyCode), New GBasic.GBString(selectedPermission.CashDeskCode), permissionCashDesk) = True Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = permissionCashDesk.Code.Value
            ElseIf String.IsNullOrEmpty(selectedPermission.CashDeskCode) = False Then
                ' When the cash desk lookup fails but a cash desk code exists, the raw code is
                ' printed as is.
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.CashDeskCode
            Else
                ' With no cash desk code at all, both the caption and the value are cleared, so
                ' the row prints blank instead of a caption with no value.
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskText"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If

            ' Ticket numbers of zero or below are treated as absent and print as empty text.
            If selectedPermission.TicketNumber > 0 Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection27.ReportObjects("TicketNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.TicketNumber.ToString
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection27.ReportObjects("TicketNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection23.ReportObjects("CompanyValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection25.ReportObjects("CashDeskValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection27.ReportObjects("TicketNumberValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        'RESERVED FOR EXPERTS
        If selectedPermission IsNot Nothing Then
            ' The expert-only detail text is copied as is when present. A Nothing or empty value
            ' clears the field.
            If selectedPermission.InfoDetail IsNot Nothing AndAlso selectedPermission.InfoDetail.Length > 0 Then
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection31.ReportObjects("DetailedInfoValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = selectedPermission.InfoDetail
            Else
                CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection31.ReportObjects("DetailedInfoValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
            End If
        Else
            CType(_dataCarrierPermissionFeaturesReport.ReportFooterSection31.ReportObjects("DetailedInfoValue"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = String.Empty
        End If

        ' The returned instance is the same object held in _dataCarrierPermissionFeaturesReport.
        ' The next call to this function closes and disposes it.
        Return _dataCarrierPermissionFeaturesReport

    End Function
#End Region

End Class
End Namespace
