' Runs the cash desk's shift lifecycle on top of one shared sale state,
' GGlobal.MyGSale.SCashState: opening, validating, creating, closing, re-dating and adjusting
' shifts, plus shift history filters and transaction cancellation. Most public methods first make
' that shared state point at the shift named by the view's Id, which is the state's file name,
' reloading from file only when a different shift is current. They then read or change it and save
' through UpdateSCashState, which opens and commits its own persistence transaction only when no
' caller has begun one. Outside cashier mode a cached control record, _sCashStateControl, is kept
' in step with the shift and also supplies the turnover. The filter methods build attribute type
' views whose lists usually start with a "None" item followed by the distinct values found in the
' shift.
Imports System.Collections.Generic
Imports Skidata.CashDeskServices
Imports Skidata.ConfiguratorServices
Imports SkiData.FiscalDevices

''' <summary>
''' Only one instance exists, reached through MyInstance, because the constructor is private.
''' Instance fields such as _sCashStateControl are therefore shared by every caller of this service
''' and carry state from one call to the next.
''' </summary>
Public Class GShiftService
   Inherits ShiftService

   ''' <summary>
   ''' Message domain passed with every lookup in FindMessage. Within that domain, the integer value
   ''' of a LocalizationEnum member picks the text.
   ''' </summary>
   Private Const _cLocalizationDomain As Integer = 4
   ''' <summary>
   ''' Members are used as integers, so inserting or reordering members changes which message each
   ''' one finds. Several member names also serve as filter ids: GetShiftFilters writes them with
   ''' ToString and GetShiftFilter parses them back, so renaming a filter member changes its id.
   ''' </summary>
   Private Enum LocalizationEnum
      NotOKStopCashdesk
      ShiftClosed
      TransactionFilter
      B2BCustomerFilter
      B2CCustomerFilter
      AttributeFilter
      PaymentFilter
      PermissionFilter
      OrderFilter
      TransactionNumber
      TransactionAmount
      B2BCustomerName
      Voucher
      AttributeLabel
      AttributeValue
      PaymentTypeLabel
      PaymentAmount
      PaymentAttributeLabel
      PaymentAttributeValue
      B2CCustomerName
      PermissionNumber
      ErrCannotCancelCurrentTransactionNotEmpty
      ErrCannotCancelTransactionWithCanceledProducts
      ErrCannotCancelOutDated
      IndifferentAmount
      AccountingDate
      BadShift
      BadSaleProfile
      NoPrinterDefined
      NoValidB2BCustomer
      OrderNumber
      IndifferentNumber
      MissingCurrentShift
      DamagedCurrentShift
      AlteredCurrentShift
      ProductOperation
      ErrorCannotCancelCurrentTransaction
      ErrorInstallFiscalDevice
      StartValidityDateFilter
      StartValidityDate
      ShiftIsNotCertified
      ShiftIsNotCertifiedAndHasBeenClosed
   End Enum

   ''' <summary>
   ''' The enum value is widened to its underlying integer and looked up together with
   ''' _cLocalizationDomain in the global message store.
   ''' </summary>
   Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return (GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber))
   End Function

   ''' <summary>
   ''' Control record for the current shift, used outside cashier mode. The FindSCashStateControl
   ''' lookups fill it in place. ValidateCurrentShift treats a Nothing value after its lookup as "no
   ''' current shift recorded yet", and UpdateSCashState recreates the object when it is Nothing.
   ''' </summary>
   Private _sCashStateControl As New GGGUISale.GSCashStateControl

   ''' <summary>
   ''' Returns False when there is no login or when the login's user does not resolve to a cashier.
   ''' Function values not listed in the Select also fall through to False.
   ''' </summary>
   Private Shared Function GetRight(ByVal login As LoginView, ByVal f As ShiftFunctionEnum) As Boolean
      If login Is Nothing Then
         Return (False)
      End If
      Dim iCashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
      If iCashier Is Nothing Then
         Return (False)
      End If

      Select Case f
         ' Adding or deleting a date needs no named permission, only a cashier that resolves.
         Case ShiftFunctionEnum.SAdjDeleteDate, ShiftFunctionEnum.SAdjAddDate
            Return (True)
         Case ShiftFunctionEnum.SAdjUpdateDate
            ' AndAlso binds tighter than OrElse, so this reads as (cashier mode and
            ' "SAdjUpdateDate") or (other mode and "SSChangeAccountDate"). For example, a
            ' SALE-mode login whose cashier only allows "SAdjUpdateDate" gets False.
            Return (login.LoginMode = LoginModeEnum.CASHIER AndAlso iCashier.Allow("SAdjUpdateDate") OrElse login.LoginMode <> LoginModeEnum.CASHIER AndAlso iCashier.Allow("SSChangeAccountDate"))
         Case ShiftFunctionEnum.SAdjUpdatePayment
            Return (iCashier.Allow("SSAdjustPayment"))
      End Select

      Return (False)
   End Function

   ''' <summary>
   ''' Icons are loaded at 32 by 32 pixels when the instance is built and are handed to the views
   ''' made by GetShiftFilters. The Ticket-Filter image is used for the permission filter.
   ''' </summary>
   Private _imgAttributeFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Attribute-Filter", 32, 32)
   Private _imgB2BCustomerFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.B2BCustomer-Filter", 32, 32)
   Private _imgB2CCustomerFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.B2CCustomer-Filter", 32, 32)
   Private _imgOrderFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Order-Filter", 32, 32)
   Private _imgPaymentFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Payment-Filter", 32, 32)
   Private _imgTicketFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Ticket-Filter", 32, 32)
   Private _imgTransactionFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Transaction-Filter", 32, 32)
   Private _imgStartValidityDateFilter32 As System.Drawing.Image = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap("SkiData.Resources.CashDeskServices.Objects.Date-Filter", 32, 32)

   Private Shared _myInstance As GShiftService
   ''' <summary>
   ''' Creates the instance on first access and returns the same one afterwards.
   ''' </summary>
   Public Shared ReadOnly Property MyInstance() As GShiftService
      Get
         If _myInstance Is Nothing Then
            _myInstance = New GShiftService
         End If
         Return (_myInstance)
      End Get
   End Property

   Private Sub New()
      MyBase.New()
   End Sub

   #Region "Shift Management"
   ''' <summary>
   ''' The shift argument plays no part in the decision. On refusal, the message is whatever
   ''' HelperModule.GetExceptionString currently reports.
   ''' </summary>
   Public Overrides Function GetShiftRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal [function] As ShiftFunctionEnum) As Skidata.Services.ValidationView
      If GetRight(login, [function]) Then
         Return (New Skidata.Services.ValidationView(True))
      End If
      Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
   End Function

   ''' <summary>
   ''' Returns Nothing instead of a view whenever the shift cannot be loaded or fails the control
   ''' check. As a side effect, the requested shift becomes the global current state.
   ''' </summary>
   Public Overrides Function GetShift(ByVal login As LoginView, ByVal shiftId As String) As ShiftView
      If shiftId Is Nothing OrElse login Is Nothing Then
         Return (Nothing)
      End If

      ' The file is only reloaded when the requested id differs from the file name of the state
      ' already in memory. A failed load ends the call.
      If (Not GGlobal.MyGSale.SCashState.GetFileName = shiftId) AndAlso Not GGlobal.MyGSale.GetSCashStateFromFile(shiftId) Then
         Return (Nothing)
      End If
      ' Applies only to logins that are neither cashier nor online-call, and only to shifts of
      ' this cash desk (same company and desk code). Such a shift must have a control record found
      ' by its internal reference, and the lookup stores that record in _sCashStateControl. Shifts
      ' from other desks skip the check.
      If login.LoginMode <> LoginModeEnum.CASHIER AndAlso login.LoginMode <> LoginModeEnum.ONLINE_CALL AndAlso GGlobal.MyGSale.SCashState.CompanyCode.Value = GGCashDeskService.MyInstance.CashDesk.CompanyCode.Value AndAlso GGlobal.MyGSale.SCashState.CashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value AndAlso GGGUISale.GSCashStateControl.FindSCashStateControlFromInternalRef(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.InternalRef, _sCashStateControl) = False Then
         Return (Nothing)
      End If

      Return (GetShiftViewFromSCashState(login, GGlobal.MyGSale.SCashState))
   End Function

   ''' <summary>
   ''' Signature checking happens only when the FrenchFiscalRule configuration flag is on and the
   ''' login is in SALE or CASHIER mode. In every other case the shift is reported valid without any
   ''' check.
   ''' </summary>
   Public Overrides Function VerifyShiftSignature(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.ValidationView
      If GGlobal.MyGData.GDConfig.FrenchFiscalRule And (login.LoginMode = LoginModeEnum.SALE Or login.LoginMode = LoginModeEnum.CASHIER) Then
         If GGlobal.MyGSale.SCashState.VerifySignature() = False Then
            Dim message = FindMessage(LocalizationEnum.ShiftIsNotCertified)
            ' CLOSED_COMPLETE is tested as a bit mask, so the shift counts as closed only when all
            ' of its bits are set. An uncertified shift that is still open is closed here.
            If (GGlobal.MyGSale.SCashState.Status And GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE) <> GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE Then
               ' Closes without updating the signature and without skipping transmission. The
               ' result only selects the message: Nothing or a success reports "not certified and
               ' closed", while a failure appends the close error to "not certified".
               Dim closeShiftResult = CloseShift_(login, shift, False, False)
               If closeShiftResult Is Nothing OrElse closeShiftResult.Value Then
                  message = FindMessage(LocalizationEnum.ShiftIsNotCertifiedAndHasBeenClosed)
               Else
                  message = FindMessage(LocalizationEnum.ShiftIsNotCertified) & vbCrLf & closeShiftResult.Message
               End If
            End If
            ' Once verification has failed, the result is negative even when the shift was closed
            ' successfully.
            Return New Skidata.Services.ValidationView(False, message)
         End If
      End If

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' Checks that a sale-mode login has a consistent current shift, or starts a new one. The key
   ''' fields are written into the shared state before the lookups because every later call reads
   ''' its keys back from that state.
   ''' </summary>
   Public Overrides Function ValidateCurrentShift(ByVal login As LoginView) As Skidata.Services.ValidationView
      Dim numFirstTicket As Integer
      If login Is Nothing Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      ' Cashier and online-call logins work on existing shifts, so they are accepted without any
      ' check.
      If login.LoginMode = LoginModeEnum.CASHIER OrElse login.LoginMode = LoginModeEnum.ONLINE_CALL Then
         Return (New Skidata.Services.ValidationView(True))
      End If

      GGlobal.MyGSale.SCashState.CompanyCode.Value = login.CompanyId
      GGlobal.MyGSale.SCashState.UserCode.Value = GBasic.GGBasic.GetCodeFromId(login.UserId).Value
      GGlobal.MyGSale.SCashState.CashDeskModelCode.Value = GBasic.GGBasic.GetCodeFromId(login.SaleProfileId).Value
      GGlobal.MyGSale.SCashState.CashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value

      ' A False return is treated as an error. When no control exists, the lookup is expected to
      ' leave _sCashStateControl Nothing, which the next branch handles.
      If GGGUISale.GSCashStateControl.FindCurrentSCashStateControl(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, _sCashStateControl) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString()))
      End If

      ' With a control present, three checks run in order, and each failure has its own message.
      ' First, a current state must exist (missing). Second, it must load (damaged). Third, it
      ' must match the control record (altered).
      If _sCashStateControl IsNot Nothing Then
         If GGlobal.MyGSale.IsExistCurrentSCashState(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode) = False Then
            Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.MissingCurrentShift)))
         End If
         If GGlobal.MyGSale.GetCurrentSCashState(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode) = False Then
            Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.DamagedCurrentShift)))
         End If
         If _sCashStateControl.VerifySCashStateFromSCashStateControl() = False Then
            Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.AlteredCurrentShift) & vbCrLf & HelperModule.GetExceptionString))
         End If
      Else
         ' No control record exists, so a fresh current state is created for these keys.
         If GGlobal.MyGSale.CreateCurrentSCashState(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode) = False Then
            Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString()))
         End If

         ' When a first ticket number is found, the last ticket number is set one below it to mark
         ' that no tickets have been issued yet. For example, a first number of 120 gives a last
         ' number of 119. The state is then saved and a new control record is created. If no
         ' number is found, nothing is saved here.
         If GGGUISale.GSCashStateControl.FindNumFirstTicket(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode, numFirstTicket) Then
            GGlobal.MyGSale.SCashState.NumFirstTicket = numFirstTicket
            GGlobal.MyGSale.SCashState.NumLastTicket = numFirstTicket - 1
            If UpdateSCashState(login, True) = False Then
               Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
            End If
         End If
      End If

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' In SALE mode the state already in memory is returned without reloading. Cashier and
   ''' online-call logins instead decode the shift id from the cash desk's auto-logon parameter and
   ''' load it through GetShift. Other modes get Nothing.
   ''' </summary>
   Public Overrides Function GetCurrentShift(ByVal login As LoginView) As ShiftView
      If login.LoginMode = LoginModeEnum.SALE Then
         Return (GetShiftViewFromSCashState(login, GGlobal.MyGSale.SCashState))
      End If

      If login.LoginMode = LoginModeEnum.CASHIER OrElse login.LoginMode = LoginModeEnum.ONLINE_CALL Then
         Return (GetShift(login, HelperModule.GetShiftIdFromEncryptedString(GGCashDeskService.MyInstance.AutoLogonParameter)))
      End If

      Return (Nothing)
   End Function

   ''' <summary>
   ''' Fills the key fields from the login and this cash desk, then creates a stopped state dated
   ''' today. Returns Nothing if that creation fails or the save fails.
   ''' </summary>
   Public Overrides Function CreateShift(ByVal login As LoginView) As ShiftView
      GGlobal.MyGSale.SCashState.CompanyCode.Value = login.CompanyId
      GGlobal.MyGSale.SCashState.UserCode.Value = GBasic.GGBasic.GetCodeFromId(login.UserId).Value
      GGlobal.MyGSale.SCashState.CashDeskModelCode.Value = GBasic.GGBasic.GetCodeFromId(login.SaleProfileId).Value
      GGlobal.MyGSale.SCashState.CashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value
      If GGlobal.MyGSale.CreateStoppedSCashState(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode, New GBasic.GBDate(Date.Today)) = False Then
         Return (Nothing)
      End If
      ' Stays 1 when FindNumFirstTicket finds nothing, because its Boolean result is ignored. In
      ' that case the last ticket number becomes 0.
      Dim numFirstTicket As Integer = 1

      GGGUISale.GSCashStateControl.FindNumFirstTicket(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode, numFirstTicket)
      GGlobal.MyGSale.SCashState.NumFirstTicket = numFirstTicket
      GGlobal.MyGSale.SCashState.NumLastTicket = numFirstTicket - 1

      ' The save is called with control-record creation, so outside cashier mode a new control
      ' record is added for the new shift.
      If UpdateSCashState(login, True) = False Then
         Return (Nothing)
      End If

      Return (GetShiftViewFromSCashState(login, GGlobal.MyGSale.SCashState))
   End Function

   ''' <summary>
   ''' Builds the display text in the order company, cash desk, sale profile, cashier and position,
   ''' joined by "  -  ". Each part is the label of the data object when it is found, otherwise the
   ''' raw code, and empty parts are skipped. Text is appended to whatever the view already holds,
   ''' and only a found company replaces it. A Nothing state leaves the view unchanged.
   ''' </summary>
   Private Shared Sub UpdateShiftViewFromSCashState(ByVal login As LoginView, ByVal shift As ShiftView, ByVal sCashState As GSale.GSCashState)
      If sCashState Is Nothing Then
         Return
      End If
      Dim iCompany As GData.GCompany = HelperModule.GetGCompany(sCashState.CompanyCode.Value)
      If iCompany IsNot Nothing Then
         shift.StringRepresentation = GGlobal.MyGData.GetLabel(iCompany)
      End If

      Dim temporaryString As String = String.Empty
      Dim iCashDesk As New GData.GCashDesk
      ' The cash desk, model and cashier are looked up under the data layer's current company
      ' code, not under the state's own company code.
      If GGlobal.MyGData.FindCashDesk(GGlobal.MyGData.CompanyCode, sCashState.CashDeskCode, iCashDesk) Then
         temporaryString = GGlobal.MyGData.GetLabel(iCashDesk)
      Else
         If Not String.IsNullOrEmpty(sCashState.CashDeskCode.Value) Then
            temporaryString = sCashState.CashDeskCode.Value
         End If
      End If
      If Not String.IsNullOrEmpty(temporaryString) Then
         ' The separator is only added when text already exists, so no part starts with "  -  ".
         If Not String.IsNullOrEmpty(shift.StringRepresentation) Then
            shift.StringRepresentation &= "  -  "
         End If
         shift.StringRepresentation &= temporaryString
         temporaryString = String.Empty
      End If

      Dim iCashDeskModel As GData.GCashDeskModel = HelperModule.GetGCashDeskModel(GBasic.GGBasic.FormatId(GGlobal.MyGData.CompanyCode, sCashState.CashDeskModelCode))
      If iCashDeskModel IsNot Nothing Then
         temporaryString = GGlobal.MyGData.GetLabel(iCashDeskModel)
      Else
         If Not String.IsNullOrEmpty(sCashState.CashDeskModelCode.Value) Then
            temporaryString = sCashState.CashDeskModelCode.Value
         End If
      End If
      If Not String.IsNullOrEmpty(temporaryString) Then
         If Not String.IsNullOrEmpty(shift.StringRepresentation) Then
            shift.StringRepresentation &= "  -  "
         End If
         shift.StringRepresentation &= temporaryString
         temporaryString = String.Empty
      End If

      Dim iCashier As GData.GCashier = HelperModule.GetGCashier(GBasic.GGBasic.FormatId(GGlobal.MyGData.CompanyCode, sCashState.UserCode))
      If iCashier IsNot Nothing Then
         temporaryString = GGlobal.MyGData.GetLabel(iCashier)
      Else
         If Not String.IsNullOrEmpty(sCashState.UserCode.Value) Then
            temporaryString = sCashState.UserCode.Value
         End If
      End If
      If Not String.IsNullOrEmpty(temporaryString) Then
         If Not String.IsNullOrEmpty(shift.StringRepresentation) Then
            shift.StringRepresentation &= "  -  "
         End If
         shift.StringRepresentation &= temporaryString
         temporaryString = String.Empty
      End If

      ' When no part produced any text, the state's internal reference is used instead and no
      ' position is added.
      If String.IsNullOrEmpty(shift.StringRepresentation) Then
         shift.StringRepresentation = sCashState.InternalRef.Value
      ElseIf sCashState.Status <> GSale.GDeclaration.ECashStateStatus.NEW Then
         If Not String.IsNullOrEmpty(shift.StringRepresentation) Then
            shift.StringRepresentation &= "  -  "
         End If
         shift.StringRepresentation &= sCashState.PositionNumber.ToString()
      End If
      ' The file name becomes the view id. The other methods use it to decide whether to reload
      ' the shift from file.
      shift.Id = sCashState.GetFileName()
      shift.AccountingDate = sCashState.AccountingDate.Value
      ' A shift can be adjusted only while neither the ISSUE_DONE bit nor the ZDISSUE_DONE bit is
      ' set.
      shift.IsAdjustable = ((sCashState.Status And GSale.GDeclaration.ECashStateStatus.ISSUE_DONE) <> GSale.GDeclaration.ECashStateStatus.ISSUE_DONE AndAlso (sCashState.Status And GSale.GDeclaration.ECashStateStatus.ZDISSUE_DONE) <> GSale.GDeclaration.ECashStateStatus.ZDISSUE_DONE)
      ' Reflects the SHIFT_ADJUSTED bit, which OpenShift sets for cashier-mode logins.
      shift.IsAdjusted = ((sCashState.Status And GSale.GDeclaration.ECashStateStatus.SHIFT_ADJUSTED) = GSale.GDeclaration.ECashStateStatus.SHIFT_ADJUSTED)
   End Sub

   ''' <summary>
   ''' Creates a new view and fills it from the given state. The login is passed along but is not
   ''' read by the filler.
   ''' </summary>
   Friend Shared Function GetShiftViewFromSCashState(ByVal login As LoginView, ByVal sCashState As GSale.GSCashState) As ShiftView
      Dim shift As New ShiftView
      UpdateShiftViewFromSCashState(login, shift, sCashState)
      Return (shift)
   End Function

   ''' <summary>
   ''' Reloads the shift's initial state, keyed by the login company and the shift's accounting
   ''' date, user, model, desk and position. It then marks the shift closed and rewrites the amount
   ''' and label of the last transaction header from the recalculated figures.
   ''' </summary>
   Public Overrides Function RemoveAdjustments(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.ValidationView
      If login Is Nothing OrElse shift Is Nothing Then
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.BadShift)))
      End If

      If (Not GGlobal.MyGSale.SCashState.GetFileName = shift.Id) AndAlso Not GGlobal.MyGSale.GetSCashStateFromFile(shift.Id) Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If
      ' The keys come from the state loaded just above, and the company comes from the login. On
      ' success, the shared state holds the initial version.
      If GGlobal.MyGSale.GetInitSCashState(New GBasic.GBString(login.CompanyId), GGlobal.MyGSale.SCashState.AccountingDate, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode, GGlobal.MyGSale.SCashState.PositionNumber) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If


      ' Plain assignment, not a bit OR, so every other status flag, including SHIFT_ADJUSTED, is
      ' cleared.
      GGlobal.MyGSale.SCashState.Status = GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE
      ' Saves with a signature update and without creating a control record.
      If UpdateSCashState(login, False, True) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      GShiftService.UpdateShiftViewFromSCashState(login, shift, GGlobal.MyGSale.SCashState)

      Dim sOperation As New GSale.GSOperation
      If GGlobal.MyGSale.FindLastOperation(sOperation) Then
         ' If the last operation is itself a transaction header, it is edited directly. Otherwise
         ' the header of its transaction is loaded into the same object, and the customer, order
         ' and voucher fields below are left as they are.
         Dim needToUpdateOperation As Boolean = (sOperation.OperationType = GSale.GDeclaration.EOperation.MTRANSACT)

         If needToUpdateOperation = False AndAlso GGlobal.MyGSale.FindSOperationTransaction(sOperation.TransactionCode, sOperation) = False Then
            Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
         End If
         Dim lastAmount As Double
         Dim lastSecondAmount As Double
         Dim lastAmountIsNegative As Boolean
         ' Recomputes the transaction total in the main currency. Only lastAmount is used below;
         ' the second-currency amount and the sign flag are discarded.
         GGlobal.MyGSale.CalculateAmount(sOperation.TransactionCode, GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, lastAmount, lastSecondAmount, lastAmountIsNegative, True)

         sOperation.Amount.Value = lastAmount
         sOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(lastAmount)

         HelperModule.MakeTransactionLabel(login, Nothing, Nothing, Nothing, Nothing, sOperation)

         If needToUpdateOperation = True Then
            sOperation.ContractCustomerCode.Value = String.Empty
            sOperation.OrderCode.Value = String.Empty
            sOperation.OrderCompanyCode.Value = String.Empty
            sOperation.Voucher.Value = String.Empty
         End If
         ' Passes True exactly when no outer persistence has been begun on the cash desk service.
         If sOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) = False Then
            Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
         End If
      End If


      Return (New Skidata.Services.ValidationView(True))
   End Function


   ''' <summary>
   ''' Opens a shift for work. The steps are: connect the cashier to the data layer, load the shift,
   ''' mark it adjusted in cashier mode, save it, and prepare the card systems. It then resolves the
   ''' sale profile, loads that profile's customer, price and product limits, connects the cash desk
   ''' and, in sale mode, installs the fiscal device. The first failure ends the call.
   ''' </summary>
   Public Overrides Function OpenShift(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.ValidationView
      If login Is Nothing OrElse shift Is Nothing Then
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.BadShift)))
      End If

      Dim iCashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
      ' Connects with the cashier's company, code and password and with this cash desk. The
      ' cashier object resolved just above is passed in.
      If GGlobal.MyGData.Connect(GBasic.GGBasic.GetCompanyCodeFromId(login.UserId), GBasic.GGBasic.GetCodeFromId(login.UserId), New GBasic.GBString(login.UserPassword), True, iCashier, GGCashDeskService.MyInstance.CashDesk) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      If (Not GGlobal.MyGSale.SCashState.GetFileName = shift.Id) AndAlso Not GGlobal.MyGSale.GetSCashStateFromFile(shift.Id) Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If
      ' Only cashier-mode logins lock the database before the status is changed.
      If login.LoginMode = LoginModeEnum.CASHIER AndAlso GGlobal.MyGSale.LockDatabase() = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      ' Captured before SHIFT_ADJUSTED is added, so the status recorded on login is the one the
      ' shift had before opening.
      Dim status As GSale.GDeclaration.ECashStateStatus = GGlobal.MyGSale.SCashState.Status
      'Update Shift Status to Adjustment After Shift Locked.
      If login.LoginMode = LoginModeEnum.CASHIER AndAlso (GGlobal.MyGSale.SCashState.Status And GSale.GDeclaration.ECashStateStatus.SHIFT_ADJUSTED) = 0 Then
         ' The bit OR keeps all existing status flags.
         GGlobal.MyGSale.SCashState.Status = GGlobal.MyGSale.SCashState.Status Or GSale.GDeclaration.ECashStateStatus.SHIFT_ADJUSTED
      End If

      ' If a control record exists for the shift's internal reference, it is loaded into
      ' _sCashStateControl and only updated. Otherwise the save creates a new one.
      If GGGUISale.GSCashStateControl.FindSCashStateControlFromInternalRef(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.InternalRef, _sCashStateControl) Then
         If UpdateSCashState(login, False) = False Then
            Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
         End If
      Else
         If UpdateSCashState(login, True) = False Then
            Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
         End If
      End If

      ' Card and loyalty initialisation happens only for non-cashier logins.
      If login.LoginMode <> LoginModeEnum.CASHIER Then
         GGlobal.MyGCardSystem.InitAfterConnect(iCashier)
         GGlobal.MyGCard.InitAfterConnect(iCashier)

         GGlobal.MyGCard.Allow(New GBasic.GBString(login.CompanyId))
         GGlobal.MyGCard.MLoyaltyCard.Init()
      End If

      ' The sale profile comes from the shift's own company and sale profile code, not from the
      ' login. An unknown profile stops the opening.
      GGCashDeskService.MyInstance.SaleProfile = HelperModule.GetGCashDeskModel(GBasic.GGBasic.FormatId(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.CashDeskModelCode))
      If GGCashDeskService.MyInstance.SaleProfile Is Nothing Then
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.BadSaleProfile)))
      End If

      ' Cashier-mode logins always record the last operation and pre-open status. Other logins
      ' record them only while LastOperationCodeOnLogin still holds -1. Nothing is recorded when
      ' no last operation is found.
      If login.LoginMode = LoginModeEnum.CASHIER OrElse GGCashDeskService.MyInstance.LastOperationCodeOnLogin = -1 Then
         Dim op As New GSale.GSOperation
         If GGlobal.MyGSale.FindLastOperation(op) Then
            GGCashDeskService.MyInstance.LastOperationCodeOnLogin = op.InternalRef
            GGCashDeskService.MyInstance.LastShiftStatusOnLogin = status
         End If
      End If

      Dim iCustomer As New GData.GCollectionGContractCustomer
      Dim iPriceGroup As New GData.GCollectionGPriceGroup
      Dim iProduct As New GData.GCollectionGTicket
      ' The profile fills three collections that then limit which B2B customers, price categories
      ' and products are offered.
      If GGCashDeskService.MyInstance.SaleProfile.GetLimitations(iCustomer, iPriceGroup, iProduct) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If
      B2BCustomerFeature.GB2BCustomerService.MyInstance.InitB2BCustomers(login, iCustomer, GGCashDeskService.MyInstance.SaleProfile.LockContractCustomer.Value)
      GProductOperationService.MyInstance.InitPriceCategories(login, iPriceGroup)
      GProductOperationService.MyInstance.InitProducts(login, iProduct)

      'Make sure that there is a valid B2BCustomer with SaleProfile
      If (GGCashDeskService.MyInstance.SaleProfile.LockContractCustomer.Value) Then
         Dim accessibleB2BCustomers As B2BCustomerView() = B2BCustomerServiceManager.MyInstance.GetB2BCustomers(login, shift, Nothing, Nothing)
         If accessibleB2BCustomers Is Nothing OrElse accessibleB2BCustomers.Length = 0 Then
            Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.NoValidB2BCustomer)))
         Else
            Dim isValidB2BCustomer As Boolean = False
            For Each iB2BView As B2BCustomerView In accessibleB2BCustomers
               Dim iContractCustomer = HelperModule.GetGContractCustomer(iB2BView.Id)
               If (iContractCustomer IsNot Nothing AndAlso iContractCustomer.ValidateContractCustomerSale()) Then
                  isValidB2BCustomer = True
                  Exit For
               End If
            Next
            If Not isValidB2BCustomer Then
               Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.NoValidB2BCustomer)))
            End If
         End If
      End If

      ' Rewrites the caller's login object, so after opening, SaleProfileId names the shift's
      ' profile in company-and-code form.
      login.SaleProfileId = GBasic.GGBasic.FormatId(GGCashDeskService.MyInstance.SaleProfile.CompanyCode, GGCashDeskService.MyInstance.SaleProfile.Code)
      If GGCashDeskService.MyInstance.CashDesk.Connect(GGCashDeskService.MyInstance.SaleProfile, iCashier.Code, 1) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      ' Fiscal installation runs only for SALE-mode logins, and only when the device is enabled
      ' and has an adapter. A failed installation fails the whole opening, after the steps above
      ' have already taken effect.
      If login.LoginMode = LoginModeEnum.SALE AndAlso GGlobal.MyGDevice.FiscalDevice.IsEnabled AndAlso GGlobal.MyGDevice.FiscalDevice.Adapter IsNot Nothing Then
         Dim initFiscalResult = InitFiscalDevice(login, shift)
         If Not initFiscalResult.Value Then
            Return initFiscalResult
         End If
      End If
      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' Returns success at once when a device is already stored on the cash desk service, so
   ''' installation runs only until one succeeds. The device is stored only at the end, after a
   ''' successful install, so a failed attempt is retried on the next opening.
   ''' </summary>
   Private Function InitFiscalDevice(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.ValidationView
      If GGCashDeskService.MyInstance.FiscalDevice IsNot Nothing Then
         Return (New Skidata.Services.ValidationView(True))
      End If

      Dim m_fiscalDevice As IFiscalDevice = GGlobal.MyGDevice.FiscalDevice.Adapter
      Dim fiscalDeviceParams As GDevice.GFiscalDeviceParams = GGlobal.MyGDevice.FiscalDevice.Params

      Dim iCompany As GData.GCompany = HelperModule.GetGCompany(login.CompanyId)
      Dim mainCurrencyIsoCode As String = GGlobal.MyGData.MainCurrency.CodeIso.Value
      ' The company contact is built from the login's company record.
      Dim m_companyContact As New Contact(iCompany.Name.Value, iCompany.Address1.Value, iCompany.Address2.Value, iCompany.Town.Value, iCompany.PostCode.Value, iCompany.Country.Value, iCompany.TaxID.Value)

      ' Configuration for installation: the device id and channel from the device parameters, this
      ' cash desk's label and code, and the main currency ISO code.
      Dim c As New FiscalDeviceConfiguration("", fiscalDeviceParams.DeviceId, DeviceType.TYPE_WITHOUT_SESAM_MAIN, GGCashDeskService.MyInstance.CashDesk.Label.Value, GGCashDeskService.MyInstance.CashDesk.Code.Value, fiscalDeviceParams.CommunicationChannel, mainCurrencyIsoCode, m_companyContact)

      Try
         ' An unsuccessful result and a thrown exception both return the install error. The
         ' exception text is appended on a new line when there is one.
         Dim initResult = m_fiscalDevice.Install(c)
         If initResult.MethodSuccessful = False Then
            Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ErrorInstallFiscalDevice)))
         End If
      Catch exp As Exception
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ErrorInstallFiscalDevice) & vbCrLf & exp.ToString))
      End Try
      ' Sets the device display language to the culture of the data layer's default language.
      m_fiscalDevice.SetDisplayLanguage(GGlobal.MyGData.GetCultureInfoFromLanguage(GGlobal.MyGData.DefaultLanguage))

      ' Only adapters that also implement IShift get a fiscal shift opened. It carries the
      ' cashier's name, the cashier's code and the shift's internal reference. A cashier that
      ' cannot be resolved skips this step.
      Dim m_localShift As SkiData.FiscalDevices.IShift = TryCast(m_fiscalDevice, SkiData.FiscalDevices.IShift)
      If m_localShift IsNot Nothing Then
         Dim iCashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
         If iCashier IsNot Nothing Then
            Dim fiscalCashier As New SkiData.FiscalDevices.Cashier(iCashier.Name.Value, iCashier.Code.Value, GGlobal.MyGSale.SCashState.InternalRef.ToString)
            m_localShift.OpenShift(fiscalCashier)
         End If
      End If

      GGCashDeskService.MyInstance.FiscalDevice = m_fiscalDevice

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' Changes the shift's accounting date. Nothing is changed when the date equals the current one,
   ''' and the call still returns success.
   ''' </summary>
   Public Overrides Function SetShiftAccountingDate(ByVal login As LoginView, ByVal shift As ShiftView, ByVal accountingDate As Date) As Skidata.Services.ValidationView
      If (Not GGlobal.MyGSale.SCashState.GetFileName = shift.Id) AndAlso Not GGlobal.MyGSale.GetSCashStateFromFile(shift.Id) Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      If accountingDate <> GGlobal.MyGSale.SCashState.AccountingDate.Value Then
         ' A fully closed shift is moved to the new date with ChangeAccountingDate, using the
         ' shift's keys, and is then reloaded from its file name so the shared state matches
         ' storage. An open shift just gets the new date in memory and is saved without creating a
         ' control record.
         If (GGlobal.MyGSale.SCashState.Status And GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE) = GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE Then
            If GGlobal.MyGSale.ChangeAccountingDate(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.AccountingDate, GGlobal.MyGSale.SCashState.UserCode, GGlobal.MyGSale.SCashState.CashDeskModelCode, GGlobal.MyGSale.SCashState.CashDeskCode, GGlobal.MyGSale.SCashState.PositionNumber, New GBasic.GBDate(accountingDate)) = False Then
               Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
            End If
            If GGlobal.MyGSale.GetSCashStateFromFile(GGlobal.MyGSale.SCashState.GetFileName) = False Then
               Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
            End If
         Else
            GGlobal.MyGSale.SCashState.AccountingDate.Value = accountingDate
            If UpdateSCashState(login, False) = False Then
               Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
            End If
         End If
         ' Refreshes the caller's view only when the date actually changed.
         GShiftService.UpdateShiftViewFromSCashState(login, shift, GGlobal.MyGSale.SCashState)
      End If

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' The public close always updates the signature. Only VerifyShiftSignature closes without one.
   ''' </summary>
   Public Overrides Function CloseShift(ByVal login As LoginView, ByVal shift As ShiftView, ByVal skipTransmission As Boolean) As Skidata.Services.ValidationView
      Return CloseShift_(login, shift, True, skipTransmission)
   End Function
   ''' <summary>
   ''' Stops the cash desk unless the shift is already closed, saves the state, and disconnects the
   ''' state. Depending on the login and cash desk settings, it then starts the transmission program
   ''' and ends the fiscal day.
   ''' </summary>
   Private Function CloseShift_(ByVal login As LoginView, ByVal shift As ShiftView, ByVal updateSignature As Boolean, Optional ByVal skipTransmission As Boolean = False) As Skidata.Services.ValidationView
      ' StopCashDesk is skipped when any CLOSED_COMPLETE bit is already set, so closing an already
      ' closed shift only repeats the save and the later steps.
      If (GGlobal.MyGSale.SCashState.Status And GSale.GDeclaration.ECashStateStatus.CLOSED_COMPLETE) = 0 AndAlso GGlobal.MyGSale.StopCashDesk(New GBasic.GBDate(shift.AccountingDate), updateSignature) = False Then
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.NotOKStopCashdesk) & HelperModule.GetExceptionString))
      End If

      ' Saves without creating a control record. A save failure returns before the state is
      ' disconnected.
      If Not UpdateSCashState(login, False) Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      GGlobal.MyGSale.DisconnectSCashState()

      ' Transmission starts only for non-cashier logins, when not skipped, when the cash desk
      ' sends shifts automatically, and when its authorisation includes the TRANSMISSION_NETWORK
      ' bit.
      If login.LoginMode <> LoginModeEnum.CASHIER _
         And Not skipTransmission _
         AndAlso GGCashDeskService.MyInstance.CashDesk.AutoSendShift _
         AndAlso ((GGCashDeskService.MyInstance.CashDesk.GetAuthorization() And GData.GDeclaration.ECashDeskAuthorization.TRANSMISSION_NETWORK) <> 0) Then
         ' Builds a command line that starts the GuiTransmission program from the application
         ' folder. The arguments are the login company, ShowError, and an automatic send over the
         ' network of this shift, named by its accounting date in reversed database format and its
         ' file name.
         Dim commande As String = GBasic.GGBasic.GetExePath() & "\" & "GuiTransmission" & " Company:" & login.CompanyId & " ShowError " & "Auto:#CASH,Send,Network," & GGlobal.MyGSale.SCashState.AccountingDate.DateFormatStringRevDB & "-" & GGlobal.MyGSale.SCashState.GetFileNameWithOutPath
         ' Drops the last four characters of the command, then starts it minimised without waiting
         ' for it to finish.
         Shell(commande.Remove(commande.Length - 4), AppWinStyle.MinimizedFocus, False, -1)
      End If

      ' The fiscal device's end-of-day runs only when a device was installed by InitFiscalDevice.
      If GGCashDeskService.MyInstance.FiscalDevice IsNot Nothing Then
         GGCashDeskService.MyInstance.FiscalDevice.EndOfDay()
      End If

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' Imposes no condition, so any shift may be closed.
   ''' </summary>
   Public Overrides Function ValidateCloseShift(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.ValidationView
      Return (New Skidata.Services.ValidationView(True))
   End Function

   #End Region

   #Region "Shift History, Adjustment, and Filters Settings"
   ''' <summary>
   ''' Returns eight filters in the order shown. Each filter's id is its LocalizationEnum member
   ''' name, and its label is the localized message.
   ''' </summary>
   Public Overrides Function GetShiftFilters(ByVal login As LoginView, ByVal shift As ShiftView) As FilterView()
      Dim filters As New System.Collections.Generic.List(Of FilterView)
      filters.Add(New FilterView(LocalizationEnum.AttributeFilter.ToString, FindMessage(LocalizationEnum.AttributeFilter), Me._imgAttributeFilter32))
      filters.Add(New FilterView(LocalizationEnum.B2BCustomerFilter.ToString, FindMessage(LocalizationEnum.B2BCustomerFilter), Me._imgB2BCustomerFilter32))
      filters.Add(New FilterView(LocalizationEnum.B2CCustomerFilter.ToString, FindMessage(LocalizationEnum.B2CCustomerFilter), Me._imgB2CCustomerFilter32))
      filters.Add(New FilterView(LocalizationEnum.OrderFilter.ToString, FindMessage(LocalizationEnum.OrderFilter), Me._imgOrderFilter32))
      filters.Add(New FilterView(LocalizationEnum.PaymentFilter.ToString, FindMessage(LocalizationEnum.PaymentFilter), Me._imgPaymentFilter32))
      filters.Add(New FilterView(LocalizationEnum.PermissionFilter.ToString, FindMessage(LocalizationEnum.PermissionFilter), Me._imgTicketFilter32))
      filters.Add(New FilterView(LocalizationEnum.TransactionFilter.ToString, FindMessage(LocalizationEnum.TransactionFilter), Me._imgTransactionFilter32))
      filters.Add(New FilterView(LocalizationEnum.StartValidityDateFilter.ToString, FindMessage(LocalizationEnum.StartValidityDateFilter), Me._imgStartValidityDateFilter32))
      Return (filters.ToArray)
   End Function

   ''' <summary>
   ''' Rebuilds a filter view from an id without an icon. The id must be a LocalizationEnum member
   ''' name such as those produced by GetShiftFilters, because Enum.Parse throws for any other name.
   ''' </summary>
   Public Overrides Function GetShiftFilter(ByVal login As LoginView, ByVal filterId As String) As FilterView
      If filterId.Length = 0 Then
         Return (Nothing)
      End If
      Return (New FilterView(filterId, FindMessage(System.Enum.Parse(GetType(LocalizationEnum), filterId))))
   End Function

   ''' <summary>
   ''' Returns the attribute types the history screen shows for the chosen filter. A Nothing filter
   ''' returns Nothing, while an unknown filter id returns an empty array. Lists here are filled
   ''' from values that actually occur in the current shift.
   ''' </summary>
   Public Overrides Function GetShiftFilterAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal filter As FilterView) As Skidata.Services.AttributeTypeView()
      If filter Is Nothing Then
         Return (Nothing)
      End If

      Dim m_attributeTypes As New System.Collections.Generic.List(Of Skidata.Services.AttributeTypeView)()
      Select Case filter.Id
         Case LocalizationEnum.TransactionFilter.ToString
            ' The transaction number starts enabled because its "indifferent" box defaults to
            ' False. The amount starts blocked because its box defaults to True and the amount is
            ' restricted to EMPTY. SetShiftFilterAttribute switches the restriction when a box
            ' changes.
            Dim indifferentTrNumber As New Skidata.Services.BooleanAttributeTypeView
            indifferentTrNumber.Id = "IndifferentTransactionNumber"
            indifferentTrNumber.StringRepresentation = FindMessage(LocalizationEnum.IndifferentNumber)
            indifferentTrNumber.DefaultValue = False
            m_attributeTypes.Add(indifferentTrNumber)

            Dim m_transactionNumber As New Skidata.Services.NumericAttributeTypeView
            m_transactionNumber.Id = "TransactionNumber"
            m_transactionNumber.StringRepresentation = FindMessage(LocalizationEnum.TransactionNumber)
            m_transactionNumber.NumericType = Skidata.Services.NumericAttributeTypeEnum.INTEGER
            m_attributeTypes.Add(m_transactionNumber)

            Dim indifferentTrAmount As New Skidata.Services.BooleanAttributeTypeView
            indifferentTrAmount.Id = "IndifferentTransactionAmount"
            indifferentTrAmount.StringRepresentation = FindMessage(LocalizationEnum.IndifferentAmount)
            indifferentTrAmount.DefaultValue = True
            m_attributeTypes.Add(indifferentTrAmount)

            Dim m_transactionAmount As New Skidata.Services.NumericAttributeTypeView
            m_transactionAmount.Id = "TransactionAmount"
            m_transactionAmount.StringRepresentation = FindMessage(LocalizationEnum.TransactionAmount)
            m_transactionAmount.NumericType = Skidata.Services.NumericAttributeTypeEnum.REAL
            m_transactionAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_attributeTypes.Add(m_transactionAmount)
         Case LocalizationEnum.B2BCustomerFilter.ToString
            Dim m_B2BName As New Skidata.Services.ListAttributeTypeView
            m_B2BName.Id = "B2BCustomer"
            m_B2BName.StringRepresentation = FindMessage(LocalizationEnum.B2BCustomerName)

            m_B2BName.ValueOutsideListAuthorized = False 'Start 4271. Prevent modify list value.

            'Start 2887. Filtering by B2BCustomer
            Dim iext_ContractCustomerList As New System.Collections.Generic.List(Of GData.GContractCustomer)
            ' If the shift's contract customers cannot be read, the attribute is still added, but
            ' without a list.
            If (GGlobal.MyGSale.SCashState.FindAllContractCustomer(iext_ContractCustomerList)) Then
               Dim iext_sortDictionnary As New System.Collections.Generic.Dictionary(Of String, Skidata.Services.ListItemView)
               For Each iContractCustomer As GData.GContractCustomer In iext_ContractCustomerList

                  Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(iContractCustomer.CompanyCode, iContractCustomer.Code), GGlobal.MyGData.GetLabel(iContractCustomer))
                  ' The key joins label and id. The same customer seen twice collapses to one
                  ' item, while two customers sharing a label stay separate.
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               ' A VB array declared with upper bound n holds n + 1 slots, so slot 0 is free for
               ' "None" and the values are copied from index 1. For example, three customers give
               ' an array of four: None, then the three customers.
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)

               ' Ajoute la valeur "None" if Start 5998
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone
               m_B2BName.List = iext_listItems
               ' A non-zero Length converts to True. The array always has at least the "None"
               ' slot, so an unset default becomes "None".
               If m_B2BName.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_B2BName.DefaultValue = iext_listItems(0)
               End If
               ' A length of 1 means only "None" is present, so the field is restricted to EMPTY.
               If iext_listItems.Length = 1 Then
                  m_B2BName.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_B2BName)

            Dim m_vouchers As New Skidata.Services.ListAttributeTypeView
            m_vouchers.Id = "Voucher"
            m_vouchers.StringRepresentation = FindMessage(LocalizationEnum.Voucher)
            Dim iext_vouchers As New System.Collections.Generic.List(Of GBasic.GBString)
            If GGlobal.MyGSale.FindVouchers(iext_vouchers) Then
               ' The SortedList orders vouchers by their label-and-id key, so they appear in key
               ' order after "None".
               Dim iext_sortDictionary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each voucher As GBasic.GBString In iext_vouchers
                  Dim itemView As New Skidata.Services.ListItemView(voucher.Value, voucher.Value)
                  iext_sortDictionary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionary.Count) As Skidata.Services.ListItemView
               iext_sortDictionary.Values.CopyTo(iext_listItems, 1)

               ' Ajoute la valeur "None" if Start 5998
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone
               m_vouchers.List = iext_listItems
               If m_vouchers.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_vouchers.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_vouchers.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_vouchers)
         Case LocalizationEnum.B2CCustomerFilter.ToString
            Dim m_B2CName As New Skidata.Services.ListAttributeTypeView
            m_B2CName.Id = "B2CCustomer"
            m_B2CName.StringRepresentation = FindMessage(LocalizationEnum.B2CCustomerName)

            Dim iext_clientCodeList As New System.Collections.Generic.List(Of GBasic.GBString)
            ' Client codes that do not resolve to a client are skipped. A fresh client object is
            ' created before the next lookup.
            If (GGlobal.MyGSale.SCashState.FindAllClientCodes(iext_clientCodeList)) Then
               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               Dim iClient As New GGCLient.GClient
               For Each clientCode As GBasic.GBString In iext_clientCodeList
                  If (GGlobal.MyGClient.FindClient(New GBasic.GBString(login.CompanyId), clientCode, iClient) = False) Then
                     iClient = Nothing
                     iClient = New GGCLient.GClient
                     Continue For
                  End If
                  If iClient IsNot Nothing Then
                     Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(iClient.CompanyCode, iClient.Code), GGlobal.MyGData.GetLabel(iClient))
                     iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
                  End If
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)
               ' Start 5998, Ajoute la valeur "None"
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone

               m_B2CName.List = iext_listItems
               If m_B2CName.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_B2CName.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_B2CName.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_B2CName)
         Case LocalizationEnum.OrderFilter.ToString
            Dim m_order As New Skidata.Services.ListAttributeTypeView
            m_order.Id = "Order"
            m_order.StringRepresentation = FindMessage(LocalizationEnum.OrderNumber)
            Dim iext_orderCodeList As New System.Collections.Generic.List(Of GBasic.GBString)
            If (GGlobal.MyGSale.SCashState.FindAllOrderCodes(iext_orderCodeList)) Then
               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each orderCode As GBasic.GBString In iext_orderCodeList
                  ' Order ids combine the login company with the order code, and the label is the
                  ' bare code.
                  Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(New GBasic.GBString(login.CompanyId), orderCode), orderCode.Value)
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)

               ' Start 5998, Ajoute la valeur "None"
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone
               m_order.List = iext_listItems
               If m_order.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_order.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_order.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_order)
         Case LocalizationEnum.AttributeFilter.ToString
            Dim m_attributeLabel As New Skidata.Services.ListAttributeTypeView
            m_attributeLabel.Id = "Attribute"
            m_attributeLabel.StringRepresentation = FindMessage(LocalizationEnum.AttributeLabel)

            Dim moreInfoList As New System.Collections.Generic.List(Of GData.GMoreInfo)
            If (GGlobal.MyGSale.FindSSaleMoreInfos(moreInfoList)) Then
               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each moreInfo As GData.GMoreInfo In moreInfoList
                  ' Attributes of type SDTICKET are left out of the attribute filter. The payment
                  ' attribute lists below do the same.
                  If moreInfo.MIType = GData.GDeclaration.EMoreInfoType.SDTICKET Then
                     Continue For
                  End If
                  Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(moreInfo.CompanyCode, moreInfo.Code), GGlobal.MyGData.GetLabel(moreInfo))
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)
               ' Start 5998, Ajoute la valeur "None"
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone

               m_attributeLabel.List = iext_listItems
               If m_attributeLabel.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_attributeLabel.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_attributeLabel.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_attributeLabel)
         Case LocalizationEnum.PaymentFilter.ToString
            'Start 5998 Ajoute la valeur "none".
            Dim m_paymentType As New Skidata.Services.ListAttributeTypeView
            m_paymentType.Id = "PaymentType"
            m_paymentType.StringRepresentation = FindMessage(LocalizationEnum.PaymentTypeLabel)
            m_paymentType.ValueOutsideListAuthorized = False
            Dim iext_paymentTypeList As New System.Collections.Generic.List(Of GData.GPaymentType)
            ' If the payment types cannot be read, the payment-type attribute has no list. The
            ' indifferent-amount and amount attributes are added either way.
            If (GGlobal.MyGSale.SCashState.FindAllPaymentTypes(iext_paymentTypeList)) Then
               Dim iext_sortDictionnary As New System.Collections.Generic.Dictionary(Of String, Skidata.Services.ListItemView)
               For Each paymentType As GData.GPaymentType In iext_paymentTypeList

                  Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(paymentType.CompanyCode, paymentType.Code), GGlobal.MyGData.GetLabel(paymentType))
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)

               ' Start 5998, Ajoute la valeur "None"
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone
               m_paymentType.List = iext_listItems
               If m_paymentType.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_paymentType.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_paymentType.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            m_attributeTypes.Add(m_paymentType)

            Dim indifferentPaymAmount As New Skidata.Services.BooleanAttributeTypeView
            indifferentPaymAmount.Id = "IndifferentPaymentAmount"
            indifferentPaymAmount.StringRepresentation = FindMessage(LocalizationEnum.IndifferentAmount)
            ' The payment amount starts restricted to EMPTY, in line with this box defaulting to
            ' True.
            indifferentPaymAmount.DefaultValue = True
            m_attributeTypes.Add(indifferentPaymAmount)

            Dim m_paymentAmount As New Skidata.Services.NumericAttributeTypeView
            m_paymentAmount.Id = "PaymentAmount"
            m_paymentAmount.StringRepresentation = FindMessage(LocalizationEnum.PaymentAmount)
            m_paymentAmount.NumericType = Skidata.Services.NumericAttributeTypeEnum.REAL
            m_paymentAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_attributeTypes.Add(m_paymentAmount)
         Case LocalizationEnum.PermissionFilter.ToString
            Dim m_permissionNumber As New Skidata.Services.ListAttributeTypeView
            m_permissionNumber.Id = "PermissionNumber"
            m_permissionNumber.StringRepresentation = FindMessage(LocalizationEnum.PermissionNumber)
            Dim iext_permissionList As New System.Collections.Generic.List(Of Integer)
            If (GGlobal.MyGSale.FindSPermissionNumbers(iext_permissionList)) Then
               ' Duplicates are dropped through List.Contains, which relies on ListItemView
               ' equality. This list has no "None" entry: the default is the first permission
               ' number found, and a single number restricts the field to EMPTY.
               Dim iext_sortDictionnary As New System.Collections.Generic.List(Of Skidata.Services.ListItemView)
               For Each permission As Integer In iext_permissionList
                  Dim itemView As New Skidata.Services.ListItemView(permission.ToString, permission.ToString)
                  If iext_sortDictionnary.Contains(itemView) = False Then
                     iext_sortDictionnary.Add(itemView)
                  End If
               Next
               If m_permissionNumber.DefaultValue Is Nothing AndAlso iext_sortDictionnary.Count Then
                  m_permissionNumber.DefaultValue = iext_sortDictionnary.Item(0)
               End If
               If iext_sortDictionnary.Count = 1 Then
                  m_permissionNumber.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
               m_permissionNumber.List = iext_sortDictionnary.ToArray
            End If
            m_attributeTypes.Add(m_permissionNumber)
         Case LocalizationEnum.StartValidityDateFilter.ToString
            Dim m_StartDateNumber As New Skidata.Services.ListAttributeTypeView
            m_StartDateNumber.Id = "StartValidityDate"
            m_StartDateNumber.StringRepresentation = FindMessage(LocalizationEnum.StartValidityDate)
            Dim iext_StartValidityDateList As New System.Collections.Generic.List(Of Date)
            If (GGlobal.MyGSale.FindSStartValidityDate(iext_StartValidityDateList)) Then

               Dim iext_sortDictionnary As New System.Collections.Generic.List(Of Skidata.Services.ListItemView)
               For Each StartDate As Date In iext_StartValidityDateList
                  ' Id and label are the current culture's short date text, so anything reading
                  ' the selected value must parse it in the same culture.
                  Dim itemView As New Skidata.Services.ListItemView(StartDate.ToString("d"), StartDate.ToString("d"))
                  If iext_sortDictionnary.Contains(itemView) = False Then
                     iext_sortDictionnary.Add(itemView)
                  End If
               Next
               If m_StartDateNumber.DefaultValue Is Nothing AndAlso iext_sortDictionnary.Count Then
                  m_StartDateNumber.DefaultValue = iext_sortDictionnary.Item(0)
               End If
               If iext_sortDictionnary.Count = 1 Then
                  m_StartDateNumber.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
               m_StartDateNumber.List = iext_sortDictionnary.ToArray
            End If
            m_attributeTypes.Add(m_StartDateNumber)
      End Select
      Return (m_attributeTypes.ToArray)
   End Function

   ''' <summary>
   ''' Called when the user changes one filter attribute. Returns the dependent attribute types to
   ''' refresh, or Nothing for attribute ids it does not handle. Outcomes are: "Attribute" gives its
   ''' value list, "B2BCustomer" gives the voucher list, "PaymentType" gives the payment attribute
   ''' list, and "PaymentAttribute" gives its value list.
   ''' </summary>
   Public Overrides Function SetShiftFilterAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal filter As FilterView, ByVal attribute As Skidata.Services.AttributeView) As Skidata.Services.AttributeTypeView()
      Dim isInvalidated As Boolean = False
      Select Case attribute.AttributeTypeId
         Case "IndifferentTransactionNumber"
            Dim m_transactionNumber As New Skidata.Services.NumericAttributeTypeView
            m_transactionNumber.Id = "TransactionNumber"
            m_transactionNumber.StringRepresentation = FindMessage(LocalizationEnum.TransactionNumber)
            m_transactionNumber.NumericType = Skidata.Services.NumericAttributeTypeEnum.INTEGER
            ' A checked "indifferent" box blocks the number with EMPTY. An unchecked box lifts
            ' every restriction.
            If CType(attribute.Value, System.Boolean) Then
               m_transactionNumber.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            Else
               m_transactionNumber.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.NORESTRICTIONS
            End If
            Return (New Skidata.Services.AttributeTypeView() {m_transactionNumber})
         Case "IndifferentTransactionAmount"
            Dim m_transactionAmount As New Skidata.Services.NumericAttributeTypeView
            m_transactionAmount.Id = "TransactionAmount"
            m_transactionAmount.StringRepresentation = FindMessage(LocalizationEnum.TransactionAmount)
            m_transactionAmount.NumericType = Skidata.Services.NumericAttributeTypeEnum.REAL
            If CType(attribute.Value, System.Boolean) Then
               m_transactionAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            Else
               m_transactionAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.NORESTRICTIONS
            End If
            Return (New Skidata.Services.AttributeTypeView() {m_transactionAmount})
         Case "Attribute"
            ' The selected item's id is a company-and-code id, or "None". "None" skips loading,
            ' which leads to the single-item list further down.
            Dim attributeId As String = CType(CType(attribute.Value, Skidata.Services.ListItemView).Id, String)
            Dim iext_iCompanyCodeLabelCollection As New GBasic.GCompanyCodeLabelCollection
            Dim loadResult As System.Boolean = False
            If Not attributeId.CompareTo("None") = 0 Then
               ' Only the code part of the id is used to load the values recorded for that
               ' attribute in the shift.
               loadResult = GGlobal.MyGSale.FindSSaleMoreInfoValues(GBasic.GGBasic.GetCodeFromId(attributeId), iext_iCompanyCodeLabelCollection)
            End If
            If (loadResult) Then
               Dim m_attributeValue As New Skidata.Services.ListAttributeTypeView
               m_attributeValue.Id = "AttributeValue"
               m_attributeValue.StringRepresentation = FindMessage(LocalizationEnum.AttributeValue)
               m_attributeValue.ValueOutsideListAuthorized = False
               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each iCompanyCodeLabel As GBasic.GCompanyCodeLabel In iext_iCompanyCodeLabelCollection
                  Dim itemView As New Skidata.Services.ListItemView(iCompanyCodeLabel.Code, iCompanyCodeLabel.Label)
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)

               ' Ajoute la valeur "None" if Start 5998
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone

               m_attributeValue.List = iext_listItems
               If m_attributeValue.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_attributeValue.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_attributeValue.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
               Return (New Skidata.Services.AttributeTypeView() {m_attributeValue})
            End If

            ' Reached for "None" or when no values load. The value field is then restricted to
            ' EMPTY, with "None" as its only item and its default.
            Dim m_attributeValue_NotInList As New Skidata.Services.ListAttributeTypeView
            m_attributeValue_NotInList.Id = "AttributeValue"
            m_attributeValue_NotInList.StringRepresentation = FindMessage(LocalizationEnum.AttributeValue)
            m_attributeValue_NotInList.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_attributeValue_NotInList.ValueOutsideListAuthorized = False
            Dim iext_listItems_NotInList As New List(Of Skidata.Services.ListItemView)
            Dim itemView_NotInList As New Skidata.Services.ListItemView("None", String.Empty)
            iext_listItems_NotInList.Add(itemView_NotInList)
            If m_attributeValue_NotInList.DefaultValue Is Nothing AndAlso iext_listItems_NotInList.Count Then
               m_attributeValue_NotInList.DefaultValue = iext_listItems_NotInList(0)
            End If
            m_attributeValue_NotInList.List = iext_listItems_NotInList.ToArray
            Return (New Skidata.Services.AttributeTypeView() {m_attributeValue_NotInList})

         Case "B2BCustomer"
            ' Despite the variable name, this holds the selected B2B customer id, or "None".
            Dim voucher As String = CType(CType(attribute.Value, Skidata.Services.ListItemView).Id, String)
            Dim vouchers As New System.Collections.Generic.List(Of GBasic.GBString)
            Dim loadResult As System.Boolean = False
            ' "None" loads the vouchers of the whole shift. A customer loads only that customer's
            ' vouchers, looked up by the code part of its id.
            If (voucher.CompareTo("None") = 0) Then
               loadResult = GGlobal.MyGSale.FindVouchers(vouchers)
            Else
               loadResult = GGlobal.MyGSale.FindVouchers(GBasic.GGBasic.GetCodeFromId(voucher), vouchers)
            End If
            If (loadResult) Then
               Dim voucherAttributeType As New Skidata.Services.ListAttributeTypeView
               voucherAttributeType.Id = "Voucher"
               voucherAttributeType.StringRepresentation = FindMessage(LocalizationEnum.Voucher)
               voucherAttributeType.ValueOutsideListAuthorized = False
               Dim sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each vrc As GBasic.GBString In vouchers
                  Dim itemVoc As New Skidata.Services.ListItemView(vrc.Value, vrc.Value)
                  sortDictionnary(itemVoc.StringRepresentation & itemVoc.Id) = itemVoc
               Next
               Dim listItems(sortDictionnary.Count) As Skidata.Services.ListItemView
               sortDictionnary.Values.CopyTo(listItems, 1)

               ' Start 5998, Ajoute la valeur "None"
               Dim item_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               listItems(0) = item_valNone

               voucherAttributeType.List = listItems
               If voucherAttributeType.DefaultValue Is Nothing AndAlso listItems.Length Then
                  voucherAttributeType.DefaultValue = listItems(0)
               End If
               If listItems.Length = 1 Then
                  voucherAttributeType.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
               Return (New Skidata.Services.AttributeTypeView() {voucherAttributeType})
            End If

            ' When vouchers cannot be loaded, the voucher field offers only "None" and is
            ' restricted to EMPTY.
            Dim m_voucher_NotInList As New Skidata.Services.ListAttributeTypeView
            m_voucher_NotInList.Id = "Voucher"
            m_voucher_NotInList.StringRepresentation = FindMessage(LocalizationEnum.Voucher)
            m_voucher_NotInList.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_voucher_NotInList.ValueOutsideListAuthorized = False
            Dim iext_listItems_NotInList As New List(Of Skidata.Services.ListItemView)
            Dim itemView_NotInList As New Skidata.Services.ListItemView("None", String.Empty)
            iext_listItems_NotInList.Add(itemView_NotInList)
            If m_voucher_NotInList.DefaultValue Is Nothing AndAlso iext_listItems_NotInList.Count Then
               m_voucher_NotInList.DefaultValue = iext_listItems_NotInList(0)
            End If
            m_voucher_NotInList.List = iext_listItems_NotInList.ToArray

            Return (New Skidata.Services.AttributeTypeView() {m_voucher_NotInList})

         Case "PaymentType"
            Dim paymentType As String = CType(CType(attribute.Value, Skidata.Services.ListItemView).Id, String)
            Dim internalIterator As New GData.GMoreInfo
            Dim linkFlag As Boolean
            Dim linkPosition As Short
            ' Three outcomes follow. A known payment type with linked attributes gives a list of
            ' those attributes. A known payment type without links restricts both attribute and
            ' value to "None". An unknown id, such as "None", lists every payment attribute found
            ' in the shift.
            Dim iPayment As GData.GPaymentType = HelperModule.GetGPaymentType(paymentType)
            If iPayment IsNot Nothing Then
               ' FindFirst and FindNext walk the linked attributes with internalIterator, linkFlag
               ' and linkPosition as cursor state, so these variables must be passed back
               ' unchanged on each step. The Boolean reports whether another link was found and
               ' also drives the loop.
               isInvalidated = iPayment.FindFirstLinkMoreInfo(internalIterator, linkFlag, linkPosition)
               If isInvalidated Then
                  Dim m_attributeLabel_forPayment As New Skidata.Services.ListAttributeTypeView
                  m_attributeLabel_forPayment.Id = "PaymentAttribute"
                  m_attributeLabel_forPayment.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeLabel)
                  m_attributeLabel_forPayment.ValueOutsideListAuthorized = False
                  Dim sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
                  While isInvalidated
                     If internalIterator.MIType <> GData.GDeclaration.EMoreInfoType.SDTICKET Then
                        Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(internalIterator.CompanyCode, internalIterator.Code), GGlobal.MyGData.GetLabel(internalIterator))
                        sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
                     End If
                     isInvalidated = iPayment.FindNextLinkMoreInfo(internalIterator, linkFlag, linkPosition)
                  End While
                  Dim listItems(sortDictionnary.Count) As Skidata.Services.ListItemView
                  sortDictionnary.Values.CopyTo(listItems, 1)

                  ' Start 5998, Ajoute la valeur "None"
                  Dim item_valNone As New Skidata.Services.ListItemView("None", String.Empty)
                  listItems(0) = item_valNone
                  m_attributeLabel_forPayment.List = listItems

                  If m_attributeLabel_forPayment.DefaultValue Is Nothing AndAlso listItems.Length Then
                     m_attributeLabel_forPayment.DefaultValue = listItems(0)
                  End If
                  If listItems.Length = 1 Then
                     m_attributeLabel_forPayment.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
                  End If
                  Return (New Skidata.Services.AttributeTypeView() {m_attributeLabel_forPayment})
               End If
               'Start 5998 if not Link Attribute with Attribute Value none
               Dim m_attributeLabel_noLinkAttribute As New Skidata.Services.ListAttributeTypeView
               m_attributeLabel_noLinkAttribute.Id = "PaymentAttribute"
               m_attributeLabel_noLinkAttribute.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeLabel)
               m_attributeLabel_noLinkAttribute.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               m_attributeLabel_noLinkAttribute.ValueOutsideListAuthorized = False
               Dim iitem_noAttribute As New List(Of Skidata.Services.ListItemView)
               Dim iitemView As New Skidata.Services.ListItemView("None", String.Empty)
               iitem_noAttribute.Add(iitemView)
               If m_attributeLabel_noLinkAttribute.DefaultValue Is Nothing AndAlso iitem_noAttribute.Count Then
                  m_attributeLabel_noLinkAttribute.DefaultValue = iitem_noAttribute(0)
               End If
               m_attributeLabel_noLinkAttribute.List = iitem_noAttribute.ToArray

               Dim m_attributeValue_noLinkAttribute As New Skidata.Services.ListAttributeTypeView
               m_attributeValue_noLinkAttribute.Id = "PaymentAttributeValue"
               m_attributeValue_noLinkAttribute.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeValue)
               m_attributeValue_noLinkAttribute.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               m_attributeValue_noLinkAttribute.ValueOutsideListAuthorized = False
               Dim iext_listItems_noLinkAttribute As New List(Of Skidata.Services.ListItemView)
               iext_listItems_noLinkAttribute.Add(iitemView)
               If m_attributeValue_noLinkAttribute.DefaultValue Is Nothing AndAlso iext_listItems_noLinkAttribute.Count Then
                  m_attributeValue_noLinkAttribute.DefaultValue = iext_listItems_noLinkAttribute(0)
               End If
               m_attributeValue_noLinkAttribute.List = iext_listItems_noLinkAttribute.ToArray

               ' Returns two types so the screen resets both the attribute and its value to
               ' "None".
               Return (New Skidata.Services.AttributeTypeView() {m_attributeLabel_noLinkAttribute, m_attributeValue_noLinkAttribute})
            End If

            Dim m_attributeLabel_NotPaymentType As New Skidata.Services.ListAttributeTypeView
            m_attributeLabel_NotPaymentType.Id = "PaymentAttribute"
            m_attributeLabel_NotPaymentType.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeLabel)
            m_attributeLabel_NotPaymentType.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_attributeLabel_NotPaymentType.ValueOutsideListAuthorized = False

            'Start 5998. Ajoute la value None if not Payment Type
            Dim m_attributeLabel_Empty As New Skidata.Services.ListAttributeTypeView
            m_attributeLabel_Empty.Id = "PaymentAttribute"
            m_attributeLabel_Empty.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeLabel)
            Dim moreInfoList As New System.Collections.Generic.List(Of GData.GMoreInfo)
            If (GGlobal.MyGSale.FindSPaymentMoreInfos(moreInfoList)) Then

               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each moreInfo As GData.GMoreInfo In moreInfoList
                  If moreInfo.MIType = GData.GDeclaration.EMoreInfoType.SDTICKET Then
                     Continue For
                  End If
                  Dim itemView As New Skidata.Services.ListItemView(GBasic.GGBasic.FormatId(moreInfo.CompanyCode, moreInfo.Code), GGlobal.MyGData.GetLabel(moreInfo))
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)

               ' Ajoute la valeur "None" if Start 5998
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone
               m_attributeLabel_Empty.List = iext_listItems
               If m_attributeLabel_NotPaymentType.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_attributeLabel_Empty.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_attributeLabel_Empty.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
            End If
            Return (New Skidata.Services.AttributeTypeView() {m_attributeLabel_Empty})

         Case "IndifferentPaymentAmount"
            Dim m_paymentAmount As New Skidata.Services.NumericAttributeTypeView
            m_paymentAmount.Id = "PaymentAmount"
            m_paymentAmount.StringRepresentation = FindMessage(LocalizationEnum.PaymentAmount)
            m_paymentAmount.NumericType = Skidata.Services.NumericAttributeTypeEnum.REAL
            If CType(attribute.Value, System.Boolean) Then
               m_paymentAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            Else
               m_paymentAmount.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.NORESTRICTIONS
            End If
            Return (New Skidata.Services.AttributeTypeView() {m_paymentAmount})
         Case "PaymentAttribute"
            Dim paymAttributeId As String = CType(CType(attribute.Value, Skidata.Services.ListItemView).Id, String)
            Dim iext_iCompanyCodeLabelCollection As New GBasic.GCompanyCodeLabelCollection
            Dim loadResult As System.Boolean = False
            ' Same pattern as "Attribute", but it reads payment attribute values and fills the
            ' "PaymentAttributeValue" field.
            If Not paymAttributeId.CompareTo("None") = 0 Then
               loadResult = GGlobal.MyGSale.FindSPaymentMoreInfoValues(GBasic.GGBasic.GetCodeFromId(paymAttributeId), iext_iCompanyCodeLabelCollection)
            End If
            If (loadResult) Then
               Dim m_attributeValue As New Skidata.Services.ListAttributeTypeView
               m_attributeValue.Id = "PaymentAttributeValue"
               m_attributeValue.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeValue)
               m_attributeValue.ValueOutsideListAuthorized = False
               Dim iext_sortDictionnary As New System.Collections.Generic.SortedList(Of String, Skidata.Services.ListItemView)
               For Each iCompanyCodeLabel As GBasic.GCompanyCodeLabel In iext_iCompanyCodeLabelCollection
                  Dim itemView As New Skidata.Services.ListItemView(iCompanyCodeLabel.Code, iCompanyCodeLabel.Label)
                  iext_sortDictionnary(itemView.StringRepresentation & itemView.Id) = itemView
               Next
               Dim iext_listItems(iext_sortDictionnary.Count) As Skidata.Services.ListItemView
               iext_sortDictionnary.Values.CopyTo(iext_listItems, 1)
               ' Ajoute la valeur "None" if Start 5998
               Dim iitem_valNone As New Skidata.Services.ListItemView("None", String.Empty)
               iext_listItems(0) = iitem_valNone

               m_attributeValue.List = iext_listItems
               If m_attributeValue.DefaultValue Is Nothing AndAlso iext_listItems.Length Then
                  m_attributeValue.DefaultValue = iext_listItems(0)
               End If
               If iext_listItems.Length = 1 Then
                  m_attributeValue.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
               End If
               Return (New Skidata.Services.AttributeTypeView() {m_attributeValue})
            End If

            Dim m_attributeValue_noPaymAttribute As New Skidata.Services.ListAttributeTypeView
            m_attributeValue_noPaymAttribute.Id = "PaymentAttributeValue"
            m_attributeValue_noPaymAttribute.StringRepresentation = FindMessage(LocalizationEnum.PaymentAttributeValue)
            m_attributeValue_noPaymAttribute.AttributeValueRestrictions = Skidata.Services.AttributeValueRestrictionsEnum.EMPTY
            m_attributeValue_noPaymAttribute.ValueOutsideListAuthorized = False
            Dim iext_listItems_noPaymAttribute As New List(Of Skidata.Services.ListItemView)
            Dim iext_itemView_noPaymAttribute As New Skidata.Services.ListItemView("None", String.Empty)
            iext_listItems_noPaymAttribute.Add(iext_itemView_noPaymAttribute)
            If m_attributeValue_noPaymAttribute.DefaultValue Is Nothing AndAlso iext_listItems_noPaymAttribute.Count Then
               m_attributeValue_noPaymAttribute.DefaultValue = iext_listItems_noPaymAttribute(0)
            End If

            m_attributeValue_noPaymAttribute.List = iext_listItems_noPaymAttribute.ToArray
            Return (New Skidata.Services.AttributeTypeView() {m_attributeValue_noPaymAttribute})

         Case Else
            Return (Nothing)
      End Select
   End Function

   ''' <summary>
   ''' The filter and login are not consulted: the attribute values alone drive the query that fills
   ''' objectTable. Both a Nothing shift and a failed query return 0, the same as an empty result.
   ''' </summary>
   Public Overrides Function GetShiftHistory(ByVal login As LoginView, ByVal shift As ShiftView, ByVal filter As FilterView, ByVal attributes() As Skidata.Services.AttributeView, ByVal objectTable As System.Data.DataTable) As Integer
      If shift Is Nothing Then
         Return (0)
      End If

      Dim iNewCount As Integer
      If GGlobal.MyGSale.SCashState.GetShiftHistory(attributes, objectTable, iNewCount) = False Then
         Return (0)
      End If

      Return (iNewCount)
   End Function
   ''' <summary>
   ''' Returns -1 when the count cannot be read. Otherwise it returns the count less one. For
   ''' example, a count of 5 gives 4.
   ''' </summary>
   Public Overrides Function GetFinishedTransactionCount(ByVal login As LoginView, ByVal shift As ShiftView) As Integer
      Dim iCount As Integer
      If GGlobal.MyGSale.SCashState.FindTransactionsCount(iCount) = False Then
         Return (-1)
      End If

      'Ne pas compter la transaction en cours.
      Return (iCount - 1)
   End Function

   ''' <summary>
   ''' Checks, in order: the current transaction must be empty; the target transaction must exist;
   ''' and, outside cashier mode, no product in the target may already be a cancellation and each
   ''' main product must be cancellable by permission number. The first failure is returned.
   ''' </summary>
   Public Overrides Function ValidateCancelTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal transactionToCancel As TransactionView) As Skidata.Services.ValidationView
      Dim lastOperation As New GSale.GSOperation
      If GGlobal.MyGSale.FindLastOperation(lastOperation) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      ' The last operation being a transaction header means the current transaction has no lines
      ' yet. Any other type refuses the cancellation.
      If lastOperation.OperationType <> GSale.GDeclaration.EOperation.MTRANSACT Then
         Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ErrCannotCancelCurrentTransactionNotEmpty)))
      End If

      Dim transactionOperation As New GSale.GSOperation
      ' The target's id is converted to an integer transaction code. The header operation found
      ' for it supplies the code used to list its operations.
      If GGlobal.MyGSale.FindSOperationTransaction(CType(transactionToCancel.Id, Integer), transactionOperation) = False Then
         Return (New Skidata.Services.ValidationView(False, HelperModule.GetExceptionString))
      End If

      If login.LoginMode = LoginModeEnum.CASHIER Then 'Borné le 01.12.2009
         Return (New Skidata.Services.ValidationView(True))
      End If

      Dim operations As New System.Collections.Generic.List(Of GSale.GSOperation)
      If GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(transactionOperation.TransactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.ALL, operations) Then

         For Each operation As GSale.GSOperation In operations

            ' Headers, prices, payments and refunds (change) are not products and are not checked.
            If operation.OperationType = GSale.GDeclaration.EOperation.MTRANSACT OrElse operation.OperationType = GSale.GDeclaration.EOperation.PRICE OrElse operation.OperationType = GSale.GDeclaration.EOperation.PAYMENT OrElse operation.OperationType = GSale.GDeclaration.EOperation.Refund Then
               Continue For
            End If

            Dim productOperation As ProductOperationView = HelperModule.GetProductOperationViewFrom(login, operation)
            ' Ends the operation search before leaving the loop early. The same happens at the
            ' other early exit below.
            If productOperation.Type = ProductOperationTypeEnum.CANCELLATION Then
               GGlobal.MyGSale.EndFindSOperationFromTransaction()
               Return (New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ErrCannotCancelTransactionWithCanceledProducts)))
            End If

            ' Only main products are validated. Sub-operations that name a main product are
            ' covered through it.
            If String.IsNullOrEmpty(productOperation.MainProductOperationId) Then
               Dim validationResult = GTransactionService.MyInstance.ValidateCancelProductOperationForTransaction(login, shift, transaction, productOperation, ProductCancellationModeEnum.PERMISSION_NUMBER, True)
               If (validationResult IsNot Nothing AndAlso validationResult.Value = False) Then
                  GGlobal.MyGSale.EndFindSOperationFromTransaction()
                  ' Prefixes the refusal with the general "cannot cancel" text and appends the
                  ' name of the product operation that blocked it.
                  validationResult.Message = validationResult.Message.Insert(0, String.Concat(FindMessage(LocalizationEnum.ErrorCannotCancelCurrentTransaction), vbCrLf))
                  validationResult.Message &= vbCrLf & FindMessage(LocalizationEnum.ProductOperation) & " " & productOperation.StringRepresentation & "."
                  Return validationResult
               End If
            End If
         Next
      End If

      Return (New Skidata.Services.ValidationView(True))
   End Function

   ''' <summary>
   ''' Cancels a transaction and returns the resulting product operations, or Nothing when the
   ''' cancellation fails, produces no operations, or the following operation cannot be found.
   ''' </summary>
   Public Overrides Function CancelTransaction(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal transactionToCancel As TransactionView, ByVal mode As TransactionCancellationModeEnum) As ProductOperationView()
      Dim options As GSale.GDeclaration.CancelTransactionOptionsEnum = 0
      ' The flags build up by mode. Both NOPRINT modes add PRINT_NOPRINT_TICKET, non-cashier
      ' logins add NO_COMMIT_TRANSACTION, and both WITHPERMISSION modes add ENTER_PERMISSION. For
      ' example, NOPRINT_WITHPERMISSION in sale mode sets all three.
      If mode = TransactionCancellationModeEnum.NOPRINT_WITHOPERATION Or mode = TransactionCancellationModeEnum.NOPRINT_WITHPERMISSION Then
         options = options Or GSale.GDeclaration.CancelTransactionOptionsEnum.PRINT_NOPRINT_TICKET
      End If
      If login.LoginMode <> LoginModeEnum.CASHIER Then
         options = options Or GSale.GDeclaration.CancelTransactionOptionsEnum.NO_COMMIT_TRANSACTION
      End If
      If mode = TransactionCancellationModeEnum.PRINT_WITHPERMISSION Or mode = TransactionCancellationModeEnum.NOPRINT_WITHPERMISSION Then
         options = options Or GSale.GDeclaration.CancelTransactionOptionsEnum.ENTER_PERMISSION
      End If

      Dim operations() As GSale.GSOperation = Nothing
      If GGlobal.MyGSale.CancelTransaction(CType(transactionToCancel.Id, Integer), options, operations) = False Then
         Return (Nothing)
      End If
      If operations Is Nothing OrElse operations.Length = 0 Then
         Return (Nothing)
      End If

      ' For non-cashier logins, each cancelling operation gets an error record with the
      ' STValCancel status, the device's text for that status, the current time and FROM_OPERATION
      ' as source. The flag reporting an existing error is not read.
      If login.LoginMode <> LoginModeEnum.CASHIER Then
         For Each operation As GSale.GSOperation In operations
            Dim error_ As New GSale.GSError
            error_.ErrorCode = GDevice.GDeclaration.ERequestStatus.STValCancel
            error_.Label.Value = GGlobal.MyGDevice.GetStatus(GDevice.GDeclaration.ERequestStatus.STValCancel)
            error_.ErrorInternalRef = 0
            error_.ErrorDate.Value = Now
            error_.Source = GSale.GSError.SErrorSource.FROM_OPERATION
            Dim exist As Boolean = False
            operation.AddNewSError(error_, exist)
         Next
      End If

      Dim transactionOperation As New GSale.GSOperation
      ' The operation found next supplies the transaction code that FinishCancellation uses to
      ' complete the cancellation.
      If GGlobal.MyGSale.FindNextOperation(transactionOperation) = False Then
         Return (Nothing)
      End If

      Return (GTransactionService.FinishCancellation(login, transactionOperation.TransactionCode, operations))
   End Function

   ''' <summary>
   ''' Lists accounting dates from the folder layout &lt;GPath&gt;\DB\&lt;company id&gt;. A
   ''' subfolder counts when it holds at least one .mdb file directly inside and its name parses to
   ''' a non-null date. The result is Nothing when the company folder is missing or has no
   ''' subfolders, and an empty array when no subfolder qualifies.
   ''' </summary>
   Public Overrides Function GetAccountingDates(ByVal login As LoginView) As Date()
      Dim companyDBPath As String = System.IO.Path.Combine(System.IO.Path.Combine(GGlobal.MyGBasic.GPath, "DB"), login.CompanyId)
      Dim accountingDates() As String = Nothing

      If System.IO.Directory.Exists(companyDBPath) Then
         accountingDates = System.IO.Directory.GetDirectories(companyDBPath)
      End If

      If (accountingDates IsNot Nothing AndAlso accountingDates.Length > 0) Then
         Dim accountingDateCollection As New System.Collections.Generic.List(Of Date)
         For Each subFolder As String In accountingDates
            Dim files As String() = System.IO.Directory.GetFiles(subFolder, "*.mdb", IO.SearchOption.TopDirectoryOnly)
            If files.Length > 0 Then
               ' The folder's own name, the text after the last separator, is parsed in the
               ' reversed database date format.
               Dim accountingDate As New GBasic.GBDate(GBasic.GBDate.ParseStringRevDB(subFolder.Substring(subFolder.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)))
               If accountingDate.DateIsNull() = False Then
                  accountingDateCollection.Add(accountingDate.Value)
               End If
            End If
         Next

         ' Dates are in the order GetDirectories returned the folders.
         Return (accountingDateCollection.ToArray())
      End If
      Return (Nothing)

   End Function

   ''' <summary>
   ''' Returns a view for each cash state that FindAllSCashStateWithDate finds for the login company
   ''' on that date. A null date returns Nothing. The find result is ignored, so a failed search
   ''' gives an empty array.
   ''' </summary>
   Public Overrides Function GetClosedShifts(ByVal login As LoginView, ByVal accountingDate As Date) As ShiftView()
      Dim accountingbDate As New GBasic.GBDate(accountingDate)
      If (accountingbDate.DateIsNull() = False) Then
         Dim resultCollection As New System.Collections.Generic.List(Of ShiftView)
         Dim iSCashStateCollection As New System.Collections.Generic.List(Of GSale.GSCashState)
         Dim companyID As New GBasic.GBString(login.CompanyId)
         GGlobal.MyGSale.FindAllSCashStateWithDate(companyID, accountingbDate, iSCashStateCollection)
         For Each iSCashState As GSale.GSCashState In iSCashStateCollection
            resultCollection.Add(GetShiftViewFromSCashState(login, iSCashState))
         Next
         Return (resultCollection.ToArray())
      End If
      Return (Nothing)
   End Function




   ''' <summary>
   ''' Limits choice to the configured start and end dates. The default is the shift's date, or
   ''' today when there is no shift, clamped into that range. For example, a shift dated before
   ''' StartDate defaults to StartDate.
   ''' </summary>
   Public Overrides Function GetAccountingDateFilter(ByVal login As LoginView, ByVal shift As ShiftView) As Skidata.Services.DateAttributeTypeView
      Dim accountingDateFilter As New Skidata.Services.DateAttributeTypeView
      accountingDateFilter.MinValue = GGlobal.MyGData.GDConfig.StartDate.Value
      accountingDateFilter.MaxValue = GGlobal.MyGData.GDConfig.EndDate.Value
      accountingDateFilter.DateType = Skidata.Services.DateAttributeTypeEnum.SHORT_DATE

      Dim defaultAccountingDate As Date = Date.Today
      If shift IsNot Nothing Then defaultAccountingDate = shift.AccountingDate
      If defaultAccountingDate < accountingDateFilter.MinValue Then
         defaultAccountingDate = accountingDateFilter.MinValue
      ElseIf defaultAccountingDate > accountingDateFilter.MaxValue Then
         defaultAccountingDate = accountingDateFilter.MaxValue
      End If
      accountingDateFilter.DefaultValue = defaultAccountingDate

      Return accountingDateFilter
   End Function
   #End Region

   #Region " Transaction management "

   ''' <summary>
   ''' Central save for the shared state. The state is saved with or without a signature update.
   ''' Outside cashier mode the control record is saved too, and added first when
   ''' withSCashStateControlCreation is True. Every failure path rolls back the persistence this
   ''' method began, and persistence begun by a caller is left for that caller to end.
   ''' </summary>
   Friend Function UpdateSCashState(ByVal login As LoginView, ByVal withSCashStateControlCreation As Boolean, Optional ByVal updateSignature As Boolean = False) As Boolean
      ' True only when no outer persistence is open. In that case this method begins the
      ' persistence and is responsible for ending it.
      Dim commitTransaction As Boolean = (GGCashDeskService.MyInstance.BeginPersistenceWasCalled = False)
      If commitTransaction Then
         If GGCashDeskService.MyInstance.BeginPersistence() = False Then
            GGCashDeskService.MyInstance.EndPersistence(False)
            Return (False)
         End If
      End If
      If GGlobal.MyGSale.SCashState.Update(False, updateSignature) = False Then
         If commitTransaction = True Then GGCashDeskService.MyInstance.EndPersistence(False)
         Return (False)
      End If

      If login.LoginMode <> LoginModeEnum.CASHIER Then
         If _sCashStateControl Is Nothing Then
            _sCashStateControl = New GGGUISale.GSCashStateControl
            ' A missing control object is created empty. When no new record is being created and
            ' the shift belongs to this cash desk, the existing record is loaded by internal
            ' reference, and a failed load aborts. Shifts of other desks keep the empty object.
            If Not withSCashStateControlCreation AndAlso GGlobal.MyGSale.SCashState.CompanyCode.Value = GGCashDeskService.MyInstance.CashDesk.CompanyCode.Value AndAlso GGlobal.MyGSale.SCashState.CashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value AndAlso GGGUISale.GSCashStateControl.FindSCashStateControlFromInternalRef(GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.InternalRef, _sCashStateControl) = False Then
               If commitTransaction Then GGCashDeskService.MyInstance.EndPersistence(False)
               Return (False)
            End If
         End If

         ' When creation is requested, AddNew must succeed before Update runs, so a new record is
         ' added and then updated. Without creation, only Update runs.
         If (withSCashStateControlCreation AndAlso _sCashStateControl.AddNew(False) = False) OrElse _sCashStateControl.Update(False) = False Then
            If commitTransaction Then GGCashDeskService.MyInstance.EndPersistence(False)
            Return (False)
         End If
      End If

      If commitTransaction Then
         ' A failed commit is followed by a rollback call before returning False.
         If GGCashDeskService.MyInstance.EndPersistence(True) = False Then
            GGCashDeskService.MyInstance.EndPersistence(False)
            Return (False)
         End If
      End If
      Return (True)
   End Function

   ''' <summary>
   ''' Outside cashier mode with a control record, the record's stored turnover is returned.
   ''' Otherwise the turnover is calculated in the main currency, and the second-currency amount and
   ''' the sign flag are discarded. The Double result is converted to Decimal.
   ''' </summary>
   Public Overrides Function GetShiftTurnoverInMainCurrency(ByVal login As LoginView, ByVal shift As ShiftView) As Decimal
      If login.LoginMode <> LoginModeEnum.CASHIER AndAlso _sCashStateControl IsNot Nothing Then
         Return (CType(_sCashStateControl.TurnOver.Value, Decimal))
      End If
      Dim amount As Double
      Dim secondAmount As Double
      Dim isNegative As Boolean
      GGlobal.MyGSale.CalculateTurnOver(GGlobal.MyGData.MainCurrency, GGlobal.MyGData.SecondCurrency, amount, secondAmount, isNegative)

      Return (CType(amount, Decimal))
   End Function

   ''' <summary>
   ''' The turnover display flag is False when the login has no current preference.
   ''' </summary>
   Public Overrides Function GetShiftPreference(ByVal login As LoginView, ByVal shift As ShiftView) As ShiftPreferenceView
      Dim turnoverDisplay As Boolean = False
      Dim preference As PreferenceView = HelperModule.GetCurrentPreference(login)
      If preference IsNot Nothing Then turnoverDisplay = preference.TurnoverDisplay
      Return New ShiftPreferenceView(turnoverDisplay)
   End Function
   #End Region

End Class
