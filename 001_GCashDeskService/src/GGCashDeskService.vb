' Brings up the cash desk service in three stages on one shared instance: InitForSplashScreen
' opens the base layer and the message database, InitForLogin starts the data, sale and
' transmission layers and registers the login-time services, and InitForCashDesk finishes the
' post-login setup and registers the sale-time services. Each stage returns a ValidationView and
' stops at its first failing step. Its flag is set only after every step succeeds. The CashDesk
' property runs the login stage on demand and caches the desk found by lock key.
' BeginPersistence/EndPersistence keep the sale and GUI-sale transactions paired, CheckReceiveGD
' must run before ReceiveGD because it sets the #GD model, and Dispose releases the fiscal device,
' printing and display.
Imports System.IO
Imports GBasic
Imports GData.GDeclaration
Imports GGCLient
Imports GDriverFactory
Imports Skidata.Services
Imports Skidata.CashDeskServices
Imports GStock
Imports GTransmission
Imports Skidata.Resources.CashDeskServices
Imports Skidata.Internationalization
Imports SkiData.Windows.Forms

Public Class GGCashDeskService
  ''' <summary>
  ''' Set only at the end of InitForSplashScreen, so a run that fails at any step leaves it False
  ''' and the next call repeats every step.
  ''' </summary>
  Private _initForSplashScreenOK As Boolean = False
  ''' <summary>
  ''' Read only by the CashDesk property. InitForLogin sets it but does not test it.
  ''' </summary>
  Private _initForLoginOK As Boolean = False
  Private _initForCashDeskOK As Boolean = False

  Public SaleProfile As GData.GCashDeskModel = New GData.GCashDeskModel
  Public LoginMode As LoginModeEnum = LoginModeEnum.LoginUI
  Public LastOperationCodeOnLogin As Double = -1
  Public LastShiftStatusOnLogin As GSale.GDeclaration.ECashStateStatus = GSale.GDeclaration.ECashStateStatus.esUndefined
  ''' <summary>
  ''' True only while both transactions opened by BeginPersistence are open. EndPersistence resets
  ''' it only when both end successfully.
  ''' </summary>
  Friend BeginPersistenceWasCalled As Boolean = False
  ''' <summary>
  ''' Set by InitTskPrinting after printing starts. It keeps that method from starting printing
  ''' twice and tells Dispose whether to stop it.
  ''' </summary>
  Friend TskPrintingStarted As Boolean = False
  ''' <summary>
  ''' Created by InitForCashDesk only when a display is configured and the login mode is not a B2B
  ''' or B2C init login. Otherwise it stays Nothing.
  ''' </summary>
  Friend DisplayDriver As GDevice.GDisplayDriver = Nothing
  Friend EndDisplayMessage As String = String.Empty
  ''' <summary>
  ''' Not assigned in this class. Dispose closes its shift when it implements IShift, then disposes
  ''' it and clears the field.
  ''' </summary>
  Friend FiscalDevice As SkiData.FiscalDevices.IFiscalDevice

  ''' <summary>
  ''' Private so that the only instance is the one handed out by MyInstance.
  ''' </summary>
  Private Sub New()
  End Sub

  Public Shared ReadOnly Property MyInstance As GGCashDeskService
    Get
      ' Created on the first read and returned unchanged on every later read.
      If _myInstance Is Nothing Then _myInstance = New GGCashDeskService
      Return _myInstance
    End Get
  End Property ' MyInstance
  Private Shared _myInstance As GGCashDeskService

  Public ReadOnly Property CashDesk As GData.GCashDesk
    Get
      ' Loaded lazily. Once a desk is found it is cached for good. Every failure path leaves the
      ' field Nothing, so the next read tries again.
      If _cashDesk Is Nothing Then
        If Not _initForLoginOK Then
          Dim validationView As Skidata.Services.ValidationView = Me.InitForLogin()
          ' A Nothing view counts as success. Only an explicit False result stops the lookup.
          If validationView IsNot Nothing AndAlso Not validationView.Value Then Return Nothing
        End If
        Dim key As GBasic.GBString = New GBasic.GBString
        ' LockKey fills key. A False result returns Nothing before anything is cached.
        If Not GGlobal.MyGBasic.LockKey(key) Then Return Nothing
        _cashDesk = New GData.GCashDesk
        ' The desk is looked up by the current company code plus the lock key, and a miss discards
        ' the empty object created above.
        If Not GGlobal.MyGData.FindCashDeskWithLockKey(GGlobal.MyGData.CompanyCode, key, _cashDesk) Then
          _cashDesk = Nothing
        End If
      End If
      Return _cashDesk
    End Get
  End Property
  Private _cashDesk As GData.GCashDesk = Nothing
  Public Property AutoLogon As Boolean
    Get
      Return _autoLogon
    End Get
    Set(value As Boolean)
      _autoLogon = value
    End Set
  End Property ' _autoLogon
  Private _autoLogon As Boolean = False
  Public Property AutoLogonParameter As String
    Get
      Return _autoLogonParameter
    End Get
    Set(value As String)
      _autoLogonParameter = value
    End Set
  End Property ' _autoLogonParameter
  Private _autoLogonParameter As String = String.Empty
  Public Property AutoLogonShiftId As String
    Get
      Return _autoLogonShiftId
    End Get
    Set(value As String)
      _autoLogonShiftId = value
    End Set
  End Property ' _autoLogonShiftId
  Private _autoLogonShiftId As String = String.Empty
  Public Property WithIssuing As Boolean
    Get
      Return _withIssuing
    End Get
    Set(value As Boolean)
      _withIssuing = value
    End Set
  End Property ' _withIssuing
  ''' <summary>
  ''' Defaults to True. InitTskPrinting starts printing only while this is True.
  ''' </summary>
  Private _withIssuing As Boolean = True

  ''' <summary>
  ''' Runs in a fixed order: base layer, error message boxes off, application layer (skipped if it
  ''' is already initialised), then the message database. Each failure returns False with the text
  ''' from GetExceptionString. Service registration comes after all the checks, so a retry after a
  ''' failure cannot add the service twice.
  ''' </summary>
  Public Function InitForSplashScreen() As Skidata.Services.ValidationView
    If _initForSplashScreenOK Then Return New Skidata.Services.ValidationView(True)
    If Not GGlobal.MyGBasic.Init(True) Then
      Return New Skidata.Services.ValidationView(False, GetExceptionString())
    End If
    GGlobal.MyGBasic.SetNoMsgBoxForError()
    If Not GGlobal.MyGPLApplication.IsInitOk Then
      If Not GGlobal.MyGPLApplication.Init() Then
        Return New Skidata.Services.ValidationView(False, GetExceptionString())
      End If
    End If
    ' With G7Path = C:\G7 the database opened is C:\G7\Message\GMGCashDeskService.mdb.
    If Not GGlobal.MyGMessage.Init(Path.Combine(Path.Combine(GGlobal.MyGBasic.G7Path, "Message"), "GMGCashDeskService.mdb")) Then
      Return New Skidata.Services.ValidationView(False, GetExceptionString())
    End If

    ' register service
    ApplicationServiceManager.MyInstance.RegisteredServices.Add(GApplicationService.MyInstance)

    ' set init flag
    _initForSplashScreenOK = True

    ' resume ok
    Return New Skidata.Services.ValidationView(True)
  End Function

  ''' <summary>
  ''' Starts the layers in dependency order (safe, device, data, sale, transmission, GUI sale, then
  ''' the inventory service) and advances the splash progress after each step. Progress runs 10, 10,
  ''' 20, 40, 50, 60, 80, 90, 100. Any step that fails returns at once, so no services are
  ''' registered and the flag stays False.
  ''' </summary>
  Public Function InitForLogin() As Skidata.Services.ValidationView
    Splasher.MyInstance.ReportProgress(10, FindMessage(LocalizationEnum.InitCashDesk))

    'INIT BASE LAYER
    If Not GGlobal.MyGSafe.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(10, FindMessage(LocalizationEnum.InitCashDesk))
    If Not GGlobal.MyGDevice.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(20, FindMessage(LocalizationEnum.InitCashDesk))
    If Not GGlobal.MyGData.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(40, FindMessage(LocalizationEnum.InitCashDesk))
    If Not GGlobal.MyGSale.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(50, FindMessage(LocalizationEnum.InitCashDesk))
    If Not GGlobal.MyGTransmission.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(60, FindMessage(LocalizationEnum.InitCashDesk))
    If Not GGlobal.MyGGUISale.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    Splasher.MyInstance.ReportProgress(80, FindMessage(LocalizationEnum.InitCashDesk))

    ' init InventoryService
    Dim validationView As Skidata.Services.ValidationView = GGlobal.MyGInventoryService.InitBeforeLogin_ForCashDeskUsing()
    ' The inventory service's own view is passed back unchanged so its message reaches the caller.
    ' A Nothing result is treated as success.
    If validationView IsNot Nothing AndAlso Not validationView.Value Then Return validationView
    Splasher.MyInstance.ReportProgress(90, FindMessage(LocalizationEnum.InitCashDesk))

    ' register touch screen services
    TouchScreenServiceManager.MyInstance.RegisteredServices.Add(GTouchScreenService.MyInstance)

    ' register startup services
    OnLineServiceManager.MyInstance.RegisteredServices.Add(GOnLineService.MyInstance)

    ' register login services
    LoginServiceManager.MyInstance.RegisteredServices.Add(GLoginService.MyInstance)
    ' Two shift services are added to the same manager: the general one and the stock feature's
    ' one.
    ShiftServiceManager.MyInstance.RegisteredServices.Add(GShiftService.MyInstance)
    ShiftServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.StockFeature.GShiftService.MyInstance)

    Splasher.MyInstance.ReportProgress(100, FindMessage(LocalizationEnum.InitCashDesk))

    ' set init flag
    _initForLoginOK = True

    ' resume ok
    Return New Skidata.Services.ValidationView(True)
  End Function

  ''' <summary>
  ''' Needs the completed login: CRM and inventory receive its company, sale profile, user and
  ''' password. Like the other stages, it stops at the first failing step and leaves the flag False.
  ''' </summary>
  Friend Function InitForCashDesk(ByVal login As LoginView) As Skidata.Services.ValidationView
    ' init flag
    If _initForCashDeskOK Then Return New Skidata.Services.ValidationView(True)

    'INIT BASE LAYER
    If Not GGlobal.MyGSDControl.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    If Not GGlobal.MyGClient.Init(False, "GCashDeskService") Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    If Not GGlobal.MyGCRMService.InitBeforeLogin_ForCashDeskUsing() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())

    ' init CRM Service if we have a job at the central cash desk
    Dim centralCashDesk As Boolean = login.LoginMode = LoginModeEnum.B2BInitLogin Or login.LoginMode = LoginModeEnum.B2CInitLogin Or login.LoginMode = LoginModeEnum.StockInventoryInitLogin
    If centralCashDesk Then
      If Not GGlobal.MyGCRMService.InitAfterLogin_ForCashDeskUsing(login.CompanyId, login.UserId, login.UserPassword) Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    End If

    ' init InventoryService
    Dim validationView As Skidata.Services.ValidationView = GGlobal.MyGInventoryService.InitAfterLogin_ForCashDeskUsing(login.CompanyId, login.SaleProfileId, login.UserId, login.UserPassword)
    ' Same rule as at login: an explicit False view is returned as is, and Nothing counts as
    ' success.
    If validationView IsNot Nothing AndAlso Not validationView.Value Then Return validationView

    ' init report service
    If Not GGlobal.MyGReport.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    ' init CardSystem
    If Not GGlobal.MyGCardSystem.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    ' init stock
    GGStock.Init()
    ' init cards 
    If Not GGlobal.MyGCard.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())

    'LOAD READERS
    'load db readers
    If Not GReaderFactory.InitReaders() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
    'LOAD DISPLAY
    If login.LoginMode <> LoginModeEnum.B2CInitLogin And login.LoginMode <> LoginModeEnum.B2BInitLogin Then
      Dim display As GDevice.GDisplay = New GDevice.GDisplay
      ' If no display is configured the block is skipped without error and DisplayDriver stays
      ' Nothing.
      If GGlobal.MyGDevice.FindDisplay(display) Then
        DisplayDriver = GDisplayFactory.CreateDisplayDriver(display)
        If DisplayDriver Is Nothing Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
        If Not DisplayDriver.Init() Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
        ' The driver is checked for Nothing and initialised before anything is written. The first
        ' line shows today's short date and the second is left empty.
        DisplayDriver.Display(DateTime.Today.ToShortDateString, "")

        ' Stored for later use, after the driver has been set up.
        EndDisplayMessage = display.Message
      End If
    End If

    ' create temp directory if missing
    Try
      ' CreateDirectory does nothing when the folder already exists. Any exception message becomes
      ' the failure text of the stage.
      Directory.CreateDirectory(GGlobal.GetPathTempPhoto)
    Catch ex As Exception
      Return New Skidata.Services.ValidationView(False, ex.Message)
    End Try

    ' set hidden for specific folders
    Dim list As String() = New String() {
      Path.Combine(GGlobal.MyGBasic.GLocalPath, "Print"),
      Path.Combine(GGlobal.MyGBasic.GLocalPath, "LocalDB"),
      Path.Combine(GGlobal.MyGBasic.GPath, "DB")
    }
    ' Each folder is handled in its own Try, so a missing folder or a denied attribute change is
    ' ignored and the remaining folders are still processed.
    For Each item In list
      Try
        Dim di As New DirectoryInfo(item)
        ' Or adds Hidden to the existing attributes. For example, Directory becomes
        ' Directory|Hidden.
        di.Attributes = (di.Attributes Or FileAttributes.Hidden)
      Catch ex As Exception
      End Try
    Next

    ' register services
    ActionPadServiceManager.MyInstance.RegisteredServices.Add(GActionPadService.MyInstance)
    ' The service registrations run only after every check above has passed, so a failed stage
    ' registers none of them and a retry adds none twice.
    LogoutServiceManager.MyInstance.RegisteredServices.Add(GLogoutService.MyInstance)
    ' Several feature implementations go into one manager. They are added in the order listed.
    B2BCustomerServiceManager.MyInstance.RegisteredServices.Add(DataCarrierFeature.GB2BCustomerService.MyInstance)
    B2BCustomerServiceManager.MyInstance.RegisteredServices.Add(OrderFeature.GB2BCustomerService.MyInstance)
    B2BCustomerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GB2BCustomerService.MyInstance)
    B2BCustomerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2CCustomerFeature.GB2BCustomerService.MyInstance)
    B2CCustomerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.DataCarrierFeature.GB2CCustomerService.MyInstance)
    B2CCustomerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GB2CCustomerService.MyInstance)
    B2CCustomerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2CCustomerFeature.GB2CCustomerService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GTransactionService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GTransactionService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GTransactionService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2CCustomerFeature.GTransactionService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.DataCarrierFeature.GTransactionService.MyInstance)
    TransactionServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.StockFeature.GTransactionService.MyInstance)
    ProductOperationServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.DataCarrierFeature.GProductOperationService.MyInstance)
    ProductOperationServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GProductOperationService.MyInstance)
    ProductOperationServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GProductOperationService.MyInstance)
    PaymentOperationServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GPaymentOperationService.MyInstance)
    PaymentOperationServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GPaymentOperationService.MyInstance)
    ReportServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GReportService.MyInstance)
    CurrencyServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GCurrencyService.MyInstance)
    TransactionAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.DataCarrierFeature.GTransactionAdditionalDataService.MyInstance)
    TransactionAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GTransactionAdditionalDataService.MyInstance)
    TransactionAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GTransactionAdditionalDataService.MyInstance)
    ProductAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GProductAdditionalDataService.MyInstance)
    ProductAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2CCustomerFeature.GProductAdditionalDataService.MyInstance)
    ProductAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.StockFeature.GProductAdditionalDataService.MyInstance)
    ProductAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GProductAdditionalDataService.MyInstance)
    PaymentAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GPaymentAdditionalDataService.MyInstance)
    B2BCustomerAdditionalDataServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2BCustomerFeature.GB2BCustomerAdditionalDataService.MyInstance)
    IssuingServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GIssuingService.MyInstance)
    IssuingServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GIssuingService.MyInstance)
    DataCarrierServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.AccessControl.GDataCarrierService.MyInstance)
    DataCarrierServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.B2CCustomerFeature.GDataCarrierService.MyInstance)
    DataCarrierServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.DataCarrierFeature.GDataCarrierService.MyInstance)
    DataCarrierServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.PrivilegeCards.GDataCarrierService.MyInstance)
    ElectronicPaymentServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GElectronicPaymentService.MyInstance)
    CashDrawerServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GCashDrawerService.MyInstance)
    OrderServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.OrderFeature.GOrderService.MyInstance)
    FamilyServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.FamilyFeature.GFamilyService.MyInstance)
    EMailServiceManager.MyInstance.RegisteredServices.Add(GCashDeskService.GEMailService.MyInstance)

    ' set init flag
    _initForCashDeskOK = True

    ' resume ok
    Return New Skidata.Services.ValidationView(True)
  End Function

  ''' <summary>
  ''' Starts automatic printing only when issuing is on, the login mode is LoginUI and printing is
  ''' not yet running. For example, a B2BInitLogin returns success without starting printing.
  ''' </summary>
  Friend Function InitTskPrinting(ByVal login As LoginView) As Skidata.Services.ValidationView
    If GGCashDeskService.MyInstance.WithIssuing AndAlso GGCashDeskService.MyInstance.LoginMode = LoginModeEnum.LoginUI AndAlso Not GGCashDeskService.MyInstance.TskPrintingStarted Then
      If Not GDevice.GTskPrinting.StartTskPrinting(GDevice.GTskPrinting.StartModeEnum.AutoPrint) Then Return New Skidata.Services.ValidationView(False, GetExceptionString())
      ' Set only after the start succeeds, so a failed start is tried again on the next call.
      GGCashDeskService.MyInstance.TskPrintingStarted = True
    End If
    ' resume ok
    Return New Skidata.Services.ValidationView(True)
  End Function

  ''' <summary>
  ''' Tears down in a fixed order: fiscal shift, fiscal device, ticket printing, display, then
  ''' electronic payment.
  ''' </summary>
  Public Sub Dispose()
    ' close shift for fiscal device
    Dim iShift As SkiData.FiscalDevices.IShift = TryCast(GGCashDeskService.MyInstance.FiscalDevice, SkiData.FiscalDevices.IShift)
    ' The shift is closed before the device is disposed, while the device is still usable.
    If iShift IsNot Nothing Then iShift.CloseShift()

    ' dispose fiscal device
    If GGCashDeskService.MyInstance.FiscalDevice IsNot Nothing Then
      GGCashDeskService.MyInstance.FiscalDevice.Dispose()
      GGCashDeskService.MyInstance.FiscalDevice = Nothing
    End If

    ' stop transaction, order and customer bill printing
    If GGCashDeskService.MyInstance.TskPrintingStarted Then GDevice.GTskPrinting.StopTskPrinting(False)

    ' clear and close display
    If DisplayDriver IsNot Nothing Then
      ' Clear runs before Dispose so it still has a live driver. Setting the field to Nothing
      ' afterwards keeps a second Dispose from touching the driver again.
      DisplayDriver.Clear()
      DisplayDriver.Dispose()
      DisplayDriver = Nothing
    End If

    ' terminate ElectronicPayment
    GElectronicPaymentService.MyInstance.Terminate()
  End Sub ' Dispose

  ''' <summary>
  ''' Opens the sale transaction first, then the GUI-sale transaction. If the second one fails, the
  ''' first is rolled back, so the two are either both open or both closed.
  ''' </summary>
  Public Function BeginPersistence() As Boolean
    ' start transaction
    If Not GGlobal.MyGSale.BeginTransaction() Then Return False
    If Not GGlobal.MyGGUISale.BeginTransaction() Then
      GGlobal.MyGSale.EndTransaction(False)
      Return False
    End If

    ' set mark
    BeginPersistenceWasCalled = True

    ' resume ok
    Return True
  End Function ' BeginPersistence

  ''' <summary>
  ''' Ends the sale transaction with the caller's commit flag. If that fails, the GUI-sale
  ''' transaction is always rolled back. If the sale commit succeeds but the GUI-sale commit fails,
  ''' the method returns False and BeginPersistenceWasCalled stays True.
  ''' </summary>
  Public Function EndPersistence(ByVal commit As Boolean) As Boolean
    If Not GGlobal.MyGSale.EndTransaction(commit) Then
      GGlobal.MyGGUISale.EndTransaction(False)
      Return False
    End If

    If Not GGlobal.MyGGUISale.EndTransaction(commit) Then Return False

    ' reset mark
    BeginPersistenceWasCalled = False

    ' resume ok
    Return True
  End Function ' EndPersistence

  ''' <summary>
  ''' Written by CheckReceiveGD and read by ReceiveGD. A lookup that finds no model overwrites it
  ''' with Nothing.
  ''' </summary>
  Private _TM_GD As GTransmission.GTransmissionModel
  ''' <summary>
  ''' Returns True only when #GD data can be received. With AutoReceiveInventory off, the answer
  ''' comes from local data alone. With it on, the master must be reachable over the network and
  ''' CheckReceive must report HasData.
  ''' </summary>
  Public Function CheckReceiveGD(ByVal login As LoginView) As Boolean
    ' Reading CashDesk may run InitForLogin first.
    Dim cashDesk As GData.GCashDesk = MyInstance.CashDesk
    If cashDesk Is Nothing Then Return False
    If Not cashDesk.TypeCodeIs(GData.GDeclaration.ECashDeskType.cdtCashDesk) Then
      GGlobal.TraceMsg(GBasicCS.TraceLevel.WARN, "CheckReceiveGD: cash desk type is not CashDesk")
      Return False
    End If

    'check if master configured
    Dim masterCashDesk As GData.GCashDesk = New GData.GCashDesk
    ' The master is looked up for the receive direction.
    If Not MyInstance.CashDesk.FindMaster(masterCashDesk, GData.GDeclaration.ETransmissionDirection.tdReceive) Then
      GGlobal.TraceMsg(GBasicCS.TraceLevel.ERR, "CheckReceiveGD: master cash desk not found")
      Return False
    End If

    'get the GD TransmissionModel
    _TM_GD = GTransmissionModel.GetTransmissionModelByCode("#GD", login.CompanyId)
    If _TM_GD Is Nothing Then
      GGlobal.TraceGBasicError(GBasicCS.TraceLevel.ERR, "CheckReceiveGD: Model #GD not found")
      Return False
    End If

    'check Local
    If Not MyInstance.CashDesk.AutoReceiveInventory Then
      'NO AutoManagement and NO transmission of a file, check if CheckReceive has been done manually but not received properly
      'check if already received
      'check if already received data is available in the LocalDB
      ' bolData Is True in Local
      Dim bolData As Boolean = _TM_GD.IsLocalDataAvailable()
      ' No network is used in this branch. The answer depends only on whether #GD data is already
      ' in the local database.
      GGlobal.TraceMsg(GBasicCS.TraceLevel.DEBUG, "CheckReceiveGD Local ret={0}", bolData)
      Return bolData
    End If

    'check configuration
    Dim config As GTransmissionConfig = New GTransmissionConfig
    ' The transmission configuration is looked up for this desk with the master as destination.
    If Not GTransmissionConfig.FindForDestination(MyInstance.CashDesk, masterCashDesk, config) Then
      GGlobal.TraceMsg(GBasicCS.TraceLevel.DEBUG, "CheckReceiveGD: master cash desk not configured in transmission")
      Return False
    End If
    ' Only the network transmission mode is supported. Any other current mode returns False.
    If config.Current <> GTransmission.GDeclaration.ECurrentTransmission.cnNetwork Then
      GGlobal.TraceMsg(GBasicCS.TraceLevel.DEBUG, "CheckReceiveGD: master cash desk not configured or transmission mode not supported. mode={0}", config.Current)
      Return False
    End If

    'check if destination available
    If Not GGlobal.MyGTransmission.TransNet.SelectDestination(config, MyInstance.CashDesk) Then
      GGlobal.TraceGBasicError(GBasicCS.TraceLevel.ERR, "CheckReceiveGD: Destination not available")
      Return False
    End If

    'call CheckReceive
    Dim statu As GTransmissionModel.CheckReceiveStatus = _TM_GD.CheckReceive()
    ' An Error status is only traced here. It is not HasData, so the method still returns False.
    If statu = GTransmissionModel.CheckReceiveStatus.Error Then
      GGlobal.TraceGBasicError(GBasicCS.TraceLevel.ERR, "CheckReceiveGD Error")
    Else
      GGlobal.TraceMsg(GBasicCS.TraceLevel.DEBUG, "CheckReceiveGD Status={0}", statu)
    End If

    ' The session is closed once CheckReceive has run, whatever status it returned.
    GGlobal.MyGTransmission.TransNet.CloseSession()

    ' For example, an Error status or any status other than HasData gives False.
    Return (statu = GTransmissionModel.CheckReceiveStatus.HasData)

  End Function ' CheckReceiveGD

  ''' <summary>
  ''' Requires a model set by CheckReceiveGD. It receives the #GD data locally through
  ''' ReceiveLocal(Nothing, False).
  ''' </summary>
  Public Function ReceiveGD(ByVal login As LoginView) As Skidata.Services.ValidationView
    ' Returned when CheckReceiveGD has not run or did not find the #GD model.
    If _TM_GD Is Nothing Then Return New Skidata.Services.ValidationView(False, "ReceiveGD Error : #GD not initialized")

    If Not _TM_GD.ReceiveLocal(Nothing, False) Then
      ' The failure is traced with GetExceptionString(True), and the view is built from
      ' GetExceptionString().
      GGlobal.TraceMsg(GBasicCS.TraceLevel.ERR,
                      "ReceiveGD Error {0}", GetExceptionString(True))
      Return New Skidata.Services.ValidationView(False, GetExceptionString())
    End If

    GGlobal.TraceMsg(GBasicCS.TraceLevel.DEBUG, "ReceiveGD Success")

    ' resume ok
    Return New Skidata.Services.ValidationView(True)
  End Function

End Class
