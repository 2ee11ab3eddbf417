' Exposes a B2C customer and loyalty application on a scanned data carrier by overriding the
' DataCarrierService hooks. Each hook first checks that the call targets the application id
' "B2CCustomersAndLoyalty" and returns Nothing otherwise. Most hooks re-read the last reader
' permission data for the carrier through GLastReadPermissionData. They then look up the client or
' badge history through MyGClient or GetGBadgeHistoFromSerialNumber, so answers depend on the
' connection, the login's company and the cashier's rights. GetApplications offers the
' application, and GetApplicationActions offers reset or assignment. GetPermissions lists customer
' and loyalty entries, whose ids drive the permission action, validation, report and
' report-document hooks. Callers reach the one shared instance through MyInstance.
Imports GBasic.GBasicEx
Imports SkiData.Windows.Forms
Imports SkiData.FiscalDeviceInterface
Imports SkiData.Windows.Forms.GCustomization
Imports Skidata.Internationalization
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports GBasic
Imports GData
Imports GGCLient
Imports GDevice
Imports GPLConversions
Imports Skidata.CRMServices

Namespace B2CCustomerFeature
Public Class GDataCarrierService

    Inherits Skidata.CashDeskServices.DataCarrierService

#Region "Constantes"

    ''' <summary>
    ''' The integer value of each member is the message number in domain 22 passed to
    ''' MyGMessage.FindMessage. Values start at 0 and count up in declaration order, so inserting or
    ''' reordering members changes which text each caller shows.
    ''' </summary>
    Private Enum LocalizationEnum
        B2CCustomersAndLoyalty = 0
        LoyaltyUpdating
        B2CCustomerAssignment
        B2CCustomerResetting
        B2CCustomerDisplay
        Features
        UseHistory
        LoyaltyUnselect
        LoyaltyAge
        LoyaltyMiles
        LoyaltyUnselectNotAllowed
        MilesHistory
    End Enum

    ''' <summary>
    ''' Domain under which every text of this class is looked up. FindMessage pairs it with a
    ''' LocalizationEnum value.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 22
    ''' <summary>
    ''' Id of the only application this service builds. Every override compares application.Id
    ''' against it and returns Nothing for any other application.
    ''' </summary>
    Private Const _cApplicationId As String = "B2CCustomersAndLoyalty"
    ''' <summary>
    ''' Id of the customer permission built in GetPermissions. GetPermissionActions,
    ''' GetPermissionReports and GetPermissionReportDocument switch on it.
    ''' </summary>
    Private Const _cB2CCustomerId As String = "B2CCustomer"
    ''' <summary>
    ''' Id of the loyalty permission. It is also reused as the id of the unselect action built in
    ''' GetPermissionActions, which is the id PerformPermissionAction tests action.Id against.
    ''' </summary>
    Private Const _cLoyaltyContractId As String = "LoyaltyContract"
    Private Const _cLoyaltyUpdatingId As String = "LoyaltyUpdating"
    ''' <summary>
    ''' Accepted together with _cLoyaltyContractId in ValidatePermissionAction. No permission or
    ''' action in this class is built with this id.
    ''' </summary>
    Private Const _cLoyaltyUnselectingId As String = "LoyaltyUnselecting"
    ''' <summary>
    ''' Action id offered by GetApplicationActions when no client is linked to the carrier.
    ''' </summary>
    Private Const _cB2CCustomerAssigmentId As String = "B2CCustomerAssignment"
    ''' <summary>
    ''' Action id offered instead of assignment when a client is already linked to the carrier.
    ''' </summary>
    Private Const _cB2CCustomerResettingId As String = "B2CCustomerResetting"
    ''' <summary>
    ''' Matched only in ValidatePermissionAction. GetPermissions builds no permission with this id.
    ''' </summary>
    Private Const _cB2CCustomerDisplayId As String = "DisplayB2CCustomerDisplay"

#End Region

#Region "Fonctions privées"

    ''' <summary>
    ''' Resolves a localized text in domain 22 by the enum's integer value. For example, LoyaltyAge
    ''' is the ninth member, counted from 0, so it becomes message 8.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

#End Region

#Region "Constructeur"

    ''' <summary>
    ''' Private so that instances are obtained only through MyInstance.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Implémentation du singleton et accesseur"

    ''' <summary>
    ''' Created on the first read of MyInstance and never reset by this class.
    ''' </summary>
    Private Shared _myInstance As GDataCarrierService   ' L'unique instance de la classe

    ''' <summary>
    ''' Creates the instance on the first read; every later read returns that same object.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GDataCarrierService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GDataCarrierService()
            End If
            Return _myInstance
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Offers the application only when all of these hold: the carrier has an id, the last read
    ''' data has a non-empty serial number and chip id, a cashier is found for the login, that
    ''' cashier is allowed "SCRMClientManagement", and MyGClient is connected. Every other case
    ''' returns Nothing rather than an empty array.
    ''' </summary>
    Public Overrides Function GetApplications(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                              ByVal dataCarrier As DataCarrierView) As DataCarrierApplicationView()

        Dim result As DataCarrierApplicationView() = Nothing
        If dataCarrier Is Nothing OrElse String.IsNullOrEmpty(dataCarrier.Id) Then Return result

        Dim readPermissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        Dim gCashier As GCashier = Nothing
        ' Without a login no cashier is looked up, which alone makes the method return Nothing.
        If Not login Is Nothing Then gCashier = GetGCashier(login.UserId)
        If Not String.IsNullOrEmpty(readPermissionData.SerialNumberAndChipId) AndAlso Not gCashier Is Nothing Then
            If gCashier.Allow("SCRMClientManagement") AndAlso MyGClient.IsConnected Then
                result = New DataCarrierApplicationView() {New DataCarrierApplicationView(_cApplicationId, FindMessage(LocalizationEnum.B2CCustomersAndLoyalty))}
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Returns exactly one action or Nothing. It returns resetting when a client is already linked
    ''' to the carrier. Otherwise it returns assignment, provided the cashier may manage clients and
    ''' the client service is connected.
    ''' </summary>
    Public Overrides Function GetApplicationActions(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                    ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView) As DataCarrierActionView()

        Dim result As DataCarrierActionView() = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result

        Dim readPermissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        Dim gCompany As GCompany = Nothing
        If Not login Is Nothing Then gCompany = GetGCompany(login.CompanyId)
        Dim clientNumber As New GBString
        ' A client counts as linked when the read data already holds a non-empty client code.
        ' Failing that, it counts as linked when the company is known, the chip is not RFID,
        ' MyGClient is connected and FindClientFromSerialNumber succeeds. Because OrElse and
        ' AndAlso short-circuit, the server lookup runs only when no local client code was read.
        If (Not readPermissionData.PersoClient Is Nothing AndAlso Not readPermissionData.PersoClient.ClientCode Is Nothing AndAlso readPermissionData.PersoClient.ClientCode.Length > 0) OrElse _
           (Not gCompany Is Nothing AndAlso readPermissionData.ChipId <> EChipType.ctRFID AndAlso MyGClient.IsConnected AndAlso MyGClient.FindClientFromSerialNumber(gCompany.Code, New GBString(readPermissionData.SerialNumberAndChipId), clientNumber, True)) Then
            Dim action As New DataCarrierActionView(_cB2CCustomerResettingId, FindMessage(LocalizationEnum.B2CCustomerResetting))
            result = New DataCarrierActionView() {action}
            Return result
        End If

        ' Reached only when no linked client was found. Assignment still requires the
        ' SCRMClientManagement right and a live connection.
        Dim gCashier As GCashier = Nothing
        If Not login Is Nothing Then gCashier = GetGCashier(login.UserId)
        If Not gCashier Is Nothing Then
            If gCashier.Allow("SCRMClientManagement") AndAlso MyGClient.IsConnected Then
                result = New DataCarrierActionView() {New DataCarrierActionView(_cB2CCustomerAssigmentId, FindMessage(LocalizationEnum.B2CCustomerAssignment))}
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' For this application every action is refused with a failed ValidationView carrying
    ''' LocalizedText.NotYetImplemented. Calls for other applications get Nothing.
    ''' </summary>
    Public Overrides Function ValidateApplicationAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                        ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal action As DataCarrierActionView) As ValidationView

        Dim result As ValidationView = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result

        result = New ValidationView(False, LocalizedText.NotYetImplemented)
        Return result
    End Function

    ''' <summary>
    ''' Builds up to two entries: the customer linked to the carrier and its loyalty contract.
    ''' Client code, card type and contract code come from the read data's PersoClient when present.
    ''' Otherwise they come from the server badge history found by serial number, a lookup skipped
    ''' for RFID chips or without a connection. Past the guard, the result is always an array,
    ''' possibly empty.
    ''' </summary>
    Public Overrides Function GetPermissions(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                             ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView) As DataCarrierPermissionView()

        Dim result As DataCarrierPermissionView() = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result

        Dim permissionList As New Generic.List(Of DataCarrierPermissionView)

        Dim readPermissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        Dim gCompany As GCompany = Nothing
        If Not login Is Nothing Then gCompany = GetGCompany(login.CompanyId)
        Dim clientCode As New GBString
        ' Zero means no card type was found, and it suppresses the loyalty entry further down.
        Dim cardType As ECardType = 0
        Dim contractCode As String = Nothing
        Dim milesOwnerCode As String = Nothing
        Dim milesOwnerCompanyCode As String = Nothing
        If Not readPermissionData.PersoClient Is Nothing Then
            clientCode.Value = readPermissionData.PersoClient.ClientCode
            cardType = readPermissionData.PersoClient.CardType
            contractCode = readPermissionData.PersoClient.ContractCode
            ' Only a ctNumericAndLCDTicket card can carry a miles owner. Both the owner code and
            ' the owner company code must be non-empty for either to be kept.
            If cardType = ECardType.ctNumericAndLCDTicket Then
                ' Keyed by the login company code and the serial number with chip id, the same key
                ' the ElseIf branch passes to MyGClient.FindBadgeHistoFromSerialNumber directly.
                Dim gBadgeHisto As GBadgeHisto = GetGBadgeHistoFromSerialNumber(gCompany.Code, New GBString(readPermissionData.SerialNumberAndChipId))
                If Not gBadgeHisto Is Nothing AndAlso Not String.IsNullOrEmpty(gBadgeHisto.MilesOwner_Code.Value) AndAlso Not String.IsNullOrEmpty(gBadgeHisto.MilesOwner_CompanyCode.Value) Then
                    milesOwnerCode = gBadgeHisto.MilesOwner_Code.Value
                    milesOwnerCompanyCode = gBadgeHisto.MilesOwner_CompanyCode.Value
                End If
            End If
        ElseIf readPermissionData.ChipId <> EChipType.ctRFID AndAlso MyGClient.IsConnected Then
            Dim gBadgeHisto As New GBadgeHisto
            If MyGClient.FindBadgeHistoFromSerialNumber(gCompany.Code, New GBString(readPermissionData.SerialNumberAndChipId), True, gBadgeHisto) Then
                clientCode.Value = gBadgeHisto.Client_Code.Value
                cardType = gBadgeHisto.CardType
                contractCode = gBadgeHisto.ContractCode.Value
                If cardType = ECardType.ctNumericAndLCDTicket AndAlso
                        Not String.IsNullOrEmpty(gBadgeHisto.MilesOwner_Code.Value) AndAlso
                        Not String.IsNullOrEmpty(gBadgeHisto.MilesOwner_CompanyCode.Value) Then
                    milesOwnerCode = gBadgeHisto.MilesOwner_Code.Value
                    milesOwnerCompanyCode = gBadgeHisto.MilesOwner_CompanyCode.Value
                End If
            End If
        End If

        Dim client As New GClient
        ' The client is dropped when the code is empty, the connection is down or FindClient
        ' fails. So a customer entry, labelled by MyGData.GetLabel, appears only for a client
        ' found on the server.
        If clientCode.Value = "" OrElse Not MyGClient.IsConnected OrElse Not MyGClient.FindClient(gCompany.Code, clientCode, client) Then client = Nothing
        If Not client Is Nothing Then permissionList.Add(New DataCarrierPermissionView(_cB2CCustomerId, MyGData.GetLabel(client)))

        Dim milesOwnerClient As New GClient
        ' Same pattern for the miles owner, but looked up in the owner's own company code rather
        ' than the login company.
        If milesOwnerCode Is Nothing OrElse milesOwnerCompanyCode Is Nothing OrElse Not MyGClient.IsConnected OrElse Not MyGClient.FindClient(New GBString(milesOwnerCompanyCode), New GBString(milesOwnerCode), milesOwnerClient) Then milesOwnerClient = Nothing
        ' A found miles owner is shown by its client label; otherwise the card type and contract
        ' code give the management model label. A ctB2CMembership card never gets a miles owner
        ' here, so it always shows the model label after the LoyaltyAge text and a colon.
        If Not cardType = 0 Then
            Dim label As String = Nothing
            If milesOwnerClient Is Nothing Then
                label = MyGCard.GetManagementModelLabel(MyGData.CompanyCode, cardType, contractCode)
            Else
                label = MyGData.GetLabel(milesOwnerClient)
            End If
            If Not String.IsNullOrEmpty(label) Then
                ' Card types other than these two add no entry, even when the label is non-empty.
                Select Case cardType
                    Case ECardType.ctB2CMembership
                        permissionList.Add(New DataCarrierPermissionView(_cLoyaltyContractId, FindMessage(LocalizationEnum.LoyaltyAge) & LocalizedText.Colon & " " & label))
                    Case ECardType.ctNumericAndLCDTicket
                        permissionList.Add(New DataCarrierPermissionView(_cLoyaltyContractId, FindMessage(LocalizationEnum.LoyaltyMiles) & LocalizedText.Colon & " " & label))
                End Select
            End If
        End If
        Return permissionList.ToArray()
    End Function

    ''' <summary>
    ''' The customer entry has no actions. The loyalty entry gets one unselect action only when the
    ''' transaction is already tied to this same carrier and that carrier's badge history is a
    ''' ctNumericAndLCDTicket card. The action reuses _cLoyaltyContractId as its id and shows the
    ''' transaction logo below its text. All other cases return Nothing.
    ''' </summary>
    Public Overrides Function GetPermissionActions(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                   ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView) As DataCarrierActionView()
        Dim result As DataCarrierActionView() = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result

        Select Case permission.Id
            Case _cB2CCustomerId
                Return result
            Case _cLoyaltyContractId
                If Not String.IsNullOrEmpty(transaction.DataCarrierId) AndAlso transaction.DataCarrierId = dataCarrier.Id Then
                    ' Uses the login's company id and the transaction's carrier id, which equals
                    ' dataCarrier.Id at this point.
                    Dim gBadgeHisto As GBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(transaction.DataCarrierId))
                    If gBadgeHisto IsNot Nothing AndAlso gBadgeHisto.CardType = ECardType.ctNumericAndLCDTicket Then
                        Dim dataCarrierAction As New DataCarrierActionView(_cLoyaltyContractId, FindMessage(LocalizationEnum.LoyaltyUnselect))
                        dataCarrierAction.Image = TransactionServiceManager.MyInstance.GetTransactionLogo(login, shift, transaction)
                        dataCarrierAction.ImagePlacement = ImagePlacementEnum.Bottom
                        Return New DataCarrierActionView() {dataCarrierAction}
                    End If
                End If
            Case Else
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a ValidationView only for the display and loyalty ids below. Any other permission
    ''' id, or a call for another application, gets Nothing.
    ''' </summary>
    Public Overrides Function ValidatePermissionAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, ByVal action As DataCarrierActionView) As ValidationView
        Dim result As ValidationView = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result

        Dim readPermissionData As GSDControl.IReaderPermission.ReadPermissionData = GLastReadPermissionData.GetLastReadPermissionData(login, productOperation, dataCarrier)
        Dim gCompany As GCompany = Nothing
        If Not login Is Nothing Then gCompany = GetGCompany(login.CompanyId)

        Select Case permission.Id
            ' Valid when the read data holds a client code, or when a client is found on the
            ' server from the serial number. Returns Nothing when the company is unknown or that
            ' lookup fails.
            Case _cB2CCustomerDisplayId
                Dim clientNumber As New GBString
                If permission.Id <> _cB2CCustomerDisplayId OrElse readPermissionData.PersoClient Is Nothing OrElse String.IsNullOrEmpty(readPermissionData.PersoClient.ClientCode) Then
                    If gCompany Is Nothing OrElse Not MyGClient.FindClientFromSerialNumber(gCompany.Code, New GBString(readPermissionData.SerialNumberAndChipId), clientNumber, True) Then Return result
                End If
                Return New ValidationView(True)
            ' Unselecting is refused once the transaction, tied to this carrier and holding a
            ' ctNumericAndLCDTicket badge, has any sale operation. For example, a transaction with
            ' one recorded operation gets the LoyaltyUnselectNotAllowed text, while one with no
            ' operations returns Nothing.
            Case _cLoyaltyUnselectingId, _cLoyaltyContractId
                Dim gBadgeHisto As GGCLient.GBadgeHisto = Nothing
                If Not String.IsNullOrEmpty(transaction.DataCarrierId) AndAlso transaction.DataCarrierId = dataCarrier.Id Then
                    gBadgeHisto = GetGBadgeHistoFromSerialNumber(gCompany.Code, New GBString(transaction.DataCarrierId))
                    If gBadgeHisto IsNot Nothing AndAlso gBadgeHisto.CardType = ECardType.ctNumericAndLCDTicket Then

                        Dim soperations As New Generic.List(Of GSale.GSOperation)
                        ' transaction.Id must be numeric text, since Integer.Parse throws
                        ' otherwise. The mode argument asks for all operations of the transaction.
                        If MyGSale.SCashState.FindAllSOperationsFromTransactionEx(Integer.Parse(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.ffsofro_All, soperations) AndAlso soperations IsNot Nothing AndAlso soperations.Count > 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.LoyaltyUnselectNotAllowed))
                    End If
                End If
                Return result
            Case Else
                Return result
        End Select

    End Function

    ''' <summary>
    ''' Only the action whose id is _cLoyaltyContractId does work. It asks DataCarrierServiceManager
    ''' to update the transaction from the carrier, passing Nothing as the last argument. Every
    ''' other action returns Nothing.
    ''' </summary>
    Public Overrides Function PerformPermissionAction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                      ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, _
                                                      ByVal action As DataCarrierActionView, ByVal attributes As AttributeView()) As ValidationView
        Dim result As ValidationView = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return result
        If action.Id = _cLoyaltyContractId Then Return DataCarrierServiceManager.MyInstance.UpdateTransactionFromDataCarrier(login, shift, transaction, productOperation, Nothing)
        Return result
    End Function

    ''' <summary>
    ''' The customer entry always offers the features and use-history reports. The loyalty entry
    ''' offers the miles history only for a ctNumericAndLCDTicket badge with neither miles owner
    ''' code set. The report ids are plain strings matched again in GetPermissionReportDocument, so
    ''' the two methods must change together.
    ''' </summary>
    Public Overrides Function GetPermissionReports(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                   ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView) As ReportView()
        Dim result As ReportView() = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId OrElse permission Is Nothing Then Return result

        If permission.Id = _cB2CCustomerId Then
            result = New ReportView() {New ReportView("DummyB2CFeaturesId", FindMessage(LocalizationEnum.Features)), New ReportView("DummyB2CHistoryId", FindMessage(LocalizationEnum.UseHistory))}
            Return result
        End If

        If permission.Id = _cLoyaltyContractId Then
            ' Keyed by dataCarrier.Id, unlike GetPermissionActions, so it does not require the
            ' carrier to be tied to the transaction.
            Dim gBadgeHisto As GBadgeHisto = GetGBadgeHistoFromSerialNumber(New GBString(login.CompanyId), New GBString(dataCarrier.Id))
            If Not gBadgeHisto Is Nothing AndAlso gBadgeHisto.CardType = ECardType.ctNumericAndLCDTicket AndAlso String.IsNullOrEmpty(gBadgeHisto.MilesOwner_Code.Value) AndAlso String.IsNullOrEmpty(gBadgeHisto.MilesOwner_CompanyCode.Value) Then
                result = New ReportView() {New ReportView("DummyMilesHistoryId", FindMessage(LocalizationEnum.MilesHistory))}
                Return result
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the document for a report id offered by GetPermissionReports. The customer comes from
    ''' GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier, not from the dataCarrier
    ''' argument, so that value must already describe the current carrier. Whenever it is Nothing or
    ''' its id is empty, the base implementation answers instead.
    ''' </summary>
    Public Overrides Function GetPermissionReportDocument(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                          ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, _
                                                          ByVal report As ReportView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim result As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId OrElse permission Is Nothing OrElse report Is Nothing Then Return result

        If permission.Id = _cB2CCustomerId Then
            ' The features report returns the customer's report sheet. The history report first
            ' fetches the customer's ShortView and passes it to the ride history report.
            Select Case report.Id
                Case "DummyB2CFeaturesId"
                    If GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier Is Nothing Then Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
                    Dim aB2CCustomerID As String = GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier.Id
                    If String.IsNullOrEmpty(aB2CCustomerID) Then Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
                    Return B2CCustomerServiceManager.MyInstance.GetReportSheet(login.GetServicesLogin(), aB2CCustomerID)
                Case "DummyB2CHistoryId"
                    If GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier Is Nothing Then Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
                    Dim aB2CCustomerID As String = GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier.Id
                    If String.IsNullOrEmpty(aB2CCustomerID) Then Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
                    Dim gobject As ShortView = B2CCustomerServiceManager.MyInstance.GetShortView(login.GetServicesLogin(), aB2CCustomerID)
                    Return B2CCustomerServiceManager.MyInstance.GetRideHistoryReport(login.GetServicesLogin(), gobject)
            End Select
            ' Reached for any other report id under the customer entry.
            Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
        End If

        ' The miles history uses the same customer source and the same ShortView step as the ride
        ' history.
        If permission.Id = _cLoyaltyContractId AndAlso report.Id = "DummyMilesHistoryId" AndAlso GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier IsNot Nothing Then
            Dim aB2CCustomerId As String = GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance.B2CCustomerFromDataCarrier.Id
            If Not String.IsNullOrEmpty(aB2CCustomerId) Then
                Dim gobject As ShortView = B2CCustomerServiceManager.MyInstance.GetShortView(login.GetServicesLogin(), aB2CCustomerId)
                Return B2CCustomerServiceManager.MyInstance.GetMilesHistoryReport(login.GetServicesLogin(), gobject)
            End If
        End If

        ' Fallback for every request not handled above, including a loyalty report without a
        ' customer id.
        Return MyBase.GetPermissionReportDocument(login, shift, transaction, productOperation, dataCarrier, application, permission, report)
    End Function

    ''' <summary>
    ''' Returns Nothing for every call, whether or not the application matches.
    ''' </summary>
    Public Overrides Function GetPropertySheetControl(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal productOperation As ProductOperationView, _
                                                      ByVal dataCarrier As DataCarrierView, ByVal application As DataCarrierApplicationView, ByVal permission As DataCarrierPermissionView, _
                                                      ByVal action As DataCarrierActionView, ByVal attributes As AttributeView()) As PropertySheetView

        If dataCarrier Is Nothing OrElse application Is Nothing OrElse application.Id <> _cApplicationId Then Return Nothing
        permission.Id.CompareTo(_cB2CCustomerId)
        Return Nothing
    End Function

End Class
End Namespace
