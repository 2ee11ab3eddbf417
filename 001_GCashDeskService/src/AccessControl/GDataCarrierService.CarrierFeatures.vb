' Builds report documents that describe a data carrier for the access-control application.
' GetPermissionReports offers four report entries, each with a fixed Id string.
' GetPermissionReportDocument maps a chosen Id back to the method that renders it, so the Id
' strings in both methods must stay identical. GetDataCarrierFeaturesReportDocument fills a
' DataCarrierDataSet with one owner row and one row per permission read from the carrier, then
' binds it to a features report. The report and its data set live in class fields, so each call
' closes and disposes the previous pair before building a new one.
#Region "Imports"

Imports System.IO

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging

Imports CrystalDecisions.CrystalReports.Engine
Imports GData
Imports GGCLient
Imports GBasic
Imports GDevice
Imports GSDControl
Imports Skidata.CashDeskServices
Imports Skidata.Internationalization
Imports Skidata.Resources
Imports Skidata.Services

#End Region

Namespace AccessControl


  ''' <summary>
  ''' Partial class for AccessControl data carrier service
  ''' </summary>
  Partial Public Class GDataCarrierService

    Inherits DataCarrierService

#Region "Constants"

#End Region

    #Region "Attributes"

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Reads the last permission data for the carrier, resolves its owner client, and returns the
    ''' features report with its Owner and Permission tables filled from that data. Returns Nothing
    ''' when no carrier is given.
    ''' </summary>
    Private Function GetDataCarrierFeaturesReportDocument(ByVal login As LoginView,
                                                          ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView) As ReportDocument


      If (dataCarrier Is Nothing) Then
        Return Nothing
      End If

      ' This permission data drives both the owner lookup (client code, chip type, serial number)
      ' and the permission rows built further down.
      Dim readPermissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)

      ' Must close the report document before to dispose it (in different way,
      ' an error occurs)
      If Not (_dataCarrierFeaturesReport Is Nothing) Then
        CType(_dataCarrierFeaturesReport, ReportDocument).Close()
        ' A report returned by an earlier call is disposed here, so a caller must not keep using
        ' it after calling this method again.
        _dataCarrierFeaturesReport.Dispose()
      End If

      If (Not _dataCarrierFeaturesDataSet Is Nothing) Then
        _dataCarrierFeaturesDataSet.Dispose()
      End If

      ' Create new data set and report
      _dataCarrierFeaturesDataSet = New DataCarrierDataSet
      _dataCarrierFeaturesReport = New DataCarrierFeaturesReport

      ' The data source is bound while the data set is still empty. It is bound again once the
      ' owner and permission rows below have been added.
      _dataCarrierFeaturesReport.SetDataSource(_dataCarrierFeaturesDataSet)

      ' Starts empty and is handed to InitializeReport with the report and data set. Whatever
      ' value it holds afterwards becomes the owner row's CompanyId.
      Dim companyId As String = String.Empty
      InitializeReport(login, "SkiData.Resources.Actions.DataCarrier-View", _
        FindMessage(LocalizationEnum.DataCarrier), _
        _dataCarrierFeaturesReport, _dataCarrierFeaturesDataSet, companyId, True)

      ' Get the GCompany of the login
      Dim company As GCompany = Nothing
      If (Not login Is Nothing) Then
        company = HelperModule.GetGCompany(login.CompanyId)
      End If

      ' Get the client
      Dim client As GClient
      ' Fallback owner key used when no client is found. The owner row and every permission row
      ' share ownerId, which links the permissions to the owner in the data set.
      Dim ownerId As String = "DummyOwnerId"

      client = New GClient()
      ' Find the owner from client code if the Id is present on the data carrier
      Dim codeValue As New GBString()

      ' Client code priority: a client code stored on the carrier wins. Otherwise, for a non-RFID
      ' chip while the client service is connected, the code is looked up by company code and
      ' serial number, and a failed lookup clears it. An RFID chip or a disconnected service
      ' leaves the code empty.
      If (Not readPermissionData.PersoClient Is Nothing _
        AndAlso Not readPermissionData.PersoClient.ClientCode Is Nothing _
        AndAlso readPermissionData.PersoClient.ClientCode.Length > 0) Then
        codeValue.Value = readPermissionData.PersoClient.ClientCode
      ElseIf (Not company Is Nothing AndAlso readPermissionData.ChipId <> GDevice.GDeclaration.EChipType.Rfid AndAlso GGlobal.MyGClient.IsConnected) Then
        If Not GGlobal.MyGClient.FindClientFromSerialNumber(company.Code, New GBString(readPermissionData.SerialNumberAndChipId), codeValue, True) Then
          codeValue.Value = String.Empty
        End If
      End If
      ' A missing company, an empty code or a failed FindClient drops the client, which hides the
      ' owner section and keeps the fallback ownerId. Otherwise the client's code becomes the
      ' owner key.
      If (company Is Nothing OrElse codeValue.Value Is Nothing OrElse codeValue.Value.Length = 0 _
       OrElse Not GGlobal.MyGClient.FindClient(company.Code, codeValue, client)) Then
        client = Nothing
      Else
        ownerId = client.Code.Value
      End If

      ' Client photo
      Dim pictureData As Byte() = Nothing
      Dim ownerPicture As Bitmap = Nothing
      Try
        If Not client Is Nothing Then
          ' The photo is looked up as the client code plus ".jpg" in the client photo folder. If
          ' no file exists, or there is no client, the default picture is used instead.
          Dim pictureFile As String = Path.Combine(GGlobal.MyGClient.GClientPhotoPath, client.Code.Value & ".jpg")
          If File.Exists(pictureFile) Then
            ownerPicture = New Bitmap(pictureFile)
          Else
            ownerPicture = My.Resources.NoOwnerPicture()
          End If
        Else
          ownerPicture = My.Resources.NoOwnerPicture()
        End If
        ' Re-encoding the image as BMP into a byte array lets the Finally block dispose the bitmap
        ' while the picture bytes stay in the owner row.
        Using stream As New MemoryStream
          ownerPicture.Save(stream, ImageFormat.Bmp)
          pictureData = stream.ToArray
          stream.Close()
        End Using
      Finally
        If Not ownerPicture Is Nothing Then
          ownerPicture.Dispose()
        End If
      End Try
      ' Exactly one owner row is added per report, keyed by ownerId.
      Dim ownerRow As DataCarrierDataSet.OwnerRow = _dataCarrierFeaturesDataSet.Owner.NewOwnerRow()
      ownerRow.CompanyId = companyId
      ownerRow.Id = ownerId
      ownerRow.Picture = pictureData
      _dataCarrierFeaturesDataSet.Owner.AddOwnerRow(ownerRow)

      ' Format titles
      CType(_dataCarrierFeaturesReport.ReportHeaderSection3.ReportObjects("Identification"), TextObject).Text = FindMessage(LocalizationEnum.Identification)
      CType(_dataCarrierFeaturesReport.ReportHeaderSection5.ReportObjects("SerialNumberText"), TextObject).Text = FindMessage(LocalizationEnum.SerialNumber)
      CType(_dataCarrierFeaturesReport.OwnerSection1.ReportObjects("Owner"), TextObject).Text = FindMessage(LocalizationEnum.Owner)
      CType(_dataCarrierFeaturesReport.OwnerSection3.ReportObjects("NameText"), TextObject).Text = FindMessage(LocalizationEnum.Name)
      CType(_dataCarrierFeaturesReport.DetailSection1.ReportObjects("Features"), TextObject).Text = FindMessage(LocalizationEnum.Features)
      CType(_dataCarrierFeaturesReport.DetailSection1.ReportObjects("PermissionLabelText"), TextObject).Text = FindMessage(LocalizationEnum.PermissionLabel)
      CType(_dataCarrierFeaturesReport.DetailSection1.ReportObjects("ValidityStartDateText"), TextObject).Text = FindMessage(LocalizationEnum.ValidityStartDate)
      CType(_dataCarrierFeaturesReport.DetailSection1.ReportObjects("ValidityEndDateText"), TextObject).Text = FindMessage(LocalizationEnum.ValidityEndDate)
      CType(_dataCarrierFeaturesReport.DetailSection1.ReportObjects("LastUseDateText"), TextObject).Text = FindMessage(LocalizationEnum.LastUseDate)

      ' Create and fill format table values
      If (Not dataCarrier Is Nothing) Then
        ' The serial-number field shows the carrier's string representation.
        CType(_dataCarrierFeaturesReport.ReportHeaderSection5.ReportObjects("SerialNumberValue"), TextObject).Text = dataCarrier.StringRepresentation
      Else
        CType(_dataCarrierFeaturesReport.ReportHeaderSection5.ReportObjects("SerialNumberValue"), TextObject).Text = String.Empty
      End If

      ' Format the owner name
      If (Not client Is Nothing) Then
        ' The owner name is shown as the client label followed by its code in parentheses. For
        ' example, a client labelled Guest with code 42 shows "Guest (42)".
        _dataCarrierFeaturesReport.SetParameterValue("POwnerSectionVisible", True)
        CType(_dataCarrierFeaturesReport.OwnerSection3.ReportObjects("NameValue"), TextObject).Text = GGlobal.MyGData.GetLabel(client) & " (" & client.Code.Value & ")"
      Else
        _dataCarrierFeaturesReport.SetParameterValue("POwnerSectionVisible", False)
      End If

      ' Set if the data carrier is blocked
      _dataCarrierFeaturesReport.SetParameterValue("PDataCarrierBlocked", False)
      ' PDataCarrierBlocked is set to False first and is switched on only when an access control
      ' instance exists and reports IsPrintedBlocked; any other status leaves it False. A
      ' non-empty blocking message is appended in parentheses after the localized blocked text.
      If (Not GAccessControl.CurrentAccessControl Is Nothing) Then
        If (GAccessControl.CurrentAccessControl.IsDataCarrierBlocked(login.CompanyId, _
        New DataCarrierIdView(dataCarrier.Id)) = DataCarrierStatusEnum.IsPrintedBlocked) Then
          _dataCarrierFeaturesReport.SetParameterValue("PDataCarrierBlocked", True)
          Dim message As String = GAccessControl.CurrentAccessControl.GetBlockingMessage(login.CompanyId, New DataCarrierIdView(dataCarrier.Id))
          If (Not String.IsNullOrEmpty(message)) Then
            message = " (" & message & ")"
          End If
          CType(_dataCarrierFeaturesReport.GroupHeaderSection1.ReportObjects("DataCarrierBlocked"), TextObject).Text = FindMessage(LocalizationEnum.BlockedApplication) & message
        End If
      End If

      ' Create the permissions DataTable
      If Not (readPermissionData.Permissions Is Nothing) AndAlso readPermissionData.Permissions.Length > 0 Then
        ' Enumerates each permissions 
        For Each permission As PermissionView In readPermissionData.Permissions
          Dim startDate As String
          ' An unknown start date shows the localized unknown-date text. A permission without
          ' hour-level validity, or a start at exactly 00:00:00, shows only the short date.
          ' Otherwise date and time are shown; for example, 08:30:00 with IsValidityDateAndHour
          ' set shows both.
          If (Not permission.IsKnownStartValididityDate) Then
            startDate = FindMessage(LocalizationEnum.UnknownDate)
          ElseIf Not permission.IsValidityDateAndHour OrElse _
              (permission.StartValididityDate.Hour = 0 AndAlso _
               permission.StartValididityDate.Minute = 0 AndAlso _
               permission.StartValididityDate.Second = 0) Then
            startDate = permission.StartValididityDate.ToShortDateString
          Else
            startDate = permission.StartValididityDate.ToString
          End If
          Dim endDate As String = String.Empty
          ' The end date follows the same date-or-date-time rule. Date.MinValue and Date.MaxValue
          ' count as no end and leave the text empty.
          If Not permission.IsValidityDateAndHour OrElse _
              (permission.EndValidityDate.Hour = 0 AndAlso _
               permission.EndValidityDate.Minute = 0 AndAlso _
               permission.EndValidityDate.Second = 0) Then
            If permission.EndValidityDate > Date.MinValue AndAlso _
              permission.EndValidityDate < Date.MaxValue Then
              endDate = permission.EndValidityDate.ToShortDateString
            End If
          Else
            If permission.EndValidityDate > Date.MinValue AndAlso _
              permission.EndValidityDate < Date.MaxValue Then
              endDate = permission.EndValidityDate.ToString
            End If
          End If
          Dim lastUseDate As String
          ' Last-use text is empty when the permission cannot record use. An unused permission
          ' shows the not-used-yet message, plus a deposit suffix for deposit tickets. Otherwise
          ' the last use date is shown using the midnight rule alone, without checking
          ' IsValidityDateAndHour.
          If (Not permission.IsCapableLastUse) Then
            lastUseDate = String.Empty
          ElseIf (Not permission.IsAlreadyUsed) Then
            lastUseDate = FindMessage(LocalizationEnum.NotUsedYet)
            If (permission.IsDeposit) Then
              lastUseDate &= " - " & FindMessage(LocalizationEnum.DepositTicket)
            End If
          ElseIf permission.LastUseDate.Hour = 0 AndAlso _
            permission.LastUseDate.Minute = 0 AndAlso _
            permission.LastUseDate.Second = 0 Then
            lastUseDate = permission.LastUseDate.ToShortDateString
          Else
            lastUseDate = permission.LastUseDate.ToString
          End If

          ' Create a new Permission row
          Dim newPermissionRow As DataCarrierDataSet.PermissionRow = _dataCarrierFeaturesDataSet.Permission.NewPermissionRow
          ' Links each permission row to the single owner row through the shared key.
          newPermissionRow.OwnerId = ownerId

          ' The Application column always holds the localized access-control name, whatever the
          ' permission.
          newPermissionRow.Application = FindMessage(LocalizationEnum.AccessControl)
          newPermissionRow.Permission = permission.Label
          newPermissionRow.ValidityStartDate = startDate
          newPermissionRow.ValidityEndDate = endDate
          newPermissionRow.LastUseDate = lastUseDate

          ' Add the row to the table
          _dataCarrierFeaturesDataSet.Permission.AddPermissionRow(newPermissionRow)
        Next
      End If

      _dataCarrierFeaturesReport.SetDataSource(_dataCarrierFeaturesDataSet)

      ' The returned document is the field itself, so this class keeps ownership of it and closes
      ' and disposes it on the next call.
      Return _dataCarrierFeaturesReport

    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Offers the reports only when a carrier is given and the application matches _cApplicationId;
    ''' otherwise it returns Nothing. The array keeps the order features, sales history, additional
    ''' products and use history.
    ''' </summary>
    Public Overrides Function GetPermissionReports(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView) As ReportView()

      If (dataCarrier Is Nothing OrElse _
      application Is Nothing OrElse application.Id <> _cApplicationId) Then
        Return Nothing
      End If

      Return New List(Of ReportView)(4) From { _
        New ReportView("DummyFeaturesId", FindMessage(LocalizationEnum.Features)),
        New ReportView("DummySalesHistoryId", FindMessage(LocalizationEnum.SalesHistory)),
        New ReportView("DummyAdditionalProductsId", FindMessage(LocalizationEnum.AdditionalProducts)),
        New ReportView("DummyUseHistoryId", FindMessage(LocalizationEnum.UseHistory))}.ToArray()

    End Function

    ''' <summary>
    ''' Dispatches on report.Id using the same Id strings as GetPermissionReports. Sales history and
    ''' additional products share one builder, told apart by SaleOperationsReportType. A missing
    ''' carrier, a missing report, a different application or an unknown Id all return Nothing.
    ''' </summary>
    Public Overrides Function GetPermissionReportDocument(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, ByVal report As ReportView) As ReportDocument

      If (dataCarrier Is Nothing OrElse _
        application Is Nothing OrElse application.Id <> _cApplicationId OrElse _
        report Is Nothing) Then
        Return Nothing
      End If

      Select Case report.Id

        Case "DummyFeaturesId"
          Return GetPermissionFeaturesReportDocument(login, productOperation, dataCarrier, application, permission)

        Case "DummySalesHistoryId"
          Return GetDataCarrierSaleOperationsReportDocument(login, productOperation, dataCarrier, application, _
            permission, SaleOperationsReportType.Permission)

        Case "DummyAdditionalProductsId"
          Return GetDataCarrierSaleOperationsReportDocument(login, productOperation, dataCarrier, application, _
            permission, SaleOperationsReportType.AdditionalProducts)

        Case "DummyUseHistoryId"
          Return GetUseHistoryReportDocument(login, productOperation, dataCarrier, permission)

        Case Else
          Return Nothing
      End Select
    End Function

#End Region


  End Class

End Namespace
