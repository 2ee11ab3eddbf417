' Runs the access-control side of a cash desk as one shared service instance: it lists the readers
' that can read permissions, reads a data carrier's permissions, checks and converts typed or
' barcode ids, and presents what was read as one application with indexed permissions and three
' reports. ReadDataCarrier, or TranslateDataCarrierId through LoadPermissionData, stores the read
' data in GLastReadPermissionData under the login, product operation and data carrier.
' GetApplications and GetPermissions then read that stored data back, so they return Nothing until
' a read or translation has filled it for the same carrier. Cashier rights are checked against
' permission keys of the logged-in cashier, and every user-facing text comes from one localization
' domain.
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports GCashDeskService.AccessControl
Imports GDevice.GDeclaration
Imports GSDControl
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace AccessControl

    Partial Public Class GDataCarrierService
        Inherits DataCarrierService

#Region "Private constants"

        ''' <summary>
        ''' Message domain passed to GGlobal.MyGMessage.FindMessage together with a LocalizationEnum
        ''' number; changing it makes every localized text in this class resolve from a different
        ''' domain.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 9

        ''' <summary>
        ''' Id of the single application that GetApplications returns; GetPermissions accepts only
        ''' an application with exactly this id, so the two must stay equal.
        ''' </summary>
        Private Const _cApplicationId As String = "AccessControl"

        ''' <summary>
        ''' Action ids held as plain strings; any other code that matches actions by id compares
        ''' against these exact values.
        ''' </summary>
        Private Const _cNoneId As String = "None"
        Private Const _cBlockingId As String = "Blocking"
        Private Const _cCancellationId As String = "Cancellation"
        Private Const _cReloadingId As String = "Reloading"
        Private Const _cRefundId As String = "Refund"
        Private Const _cRecyclingId As String = "Recycling"
        Private Const _cPaylaterId As String = "Paylater"
        Private Const _cUnblockingId As String = "Unblocking"

        '-------------------------------------------------------------------------------------

        Private Const _cWebRideHistory As String = "WebRideHistory"

        ''' <summary>
        ''' Attribute ids held as plain strings, so renaming a value changes the key under which
        ''' that attribute is matched.
        ''' </summary>
        Private Const _cB2CCustomerId As String = "B2CCustomer"
        Private Const _cB2BCustomerId As String = "B2BCustomer"
        Private Const _cPriceCategoryId As String = "PriceCategory"
        Private Const _cReloadingProductId As String = "ReloadingProduct"
        Private Const _cReloadUnitId As String = "ReloadUnit"
        Private Const _cPaylaterProductId As String = "PaylaterProduct"
        Private Const _cPaylaterTimeOverId As String = "PaylaterTimeOver"
        Private Const _cPaylaterTimeReloadId As String = "PaylaterTimeReload"
        Private Const _cValidityStartDateId As String = "ValidityStartDate"
        Private Const _cValidityEndDateId As String = "ValidityEndDate"
        Private Const _cCancellationPriceId As String = "CancellationPrice"
        Private Const _cRefundProductId As String = "RefundProduct"
        Private Const _cCreditId As String = "Credit"
        Private Const _cUnitPriceId As String = "UnitPrice"
        Private Const _cPriceId As String = "Price"
        Private Const _cBlockingStartDateId As String = "BlockingStartDate"
        Private Const _cBlockingEndDateId As String = "BlockingEndDate"
        Private Const _cBlockingMessageId As String = "BlockingMessage"
        Private Const _cRecyclingMediaId As String = "RecyclingMedia"

#End Region ' Private constants

#Region "Private variables"

        ''' <summary>
        ''' Reader chosen in the last ReadDataCarrier call; GetReadingMedia uses its Id to preselect
        ''' the same reader the next time. It is Friend, so other code in the assembly can read or
        ''' reset it.
        ''' </summary>
        Friend _lastUsedReadingMedium As ListItemView = Nothing
        ''' <summary>
        ''' Recycling medium last used, kept between calls in the same way as the reading medium.
        ''' </summary>
        Private _lastUsedRecycleMedium As ListItemView = Nothing

        ''' <summary>
        ''' Values found in the last lookup, kept on the single instance so they carry over from one
        ''' operation to the next.
        ''' </summary>
        Private _lastFoundContractCustomer As GData.GContractCustomer = Nothing
        Private _lastFoundPriceGroup As GData.GPriceGroup = Nothing
        Private _lastFoundProduct As GData.GTicket = Nothing
        ''' <summary>
        ''' Starts at 1 rather than 0, so a unit is present before any lookup has set one.
        ''' </summary>
        Private _lastFoundValidityUnit As Short = 1
        ''' <summary>
        ''' Set to Date.Today when the instance is built; because only one instance exists, this is
        ''' the date of first access. The value does not move to the next day on its own.
        ''' </summary>
        Private _lastFoundValidityStartDate As GBasic.GBDate = New GBasic.GBDate(Date.Today)
        Private _lastFoundValidityEndDate As GBasic.GBDate
        Private _lastFoundUnitPrice As Decimal
        ''' <summary>
        ''' Tells whether _lastFoundUnitPrice holds a found value, since a Decimal of zero cannot
        ''' tell "not found" apart from a real zero price.
        ''' </summary>
        Private _unitPriceFound As Boolean = False
        Private _lastFoundCredit As Integer
        Private _lastFoundUnit As Integer

        ''' <summary>
        ''' Both flags start True, so B2C and B2B customers can be changed until something clears
        ''' them.
        ''' </summary>
        Private _canChangeB2C As Boolean = True
        Private _canChangeB2B As Boolean = True

        ''' <summary>
        ''' Loyalty card text last read; it starts empty rather than Nothing, so string checks on it
        ''' need no null test.
        ''' </summary>
        Friend _readLoyaltyCard As String = String.Empty

        ''' <summary>
        ''' Report datasets and report objects stay Nothing until a report is built.
        ''' </summary>
        Private _dataCarrierFeaturesDataSet As DataCarrierDataSet = Nothing
        Private _dataCarrierFeaturesReport As DataCarrierFeaturesReport = Nothing
        Private _dataCarrierPermissionFeaturesDataSet As DataCarrierDataSet = Nothing
        Private _dataCarrierPermissionFeaturesReport As DataCarrierPermissionFeaturesReport = Nothing
        Private _dataCarrierSaleOperationsDataSet As DataCarrierDataSet = Nothing
        Private _dataCarrierSaleOperationsReport As DataCarrierSaleOperationsReport = Nothing
        Private _ridesDataSet As CashDeskDataSet = Nothing
        Private _ridesReport As RidesReport = Nothing

        ''' <summary>
        ''' Shared images load once, when the type is first used. The first four come from the
        ''' general resource accessor, and the three below come from the cash desk accessor cast to
        ''' the same accessor type.
        ''' </summary>
        Private Shared ReadOnly _imgCancellation As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Actions.Delete", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgBlocking As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Status.Locked", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgUnblocking As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Status.Unlocked", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgRecycling As Image = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Actions.Recycle", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgReloading As Image = CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, SkiData.Resources.ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Actions.Reload", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgRefund As Image = CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, SkiData.Resources.ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Actions.Refund", HelperModule.ActionImagesSize)
        Private Shared ReadOnly _imgPaylater As Image = CType(SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance, SkiData.Resources.ResourceAccessorNew).GetBitmap("SkiData.Resources.CashDeskServices.Actions.PayLater", HelperModule.ActionImagesSize)

#End Region ' Private variables

#Region "Private helpers"

        ''' <summary>
        ''' Resolves a localized text by combining the fixed domain with the enum's integer value,
        ''' so each LocalizationEnum member must match a message number in that domain.
        ''' </summary>
        Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
        End Function

        ''' <summary>
        ''' Returns False when there is no login, or when the login's UserId does not resolve to a
        ''' cashier, so a missing user never gains a right.
        ''' </summary>
        Private Shared Function GetRight(login As LoginView, requestedRight As RightEnum) As Boolean
            If login Is Nothing Then
                Return False
            End If

            Dim cashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
            If cashier Is Nothing Then
                Return False
            End If

            ' Maps each requested right to one cashier permission key and asks the cashier whether
            ' it is allowed; a right with no mapping here is always refused.
            Select Case requestedRight
                Case RightEnum.Recycle
                    Return cashier.Allow("SSEraseRecycle")
                Case RightEnum.CancellationByCard
                    Return cashier.Allow("SSCancelByCard")
                Case RightEnum.Refund
                    Return cashier.Allow("SSRefund")
                Case RightEnum.PartialRefund
                    Return cashier.Allow("SSRefundPartial")
                Case RightEnum.Paylater
                    Return cashier.Allow("SSPaylater")
                Case RightEnum.PermissionRecycling
                    Return cashier.Allow("SSRecyclePermission")
                Case RightEnum.Block
                    Return cashier.Allow("SSBlockUnblock")
                Case RightEnum.Unblock
                    Return cashier.Allow("SSUnblock")
                Case Else
                    Return False
            End Select
        End Function

#End Region ' Private helpers

#Region "Singleton Class"

        ' Instancia unica
        Private Shared _myInstance As GDataCarrierService = Nothing

        ' Costruttore privato
        Private Sub New()
        End Sub

        ' Restituisce l'unica instanza della classe
        Public Shared ReadOnly Property MyInstance() As GDataCarrierService
            Get

                ' Built lazily on first access and reused afterwards, so all state kept in the
                ' fields above is shared by every caller.
                If _myInstance Is Nothing Then
                    _myInstance = New GDataCarrierService
                End If

                Return _myInstance
            End Get
        End Property

#End Region ' Singleton Class 

        ''' <summary>
        ''' Offers the web ride history action only when access control runs in Reader mode and a
        ''' web server name is set.
        ''' </summary>
        Private ReadOnly Property _ActionWebRideHistory As DataCarrierActionView
            Get
                If GAccessControl.CurrentAccessControlType = GAccessControl.AccessControlTypeEnum.Reader _
                        AndAlso Not String.IsNullOrEmpty(GGlobal.MyGSDControl.WebServerName) Then
                    Return New DataCarrierActionView(_cWebRideHistory, FindMessage(LocalizationEnum.WebRideHistory), DataCarrierActionTypeEnum.Normal)
                End If
                ' In every other case there is no action, so callers must handle Nothing.
                Return Nothing
            End Get

        End Property

#Region "Public GetDataCarrierRight"

        ''' <summary>
        ''' Only the Recycle function is decided here, through the cashier's recycle right; every
        ''' other function goes to the base service unchanged.
        ''' </summary>
        Public Overrides Function GetDataCarrierRight(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                [function] As DataCarrierFunctionEnum
            ) As ValidationView

            Select Case [function]
                Case DataCarrierFunctionEnum.Recycle
                    If GetRight(login, RightEnum.Recycle) Then
                        Return New ValidationView(True)
                    Else
                        ' A refusal carries the text from HelperModule.GetExceptionString as its
                        ' reason.
                        Return New ValidationView(False, HelperModule.GetExceptionString())
                    End If
                Case Else
                    Return MyBase.GetDataCarrierRight(login, shift, transaction, [function])
            End Select

        End Function

#End Region ' Public GetDataCarrierRight

#Region "Public GetReadingMedia"

        ''' <summary>
        ''' Builds a closed list of the supports that can read permissions, one item per support,
        ''' with an Id formatted from company code and support code and a label from GData.
        ''' </summary>
        Public Overrides Function GetReadingMedia(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView
            ) As ListAttributeTypeView

            Dim result As New ListAttributeTypeView()
            ' Only listed readers can be chosen; free text is refused.
            result.ValueOutsideListAuthorized = False

            Dim items As New List(Of ListItemView)
            Dim defaultItem As ListItemView = Nothing

            For Each viewSupport As GData.GViewSupport In GData.GViewSupport.ViewPermissionSupports
                Dim item As New ListItemView()
                item.Id = GBasic.GGBasic.FormatId(viewSupport.Support.CompanyCode, viewSupport.Support.Code)
                item.StringRepresentation = GGlobal.MyGData.GetLabel(viewSupport.Support)
                items.Add(item)

                ' Preselects the item whose Id equals the last reader used. If no item matches,
                ' DefaultValue stays Nothing, and if several share that Id the last one wins.
                If _lastUsedReadingMedium IsNot Nothing AndAlso _lastUsedReadingMedium.Id = item.Id Then
                    defaultItem = item
                End If
            Next

            result.DefaultValue = defaultItem
            result.List = items.ToArray()

            Return result

        End Function

#End Region ' Public GetReadingMedia

#Region "Public ReadDataCarrier"

        ''' <summary>
        ''' Reads permissions from the chosen reader and stores the result for the later
        ''' application, permission and report calls.
        ''' </summary>
        Public Overrides Function ReadDataCarrier(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                medium As AttributeView
            ) As ReadDataCarrierExView

            ' Returns Nothing when no medium is given or when its value is not a list item from
            ' GetReadingMedia.
            If medium Is Nothing OrElse Not TypeOf medium.Value Is ListItemView Then
                Return Nothing
            End If

            ' The medium is remembered before the support is resolved, so it becomes the default
            ' choice even when the lookup below fails.
            _lastUsedReadingMedium = DirectCast(medium.Value, ListItemView)

            ' Turns the item Id back into company and code to find the support; an Id that no
            ' longer matches any support ends the call with Nothing.
            Dim viewSupport As GData.GViewSupport = GData.GViewSupport.GetViewSupport(GBasic.GGBasic.GetGCodeAndCompanyFromId(_lastUsedReadingMedium.Id))
            If viewSupport Is Nothing Then
                Return Nothing
            End If

            ' A support whose reader has no driver, or whose driver cannot read permissions,
            ' raises a localized error instead of returning Nothing, so the failure reaches the
            ' caller.
            If viewSupport.Reader.ReaderDriver Is Nothing OrElse Not TypeOf viewSupport.Reader.ReaderDriver Is IReaderPermission Then
                Throw New ApplicationException(FindMessage(LocalizationEnum.UnableToReadPermissions))
            End If

            Dim reader As IReaderPermission = DirectCast(viewSupport.Reader.ReaderDriver, IReaderPermission)
            Dim readData As IReaderPermission.ReadPermissionData

            ' EndReadPermission runs in Finally so the reader is closed even when ReadPermissions
            ' throws; the exception still goes on to the caller.
            Try
                readData = GACPermission.GGACPermission.ReadPermissions(reader, login.CompanyId, viewSupport.ReaderSource.Value, True)
            Finally
                reader.EndReadPermission(EPaperSource.None)
            End Try

            If readData.ReadedOk Then
                ' The serial-number-and-chip string serves as both arguments of the data carrier
                ' view.
                Dim dataCarrier As New DataCarrierView(readData.SerialNumberAndChipId, readData.SerialNumberAndChipId)

                ' A successful read with no permissions but with an error status becomes a single
                ' NotAPermission entry carrying that status. GetPermissions then shows it as entry
                ' "0" instead of returning Nothing.
                If readData.Permissions Is Nothing OrElse readData.Permissions.Length = 0 Then
                    If readData.ErrorStatus <> String.Empty Then
                        Dim notPermission As New NotAPermission(readData.DataCarrierId, readData.ErrorStatus)
                        readData = New IReaderPermission.ReadPermissionData(readData.DataCarrierId, New GSDControl.PermissionView() {notPermission})
                    End If
                End If

                ' The read data is stored under login, product operation and carrier, which is
                ' where GetApplications, GetPermissions and TranslateDataCarrierId look it up.
                GLastReadPermissionData.SetLastReadPermissionData(login, productOperation, dataCarrier, readData)
                Return New ReadDataCarrierExView(dataCarrier)
            ElseIf Not String.IsNullOrWhiteSpace(readData.ErrorStatus) Then
                Return ReadDataCarrierExView.MakeUnsuccessfulReadWithErrorMessage(readData.ErrorStatus, False)
            Else
                Return Nothing
            End If

        End Function

#End Region ' Public ReadDataCarrier

#Region "Public ValidateDataCarrierId"

        ''' <summary>
        ''' A null or empty id is refused as badly formatted before anything else runs.
        ''' </summary>
        Public Overrides Function ValidateDataCarrierId(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                id As String
            ) As ValidationView

            Dim firstPart As String = String.Empty
            Dim secondPart As String = String.Empty
            Dim numberPart As Integer

            If String.IsNullOrEmpty(id) Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.DataCarrierIdBadFormat))
            End If

            ' Spaces are stripped first, so "12 34-56" is checked as "1234-56".
            id = id.Replace(" ", String.Empty)

            ' An id without a hyphen is treated as a barcode and looked up through
            ' ReadPermissionsBarCode. When the lookup yields nothing, an Unknown chip type with an
            ' empty id is used, and the resulting string is validated again by the same rules.
            If Not id.Contains("-") Then
                Dim dataCarrierId As DataCarrierIdView = Nothing
                GAccessControl.ReadPermissionsBarCode(login.CompanyId, id, dataCarrierId)
                If dataCarrierId Is Nothing Then
                    dataCarrierId = New DataCarrierIdView(EChipType.Unknown, String.Empty)
                End If
                id = dataCarrierId.ToString()
                Return ValidateDataCarrierId(login, shift, transaction, productOperation, id)
            ElseIf Not GGSDControl.CheckSerialNumber(id, firstPart, secondPart, numberPart) Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.DataCarrierIdBadFormat))
            Else
                Return New ValidationView(True)
            End If

        End Function

#End Region ' Public ValidateDataCarrierId

#Region "Public TranslateDataCarrierId"

        ''' <summary>
        ''' Uses the same input handling as ValidateDataCarrierId: null or empty gives Nothing,
        ''' spaces are stripped, and an id without a hyphen is converted from a barcode and
        ''' translated again.
        ''' </summary>
        Public Overrides Function TranslateDataCarrierId(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                id As String
            ) As String

            If String.IsNullOrEmpty(id) Then
                Return Nothing
            End If

            id = id.Replace(" ", String.Empty)

            If Not id.Contains("-") Then
                Dim dataCarrierId As DataCarrierIdView = Nothing
                GAccessControl.ReadPermissionsBarCode(login.CompanyId, id, dataCarrierId)
                If dataCarrierId Is Nothing Then
                    dataCarrierId = New DataCarrierIdView(EChipType.Unknown, String.Empty)
                End If
                id = dataCarrierId.ToString()
                Return TranslateDataCarrierId(login, shift, transaction, productOperation, id)
            Else
                ' A hyphenated id has its permission data loaded into the stored read data first,
                ' so the lookup on the next line finds an entry for this carrier.
                Dim dataCarrier As New DataCarrierView(id, id)
                GLastReadPermissionData.LoadPermissionData(login, productOperation, dataCarrier)
                Dim serialNumberAndChipId As String = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier).SerialNumberAndChipId
                ' An empty serial-number-and-chip string means nothing is known for this carrier,
                ' and the localized unknown-carrier text is returned in place of an id.
                If String.IsNullOrEmpty(serialNumberAndChipId) Then
                    Return FindMessage(LocalizationEnum.DataCarrierUnknown)
                Else
                    Return serialNumberAndChipId
                End If
            End If

        End Function

#End Region ' Public TranslateDataCarrierId

#Region "Public GetApplications"

        ''' <summary>
        ''' Offers exactly one application only when stored read data exists for this carrier with a
        ''' non-empty serial-number-and-chip string; otherwise it returns Nothing.
        ''' </summary>
        Public Overrides Function GetApplications(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                dataCarrier As DataCarrierView
            ) As DataCarrierApplicationView()

            If dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) Then
                Return Nothing
            End If

            If String.IsNullOrEmpty(GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier).SerialNumberAndChipId) Then
                Return Nothing
            End If

            Return {New DataCarrierApplicationView(_cApplicationId, FindMessage(LocalizationEnum.AccessControl))}

        End Function

#End Region ' Public GetApplications

#Region "Public GetPermissions"

        ''' <summary>
        ''' Lists the stored permissions of the carrier, and only for the access control
        ''' application.
        ''' </summary>
        Public Overrides Function GetPermissions(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                dataCarrier As DataCarrierView,
                application As DataCarrierApplicationView
            ) As DataCarrierPermissionView()

            If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then
                Return Nothing
            End If

            Dim readData As IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
            ' No stored permissions gives Nothing rather than an empty array.
            If readData.Permissions Is Nothing OrElse readData.Permissions.Length = 0 Then
                Return Nothing
            End If

            Dim permissions As New List(Of DataCarrierPermissionView)
            ' Each permission's id is its position in the stored array as text, for example "0",
            ' "1" and "2" for three entries, so these ids stay valid only while that stored order
            ' is unchanged.
            For index As Integer = 0 To readData.Permissions.Length - 1
                Dim permission As GSDControl.PermissionView = readData.Permissions(index)
                permissions.Add(New DataCarrierPermissionView(index.ToString(), permission.Label))
            Next

            Return permissions.ToArray()

        End Function

#End Region ' Public GetPermissions

#Region "Public GetDataCarrierReports"

        ''' <summary>
        ''' Any carrier gets the same three reports: features, sales history and use history.
        ''' </summary>
        Public Overrides Function GetDataCarrierReports(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                dataCarrier As DataCarrierView
            ) As ReportView()

            If dataCarrier Is Nothing Then
                Return Nothing
            End If

            ' These report ids are the keys that GetDataCarrierReportDocument switches on, so a
            ' report added here also needs a matching case there.
            Return (New List(Of ReportView)(3) From {
                New ReportView("DummyFeaturesId", FindMessage(LocalizationEnum.Features)),
                New ReportView("DummySalesHistoryId", FindMessage(LocalizationEnum.SalesHistory)),
                New ReportView("DummyUseHistoryId", FindMessage(LocalizationEnum.UseHistory))
            }).ToArray()

        End Function

#End Region ' Public GetDataCarrierReports

#Region "Public GetDataCarrierReportDocument"

        ''' <summary>
        ''' Turns a report id from GetDataCarrierReports into its document; a missing carrier or
        ''' report, or an unknown id, gives Nothing.
        ''' </summary>
        Public Overrides Function GetDataCarrierReportDocument(
                login As LoginView,
                shift As ShiftView,
                transaction As TransactionView,
                productOperation As ProductOperationView,
                dataCarrier As DataCarrierView,
                report As ReportView
            ) As ReportDocument

            If dataCarrier Is Nothing OrElse report Is Nothing Then
                Return Nothing
            End If

            Select Case report.Id
                Case "DummyFeaturesId"
                    Return GetDataCarrierFeaturesReportDocument(login, productOperation, dataCarrier)
                Case "DummyUseHistoryId"
                    ' The use history report receives Nothing as its last argument.
                    Return GetUseHistoryReportDocument(login, productOperation, dataCarrier, Nothing)
                Case "DummySalesHistoryId"
                    ' The sales history report receives two Nothing arguments and is requested
                    ' with the DataCarrier report type.
                    Return GetDataCarrierSaleOperationsReportDocument(login, productOperation, dataCarrier, Nothing, Nothing, SaleOperationsReportType.DataCarrier)
                Case Else
                    Return Nothing
            End Select

        End Function

#End Region ' Public GetDataCarrierReportDocument

    End Class

End Namespace
