' Prepares Crystal Reports documents, and the data sets behind them, for cash desk printouts.
' InitializeReport adds the Company row, sets the report title, pushes a fixed set of parameters
' into the report and each subreport, and fills the season, company and footer text objects.
' InitializeReportShiftInfo and AddShiftInfoToLogFileDataSet present the same shift facts either
' as report text objects or as a LogFileDataSet row: desk, model, cashier, shift number, first and
' last operation dates, and accounting date. InitializeAttribute turns one additional-attribute
' value into a type, label, display text, extra reference and optional photo, and the two Fill
' methods write that result as a CashDeskDataSet row. PersonalLogo and PersonalLogoInitialised are
' module state shared by all calls, and missing report parameters or text objects are silently
' skipped.
Imports System.IO
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Imaging
Imports Skidata.Internationalization
Imports Skidata.CashDeskServices
Imports Skidata.Resources

Partial Module HelperModule
#Region "Methods"

#Region "Report initializations"

    ''' <summary>
    ''' Builds the common report header. companyIdForDataSet is ByRef so the caller receives the id
    ''' written into the Company row. It becomes the company code only when a company is resolved
    ''' and no personal logo exists; otherwise it keeps the placeholder set first. Passing
    ''' logoDisplayed = False still resolves the company but leaves the logo out, which also makes
    ''' PSuppressCompanyLogo True.
    ''' </summary>
    Friend Sub InitializeReport(ByVal login As LoginView, ByVal cglReportIconName As String, ByVal reportTitle As String, ByVal report As ReportDocument, ByVal dataSet As DataSet, ByRef companyIdForDataSet As String, Optional ByVal logoDisplayed As Boolean = True)

        ' Set before any lookup so the ByRef result is defined on every path, including a null
        ' login or a personal logo taking precedence.
        companyIdForDataSet = "DummyCompanyId"

        Dim gC As GData.GCompany = Nothing
        ' Without a login no company is looked up, so the company logo, company code and
        ' CompanyName all take their fallbacks.
        If login IsNot Nothing Then
            gC = GetGCompany(login.CompanyId)
        End If

        Dim logoCompany As Byte() = Nothing
        ' The personal logo is looked up only on the first call and cached in module state; later
        ' calls reuse it even if the login or company differs.
        If Not PersonalLogoInitialised Then
            PersonalLogo = ExistsPOSLogo(login)
            PersonalLogoInitialised = True
        End If

        ' A personal logo takes precedence over the company logo. Only when there is none is the
        ' company code used as the id and a non-empty company logo considered.
        If PersonalLogo Is Nothing Then
            If gC IsNot Nothing Then
                companyIdForDataSet = gC.Code.Value
                If gC.Logo IsNot Nothing AndAlso gC.Logo.Length > 0 Then
                    If logoDisplayed Then
                        logoCompany = gC.Logo
                    End If
                End If
            End If
        Else
            If logoDisplayed Then
                logoCompany = PersonalLogo
            End If
        End If

        Dim iconBitmap As Byte() = Nothing
        ' The resource icon is redrawn onto a same-sized bitmap cleared to silver grey, so
        ' transparent pixels come out grey, then encoded as PNG bytes for the Icon column.
        Using bmp As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap(cglReportIconName)
            Using newBmp As New Bitmap(bmp.Width, bmp.Height)
                Using g As Graphics = Graphics.FromImage(newBmp)
                    g.Clear(Skidata.Drawing.Colors.SilverGrey)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
                Using memoStream As New MemoryStream()
                    newBmp.Save(memoStream, ImageFormat.Png)
                    iconBitmap = memoStream.ToArray()
                    memoStream.Close()
                End Using
            End Using
        End Using

        ' Adds one row per call, and a second call on the same data set adds a second row. Each
        ' column is written only if the data set defines it, so data sets without a Company table
        ' or without some of its columns are accepted.
        If dataSet.Tables.Contains("Company") Then
            With dataSet.Tables("Company")
                Dim newRow As DataRow = .NewRow
                If .Columns.Contains("Id") Then newRow("Id") = companyIdForDataSet
                If .Columns.Contains("Logo") Then newRow("Logo") = logoCompany
                If .Columns.Contains("Icon") Then newRow("Icon") = iconBitmap
                .Rows.Add(newRow)
            End With
        End If

        report.SummaryInfo.ReportTitle = reportTitle

        Dim paramDictionary As New Dictionary(Of String, Object)
        ' True when no logo bytes were chosen: there is no personal logo and the company logo is
        ' missing or empty, or logoDisplayed is False.
        paramDictionary.Add("PSuppressCompanyLogo", logoCompany Is Nothing)
        paramDictionary.Add("PColon", LocalizedText.Colon)

        paramDictionary.Add("PFormat", GGlobal.MyGData.MainCurrency.CFormat.Value)

        ' The blank between amount and code is folded into PCodeAlpha itself. With WithBlank and
        ' SymbolFirst both True, a converted code XYZ becomes "XYZ " with place Before. With
        ' WithBlank True and SymbolFirst False it becomes " XYZ" with place After. Without
        ' WithBlank only the place is set and the code stays unpadded.
        Dim codeAlpha As String = GGlobal.MyGData.MainCurrency.CodeAlpha.VBtoCR()
        If GGlobal.MyGData.MainCurrency.WithBlank.Value Then
            If GGlobal.MyGData.MainCurrency.SymbolFirst.Value Then
                paramDictionary.Add("PCurrencyPlace", "Before")
                codeAlpha &= " "
            Else
                paramDictionary.Add("PCurrencyPlace", "After")
                codeAlpha = " " & codeAlpha
            End If
        Else
            If GGlobal.MyGData.MainCurrency.SymbolFirst.Value Then
                paramDictionary.Add("PCurrencyPlace", "Before")
            Else
                paramDictionary.Add("PCurrencyPlace", "After")
            End If
        End If

        paramDictionary.Add("PCodeAlpha", codeAlpha)

        paramDictionary.Add("PCurrencyWithBlank", GGlobal.MyGData.MainCurrency.WithBlank.Value)
        ' Without a login PUseAccountingDate is False. PUseAccountingDate is True only in shift
        ' operation and reconciliation modes.
        paramDictionary.Add("PUseAccountingDate", login IsNot Nothing AndAlso (login.LoginMode = LoginModeEnum.shiftOperation OrElse login.LoginMode = LoginModeEnum.reconciliation))
        paramDictionary.Add("PPageTranslation", FindMessage(LocalizationEnum.PageTranslation))
        paramDictionary.Add("POfTranslation", FindMessage(LocalizationEnum.OfTranslation))
        ' PDateTimeNull carries whatever value a GBDate holds after SetDateTimeNull, rather than a
        ' fixed constant.
        Dim datetimeNull As New GBasic.GBDate
        datetimeNull.SetDateTimeNull()
        paramDictionary.Add("PDateTimeNull", datetimeNull.Value)
        paramDictionary.Add("PPermissionId", String.Empty)
        ' PBigFont is True only when the report object is a ViewOperation.
        paramDictionary.Add("PBigFont", TypeOf report Is ViewOperation)
        ' Each parameter is tried on the main report and then on every subreport by name, each
        ' attempt in its own Try. A parameter missing from one report therefore neither stops it
        ' being set on the others nor stops the remaining parameters.
        For Each paramEntry As String In paramDictionary.Keys
            Try
                report.SetParameterValue(paramEntry, paramDictionary(paramEntry))
            Catch ex As Exception
                ' The report doesn't have this parameter so just go ahead
            End Try
            ' Do the same thing for the subreports
            For Each subRep As ReportDocument In report.Subreports
                Try
                    report.SetParameterValue(paramEntry, paramDictionary(paramEntry), subRep.Name)
                Catch ex As Exception
                    ' The report doesn't have this parameter so just go ahead
                End Try
            Next
        Next


        ' Text objects are looked up by name, and a report without the object throws on lookup or
        ' cast; that exception is swallowed. Without a login the field is explicitly blanked
        ' rather than left as designed in the report.
        If login IsNot Nothing Then
            Try
                CType(report.ReportDefinition.ReportObjects("SeasonName"), TextObject).Text = LoginServiceManager.MyInstance.GetSeasonName(login)
            Catch ex As Exception
                ' Just don't set the value because there is no field
            End Try
        Else
            Try
                CType(report.ReportDefinition.ReportObjects("SeasonName"), TextObject).Text = String.Empty
            Catch ex As Exception
                ' This dosen't matter
            End Try
        End If

        ' The company name is the resolved company's label, so it is blank whenever login was null
        ' or the company lookup returned nothing.
        If gC IsNot Nothing Then
            Try
                CType(report.ReportDefinition.ReportObjects("CompanyName"), TextObject).Text = GGlobal.MyGData.GetLabel(gC)
            Catch ex As Exception
                ' Just don't set the value because there is no field
            End Try
        Else
            Try
                CType(report.ReportDefinition.ReportObjects("CompanyName"), TextObject).Text = String.Empty
            Catch ex As Exception
                ' This dosen't matter
            End Try
        End If

        ' The footer text and footerFont are applied in one Try. If the LegalFooter object is
        ' absent neither is applied, and an exception thrown by LoadInvoiceFooter is swallowed as
        ' well.
        Try
            Dim legalFooter As TextObject = CType(report.ReportDefinition.ReportObjects("LegalFooter"), TextObject)
            legalFooter.Text = LoadInvoiceFooter()
            legalFooter.ApplyFont(footerFont)
        Catch ex As Exception
            ' Just don't set the value because there is no field
        End Try
    End Sub

    ''' <summary>
    ''' Writes a report's shift header from a cash state. Desk, desk model and cashier are each
    ''' shown as "label (code)" when the master record has a label; for example, label Main and code
    ''' 03 give "Main (03)". When the label is empty only the code is shown, and when no master
    ''' record is found the raw code from the cash state is used.
    ''' </summary>
    Friend Sub InitializeReportShiftInfo(ByVal login As LoginView, ByVal sCashState As GSale.GSCashState, ByVal report As ReportDocument)

        ' Set the cash desk name
        Dim gCashDesk As GData.GCashDesk = GetGCashDesk(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.CashDeskCode))
        If gCashDesk IsNot Nothing Then
            Dim cashDeskName As String = GGlobal.MyGData.GetLabel(gCashDesk)
            ' With an empty label, the &= in the Else branch appends to an empty or Nothing string
            ' and so yields just the code.
            If Not String.IsNullOrEmpty(cashDeskName) Then
                cashDeskName &= " (" & gCashDesk.Code.Value & ")"
            Else
                cashDeskName &= gCashDesk.Code.Value
            End If

            Try
                CType(report.ReportDefinition.ReportObjects("CashDeskName"), TextObject).Text = cashDeskName
            Catch ex As Exception
                ' Just don't set the value because there is no field
            End Try
        Else
            Try
                CType(report.ReportDefinition.ReportObjects("CashDeskName"), TextObject).Text = sCashState.CashDeskCode.Value
            Catch ex As Exception
                ' This dosen't matter
            End Try
        End If

        ' Set the desk type name
        Dim gCashDeskModel As GData.GCashDeskModel = GetGCashDeskModel(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.CashDeskModelCode))
        ' The desk model's text goes into the text object named SaleProfileName.
        If gCashDeskModel IsNot Nothing Then

            Dim cashDeskModelName As String = GGlobal.MyGData.GetLabel(gCashDeskModel)

            If Not String.IsNullOrEmpty(cashDeskModelName) Then
                cashDeskModelName &= " (" & gCashDeskModel.Code.Value & ")"
            Else
                cashDeskModelName &= gCashDeskModel.Code.Value
            End If

            Try
                CType(report.ReportDefinition.ReportObjects("SaleProfileName"), TextObject).Text = cashDeskModelName
            Catch ex As Exception
                ' Just don't set the value because there is no field
            End Try
        Else
            Try
                CType(report.ReportDefinition.ReportObjects("SaleProfileName"), TextObject).Text = sCashState.CashDeskModelCode.Value
            Catch ex As Exception
                ' This dosen't matter
            End Try
        End If


        ' The cashier record is found by the cash state's UserCode, combined with its company code
        ' through FormatId.
        Dim gCashier As GData.GCashier = GetGCashier(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.UserCode))
        If gCashier IsNot Nothing Then
            Dim cashierName As String = GGlobal.MyGData.GetLabel(gCashier)
            If Not String.IsNullOrEmpty(cashierName) Then
                cashierName &= " (" & gCashier.Code.Value & ")"
            Else
                cashierName &= gCashier.Code.Value
            End If
            Try
                CType(report.ReportDefinition.ReportObjects("CashierName"), TextObject).Text = cashierName
            Catch ex As Exception
                ' Don't set anything
            End Try
        Else
            Try
                CType(report.ReportDefinition.ReportObjects("CashierName"), TextObject).Text = sCashState.UserCode.Value
            Catch ex As Exception
                ' This dosen't matter
            End Try
        End If

        ' set shift number
        Try
            ' PositionNumber is what the report shows as the shift number.
            CType(report.ReportDefinition.ReportObjects("ShiftNumber"), TextObject).Text = sCashState.PositionNumber.ToString()
        Catch ex As Exception
            ' Just don't set the value because there is no field
        End Try

        ' set first operation date
        Dim firstSOperation As New GSale.GSOperation
        With sCashState
            ' The first operation date is shown only when a first operation exists and its
            ' TransactionCode is below FirstAdjustTransaction; otherwise the field is blanked.
            If .FindFirstSOperation(False, firstSOperation, False) AndAlso firstSOperation.TransactionCode < sCashState.FirstAdjustTransaction Then
                Try
                    CType(report.ReportDefinition.ReportObjects("FirstOperationDateValue"), TextObject).Text = firstSOperation.OperationDate.DateTimeFormatString()
                Catch ex As Exception
                    ' Just don't set the value because there is no field
                End Try
            Else
                Try
                    CType(report.ReportDefinition.ReportObjects("FirstOperationDateValue"), TextObject).Text = String.Empty
                Catch ex As Exception
                    ' This doesn't matter
                End Try
            End If
            ' Called on both outcomes, after the date has been read from firstSOperation, and
            ' paired with the FindFirstSOperation call above.
            .EndFindFirstSOperation()

            ' set last operation date
            firstSOperation = New GSale.GSOperation
            ' The same variable is reused for the last operation before adjustments. Its date is
            ' shown only when such an operation is found and FirstAdjustTransaction is above 1, so
            ' at 1 or less the field is blanked even if the search succeeded.
            If .FindLastSOperationBeforeAdjustments(firstSOperation) AndAlso sCashState.FirstAdjustTransaction > 1 Then
                Try
                    CType(report.ReportDefinition.ReportObjects("LastOperationDateValue"), TextObject).Text = firstSOperation.OperationDate.DateTimeFormatString()
                Catch ex As Exception
                    ' Just don't set the value because there is no field
                End Try
            Else
                Try
                    CType(report.ReportDefinition.ReportObjects("LastOperationDateValue"), TextObject).Text = String.Empty
                Catch ex As Exception
                    ' This doesn't matter
                End Try
            End If
        End With

        ' Set accounting date
        Try
            ' Only the date part is formatted here, whereas both operation dates use
            ' DateTimeFormatString.
            CType(report.ReportDefinition.ReportObjects("AccountingDateValue"), TextObject).Text = sCashState.AccountingDate.DateFormatString
        Catch ex As Exception
            ' Just don't set the value because there is no field
        End Try
    End Sub

    ''' <summary>
    ''' Adds one SCashState row and one Pictures row to the log file data set. The shift is looked
    ''' up by company code and internal reference; if it is not found, the current cash state held
    ''' in GGlobal.MyGSale is used instead. The row mirrors InitializeReportShiftInfo, with the same
    ''' first and last operation rules and the same label (code) formatting.
    ''' </summary>
    Friend Sub AddShiftInfoToLogFileDataSet(ByVal login As LoginView, ByVal companyIdForDataSet As String, ByVal sCashStateCompanyCode As GBasic.GBString, ByVal sCashStateInternalRef As GBasic.GBString, ByRef dataSet As LogFileDataSet)
        ' Fetch the current smart card SSCashState object
        Dim sCashState As New GSale.GSCashState
        If Not GGlobal.MyGSale.FindSCashState(sCashStateCompanyCode, sCashStateInternalRef, sCashState) Then
            sCashState = GGlobal.MyGSale.SCashState
        End If
        Dim row As LogFileDataSet.SCashStateRow = dataSet.SCashState.NewSCashStateRow()
        ' CompanyId comes from the caller, while CompanyCode comes from the cash state itself.
        row.CompanyId = companyIdForDataSet
        row.CompanyCode = sCashState.CompanyCode.Value
        row.InternalRef = sCashState.InternalRef.Value
        row.PositionNumber = sCashState.PositionNumber.ToString()
        row.AccountingDate = sCashState.AccountingDate.DateFormatString()

        ' set first operation date
        Dim firstSOperation As New GSale.GSOperation
        With sCashState
            If .FindFirstSOperation(False, firstSOperation, False) AndAlso firstSOperation.TransactionCode < sCashState.FirstAdjustTransaction Then
                row.FirstOperationDate = firstSOperation.OperationDate.DateTimeFormatString()
            Else
                ' Missing dates are stored as a single space here, whereas the report variant
                ' writes an empty string.
                row.FirstOperationDate = " "
            End If
            ' Called on both outcomes before the next search, as in InitializeReportShiftInfo.
            .EndFindFirstSOperation()

            ' set last operation date
            firstSOperation = New GSale.GSOperation
            ' Same rule as the report variant: the search must succeed and FirstAdjustTransaction
            ' must be above 1.
            If .FindLastSOperationBeforeAdjustments(firstSOperation) AndAlso sCashState.FirstAdjustTransaction > 1 Then
                row.LastOperationDate = firstSOperation.OperationDate.DateTimeFormatString()
            Else
                row.LastOperationDate = " "
            End If
        End With

        ' Set the cash desk name
        Dim gCashDesk As GData.GCashDesk = GetGCashDesk(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.CashDeskCode))
        If gCashDesk IsNot Nothing Then
            row.CashDeskLabel = GGlobal.MyGData.GetLabel(gCashDesk)
            ' The label is built directly in the row field, so an empty label leaves just the code
            ' there.
            If Not String.IsNullOrEmpty(row.CashDeskLabel) Then
                row.CashDeskLabel &= " (" & gCashDesk.Code.Value & ")"
            Else
                row.CashDeskLabel &= gCashDesk.Code.Value
            End If
        Else
            row.CashDeskLabel = sCashState.CashDeskCode.Value
        End If

        ' Set the desk type name
        Dim gCashDeskModel As GData.GCashDeskModel = GetGCashDeskModel(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.CashDeskModelCode))
        If gCashDeskModel IsNot Nothing Then
            row.CashDeskModelLabel = GGlobal.MyGData.GetLabel(gCashDeskModel)
            If Not String.IsNullOrEmpty(row.CashDeskModelLabel) Then
                row.CashDeskModelLabel &= " (" & gCashDeskModel.Code.Value & ")"
            Else
                row.CashDeskModelLabel &= gCashDeskModel.Code.Value
            End If
        Else
            row.CashDeskModelLabel = sCashState.CashDeskModelCode.Value
        End If


        Dim gCashier As GData.GCashier = GetGCashier(GBasic.GGBasic.FormatId(sCashState.CompanyCode, sCashState.UserCode))
        If gCashier IsNot Nothing Then
            row.UserName = GGlobal.MyGData.GetLabel(gCashier)
            If Not String.IsNullOrEmpty(row.UserName) Then
                row.UserName &= " (" & gCashier.Code.Value & ")"
            Else
                row.UserName &= gCashier.Code.Value
            End If
        Else
            row.UserName = sCashState.UserCode.Value
        End If

        ' The row is added only after every field has been set.
        dataSet.SCashState.AddSCashStateRow(row)

        ' The Pictures row holds three icons, each rendered at 48x48 twice, once on white and once
        ' on silver grey. Clearing the canvas before drawing makes transparent icon pixels take
        ' the background colour.
        Dim pictureRow As LogFileDataSet.PicturesRow = dataSet.Pictures.NewPicturesRow()
        ' DES_Delete (White)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                ' The icon is requested at the canvas size and drawn unscaled at the top-left
                ' corner.
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Actions.Product-Delete", newBmp.Width, newBmp.Height)
                    g.Clear(Color.White)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                newBmp.Save(memoStream, ImageFormat.Png)
                pictureRow.CancellationWhite = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' DES_Delete (Grey)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Actions.Product-Delete", newBmp.Width, newBmp.Height)
                    g.Clear(Skidata.Drawing.Colors.SilverGrey)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                newBmp.Save(memoStream, ImageFormat.Png)
                pictureRow.CancellationGrey = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' DES_Product (White)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Product", newBmp.Width, newBmp.Height)
                    g.Clear(Color.White)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                ' This variant is encoded as BMP; the other five icons are encoded as PNG.
                newBmp.Save(memoStream, ImageFormat.Bmp)
                pictureRow.ProductWhite = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' DES_Product (Grey)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Product", newBmp.Width, newBmp.Height)
                    g.Clear(Skidata.Drawing.Colors.SilverGrey)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                newBmp.Save(memoStream, ImageFormat.Png)
                pictureRow.ProductGrey = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' DES_Payment (White)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Payment", newBmp.Width, newBmp.Height)
                    g.Clear(Color.White)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                newBmp.Save(memoStream, ImageFormat.Png)
                pictureRow.PaymentWhite = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' DES_Payment (Grey)
        Using newBmp As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(newBmp)
                Using bmp As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Payment", newBmp.Width, newBmp.Height)
                    g.Clear(Skidata.Drawing.Colors.SilverGrey)
                    g.DrawImageUnscaled(bmp, 0, 0)
                End Using
            End Using
            Using memoStream As New MemoryStream()
                newBmp.Save(memoStream, ImageFormat.Png)
                pictureRow.PaymentGrey = memoStream.ToArray()
                memoStream.Close()
            End Using
        End Using

        ' One Pictures row per call. ToArray returns a copy of the stream's bytes, so disposing
        ' the bitmaps and streams leaves the stored arrays intact.
        dataSet.Pictures.AddPicturesRow(pictureRow)
    End Sub


#End Region


#Region "Attribute related"
    ''' <summary>
    ''' Resolves one additional-attribute value for display. All outputs are reset first, so with no
    ''' matching GMoreInfo the result is type string, an empty label, the raw value, no additional
    ''' reference and no photo. When a definition exists, its type and label are taken, and the type
    ''' selects how the value is interpreted.
    ''' </summary>
    Friend Sub InitializeAttribute(ByVal miCompanyCode As GBasic.GBString, ByVal miCode As GBasic.GBString, ByVal miValue As GBasic.GBString, ByRef type As GData.GDeclaration.EMoreInfoType, ByRef label As String, ByRef valueString As String, ByRef valueAdditionalReference As String, ByRef valuePhotoForReport As Byte())

        type = GData.GDeclaration.EMoreInfoType.moreinfo_string
        label = String.Empty
        valueString = miValue.Value
        valueAdditionalReference = String.Empty
        valuePhotoForReport = Nothing

        'for the value additional reference
        Dim gMoreInfo As GData.GMoreInfo = GetGMoreInfo(GBasic.GGBasic.FormatId(miCompanyCode, miCode))
        If gMoreInfo IsNot Nothing Then
            type = gMoreInfo.MIType
            label = GGlobal.MyGData.GetLabel(gMoreInfo)
            Select Case gMoreInfo.MIType
                Case GData.GDeclaration.EMoreInfoType.moreinfo_date
                    Dim gPType As New GData.GPeriodType
                    ' For date attributes the value is looked up as a Custom period type in the
                    ' definition's info list, and that period type's label becomes the additional
                    ' reference; if none is found the reference stays empty.
                    If GGlobal.MyGData.FindPeriodType(gMoreInfo.InfoList_CompanyCode, gMoreInfo.InfoListCode, GData.GDeclaration.ECalendarType.Custom, miValue, gPType) Then
                        valueAdditionalReference = GGlobal.MyGData.GetLabel(gPType)
                    End If
                Case GData.GDeclaration.EMoreInfoType.moreinfo_list
                    Dim gInfoListItem As New GData.GInfoListItem
                    ' For list attributes the value is looked up as an item of the definition's
                    ' info list, and the item's label becomes the additional reference.
                    If GGlobal.MyGData.FindInfoListItem(gMoreInfo.InfoList_CompanyCode, gMoreInfo.InfoListCode, miValue, gInfoListItem) Then
                        valueAdditionalReference = GGlobal.MyGData.GetLabel(gInfoListItem)
                    End If
                Case GData.GDeclaration.EMoreInfoType.moreinfo_link
                    ' For link attributes the value is taken as a photo file name and loaded into
                    ' valuePhotoForReport.
                    Dim attributePhotoName As GBasic.GBString = miValue

                    ' hole photo
                    InitializeAttributePhoto(attributePhotoName, valuePhotoForReport)
                Case GData.GDeclaration.EMoreInfoType.moreinfo_boolean
                    Dim boolVal As Boolean
                    ' valueString is replaced with localized true or false text only if GetValue
                    ' can parse the stored value; otherwise the raw value stays.
                    If GData.GMoreInfo.GetValue(miValue.Value, boolVal) Then
                        If boolVal Then valueString = FindMessage(LocalizationEnum.TrueAttributeValue) Else valueString = FindMessage(LocalizationEnum.FalseAttributeValue)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Produces BMP bytes for a more-info photo. For example, a name pic1.jpg is looked for as
    ''' Photo\MoreInfo\pic1.jpg under GSharedPath; if that file does not exist, the built-in
    ''' NoOwnerPicture resource is used instead.
    ''' </summary>
    Friend Sub InitializeAttributePhoto(ByVal attributePhotoName As GBasic.GBString, ByRef attributePhotoForReport As Byte())
        attributePhotoForReport = Nothing
        Dim bmp As Bitmap = Nothing
        ' There is no Catch, so a load or save failure propagates to the caller with
        ' attributePhotoForReport still Nothing, and the Finally disposes the bitmap either way.
        Try
            ' try to pick more info photo out of photo directory
            Dim photoPath As String = System.IO.Path.Combine(GGlobal.MyGData.GSharedPath, "Photo\MoreInfo\" & attributePhotoName.Value)
            If System.IO.File.Exists(photoPath) Then
                bmp = New Bitmap(photoPath)
            Else
                bmp = My.Resources.NoOwnerPicture
            End If
            Using memoStream As New MemoryStream()
                bmp.Save(memoStream, ImageFormat.Bmp)
                attributePhotoForReport = memoStream.ToArray()
                memoStream.Close()
            End Using
        Finally
            If bmp IsNot Nothing Then
                bmp.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Maps one sale more-info record to a row of AdditionalAttribute. The locals start at the same
    ''' defaults InitializeAttribute sets, and InitializeAttribute then overwrites them through its
    ''' ByRef parameters.
    ''' </summary>
    Friend Sub FillSaleAttributeDataSet(ByVal login As Skidata.CashDeskServices.LoginView, ByVal sSaleMoreInfo As GSale.GSSaleMoreInfo, ByRef additionalDataSet As CashDeskDataSet)

        Dim infoListType As GData.GDeclaration.EMoreInfoType = GData.GDeclaration.EMoreInfoType.moreinfo_string
        Dim label As String = String.Empty
        Dim valueString As String = String.Empty
        Dim valueAdditionalReference As String = String.Empty
        Dim valuePhotoForReport As Byte() = Nothing

        InitializeAttribute(sSaleMoreInfo.CompanyCode, sSaleMoreInfo.Code, sSaleMoreInfo.Info, infoListType, label, valueString, valueAdditionalReference, valuePhotoForReport)

        ' Values are positional, so the array order must match the column order of the
        ' AdditionalAttribute table. The resolved label, additional reference, type and photo come
        ' last.
        additionalDataSet.AdditionalAttribute.Rows.Add(New Object() { _
                sSaleMoreInfo.CompanyCode.Value, _
                sSaleMoreInfo.SCashState_InternalRef.Value, _
                sSaleMoreInfo.SOperation_InternalRef, _
                sSaleMoreInfo.InternalRef, _
                sSaleMoreInfo.Code.Value, _
                valueString, _
                sSaleMoreInfo.Store.Value, _
                sSaleMoreInfo.Quantity, _
                sSaleMoreInfo.NumOrder, _
                label, valueAdditionalReference, infoListType, valuePhotoForReport})
    End Sub


    ''' <summary>
    ''' Same as the sale variant but for payment more-info records, writing to
    ''' PaymentAdditionalAttribute. Its row array has no store, quantity or order values.
    ''' </summary>
    Friend Sub FillPaymentAttributeDataSet(ByVal login As Skidata.CashDeskServices.LoginView, ByVal sPaymentMoreInfo As GSale.GSPaymentMoreInfo, ByRef additionalDataSet As CashDeskDataSet)

        Dim infoListType As GData.GDeclaration.EMoreInfoType = GData.GDeclaration.EMoreInfoType.moreinfo_string
        Dim label As String = String.Empty
        Dim valueString As String = String.Empty
        Dim valueAdditionalReference As String = String.Empty
        Dim valuePhotoForReport As Byte() = Nothing

        InitializeAttribute(sPaymentMoreInfo.CompanyCode, sPaymentMoreInfo.Code, sPaymentMoreInfo.Info, infoListType, label, valueString, valueAdditionalReference, valuePhotoForReport)

        ' Also positional, so this order must follow the column order of the
        ' PaymentAdditionalAttribute table.
        additionalDataSet.PaymentAdditionalAttribute.Rows.Add(New Object() { _
                sPaymentMoreInfo.CompanyCode.Value, _
                sPaymentMoreInfo.SCashState_InternalRef.Value, _
                sPaymentMoreInfo.SOperation_InternalRef, _
                sPaymentMoreInfo.InternalRef, _
                sPaymentMoreInfo.Code.Value, _
                valueString, _
                label, valueAdditionalReference, infoListType, valuePhotoForReport})
    End Sub

#End Region


#End Region

End Module
