' Links cash-desk transactions with stored orders and order payments, and is reached only through
' a singleton that is created on first use. UpdateOrderFromShift moves the sale operations of a
' transaction into an order's lines and then deletes the transaction. UpdateShiftFromOrder and
' UpdateShiftFromOrderPayment work the other way, loading order lines or an order payment into the
' current transaction through CopyOrderToSale and CopyOrderPaymentToSale. Each of these three
' updates first checks its inputs and read rights. It then does its writes between a cash-desk
' persistence session, opened only when the shared service has not already opened one, and a
' client database transaction, and ends both with the same success flag. The GetOrder family
' builds views whose status text is chosen from the parent code of the id, and the private
' routines copy fields one by one between sale operations and order lines, along with their extra
' info records.
Imports GBasic
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace OrderFeature

''' <summary>
''' Replaces the base order service with logic backed by the client order tables; the constructor is
''' private, so callers reach the class only through MyInstance.
''' </summary>
Public Class GOrderService
    Inherits OrderService

''' <summary>
''' Message keys. FindMessage passes a member's integer value, starting at 0 in declaration order,
''' so inserting or reordering members changes which text each key finds.
''' </summary>
Private Enum LocalizationEnum
    ErrorLogin
    ErrorOrder
    ErrorTransaction
    EditOrderListIsEmpty
    ErrorMediumNotFound
    ErrorOrderPayment
    ErrorStatusToCloseOrderPayment
    ErrorContingentOverRun
    StringRepresentationPendingOrder
    StringRepresentationProducedOrder
    StringRepresentationPendingOrderPayment
    StringRepresentationProducedOrderPayment
    StringRepresentationPendingQuote
    StringRepresentationProducedQuote
    ErrorB2BOrderEntry
End Enum

''' <summary>
''' Domain number sent to the message lookup together with every LocalizationEnum key.
''' </summary>
Const _cLocalizationDomain As Integer = 28

''' <summary>
''' Backing field for MyInstance; it stays Nothing until the property is first read.
''' </summary>
Private Shared _myInstance As GOrderService

    ''' <summary>
    ''' Looks up a localized text from the fixed domain and the key's ordinal; the failure messages
    ''' and status texts below are built with it.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

    ''' <summary>
    ''' Private, so MyInstance is the only way an instance is created.
    ''' </summary>
    Private Sub New()
        ' no implementation, singleton object
    End Sub


    ''' <summary>
    ''' Creates the instance on the first read and returns that same object on every later read.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GOrderService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GOrderService()
            End If
            Return _myInstance
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds an existing order's lines from the sale operations of the given transaction and
    ''' sets the order total to their sum. It then rechecks read rights on the reloaded order,
    ''' deletes the transaction and creates a new one for the shift. It returns Nothing when the
    ''' operation the search stops on has no order code, a failure view on any check or write error,
    ''' and success otherwise.
    ''' </summary>
    Public Overloads Overrides Function UpdateOrderFromShift(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal order As OrderView) As ValidationView
        Dim gOrder As GGCLient.GOrder
        ' Guards run in a fixed order (transaction, login, order), so when several inputs are
        ' missing the caller sees the transaction error.
        If transaction Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))
        If login Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))
        If order Is Nothing OrElse String.IsNullOrEmpty(order.Id) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))
        ' Loads the local order record; Nothing means the id does not resolve to a stored order.
        gOrder = GetGOrder(order.Id)
        If gOrder Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))

        ' The CRM order manager calls below need the services-level login, not the cash-desk one.
        Dim mainCustomerLogin As Skidata.Services.LoginView = login.GetServicesLogin()
        Dim nOrder As Skidata.Services.BaseView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetFullView(mainCustomerLogin, order.Id)
        ' The full view must be a CRM order view; a missing view or any other view type is
        ' reported as an order error.
        If nOrder Is Nothing OrElse Not TypeOf nOrder Is Skidata.CRMServices.OrderView Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))
        Dim validation As ValidationView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetOrderRight(mainCustomerLogin, nOrder, Skidata.CRMServices.OrderFunctionEnum.Read)
        ' A Nothing rights result counts as allowed; only an explicit False stops here, and its
        ' message is passed on.
        If validation IsNot Nothing AndAlso Not validation.Value Then Return New ValidationView(False, validation.Message)

        ' Starts True and is cleared only when this method's own BeginPersistence reports failure;
        ' the early-exit path passes it to MyGSale.EndTransaction.
        Dim cashDeskServicesBeginPersistenceWasDone As Boolean = True
        ' Snapshot of whether an outer caller already opened persistence. When it did, this method
        ' neither begins nor ends persistence itself.
        Dim beginPersistenceWasCalled As Boolean = GGCashDeskService.MyInstance.BeginPersistenceWasCalled
        If beginPersistenceWasCalled = False Then
            validation = TransactionServiceManager.MyInstance.BeginPersistence(login, shift, transaction)
            If validation IsNot Nothing AndAlso Not validation.Value Then
                cashDeskServicesBeginPersistenceWasDone = False
            End If

        End If
        ' Result of opening the client transaction; the early-exit path below ends the client
        ' transaction with this flag.
        Dim beginCommitDone As Boolean = MyGClient.BeginTransaction
        Dim transactionId As Integer
        ' The sale operation search is keyed by an integer transaction code, so the transaction id
        ' must parse as one, for example "42".
        If Integer.TryParse(transaction.Id, transactionId) = False Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))

        Dim sOperation As New GSale.GSOperation
        ' Places a cursor on the first operation of the transaction; the loop then moves forward
        ' until it reaches a sale operation or runs out, so when found is True sOperation is the
        ' first sale line.
        Dim found As Boolean = MyGSale.SCashState.FindFirstSOperationFromTransaction(transactionId, False, sOperation)
        Do While found = True And Not MyGSale.IsSaleOperation(sOperation.OperationType)
            found = MyGSale.SCashState.FindNextSOperationFromTransaction(sOperation)
        Loop
        ' With no order code on that operation there is nothing to write back, so the search is
        ' closed, both sessions are ended and Nothing is returned instead of a validation view.
        If String.IsNullOrEmpty(sOperation.OrderCode.Value) Then
            MyGSale.SCashState.EndFindSOperationFromTransaction()
            If beginPersistenceWasCalled = False Then
                MyGSale.EndTransaction(cashDeskServicesBeginPersistenceWasDone)
            End If
            MyGClient.EndTransaction(beginCommitDone)
            Return Nothing
        End If
        With gOrder

            ' All existing lines of the order are deleted first so the loop can rebuild them. If
            ' the delete fails, ok stays False and no line is inserted, but the cursor is still
            ' walked to the end.
            Dim ok As Boolean = .DeleteAllSOOrder()
            ' InternalRef of the most recent main line written. Child lines must be relinked to it
            ' because every new line gets a freshly generated InternalRef.
            Dim fatherInternalRef As Double = 0
            Dim amount As Double = 0
            Dim insertNum As Short = 0
            ' Walks every remaining operation of the transaction, starting from the first sale
            ' line found above.
            Do While found = True
                Dim sooOrder As GGCLient.GSOOrder
                ' Only sale operations are copied, and only while every earlier insert succeeded;
                ' once ok turns False the rest are skipped.
                If MyGSale.IsSaleOperation(sOperation.OperationType) And ok = True Then
                    sooOrder = New GGCLient.GSOOrder
                    ' The field copy also carries over the source InternalRef and MainInternalRef,
                    ' but the next lines replace both, along with the work table and order code.
                    CopySOperationToSOOrder(sOperation, sooOrder)
                    sooOrder.WorkTable = gOrder.WorkTable
                    ' A new InternalRef is generated, so parent links from the sale operations no
                    ' longer match and are remapped just below.
                    sooOrder.InternalRef = MyGBasic.InternalRef()
                    sooOrder.Order_Code = GGBasic.GetCodeFromId(order.Id)
                    ' Example: operations A (main 0), B (child of A), C (main 0), D (child of C)
                    ' become lines A' and C' as main lines, with B' pointing to A' and D' pointing
                    ' to C'.
                    If sOperation.MainInternalRef = 0 Then
                        sooOrder.MainInternalRef = 0
                    Else
                        sooOrder.MainInternalRef = fatherInternalRef
                    End If

                    If sooOrder.MainInternalRef = 0 Then
                        fatherInternalRef = sooOrder.InternalRef
                    End If
                    ' The running sum includes each attempted line, but it is stored only when
                    ' every insert succeeded, so a partial sum from a failed pass is never
                    ' written.
                    amount = amount + sOperation.Amount.Value
                    ' Lines are numbered 1, 2, 3 in cursor order; the Short counter limits this to
                    ' 32767 lines.
                    insertNum += 1
                    sooOrder.InsertNum = insertNum
                    ok = sooOrder.AddNew()
                    If ok Then
                        ' Extra info records of the sale operation are copied under the new line
                        ' with the commit flag False, and only after the line itself was added.
                        ok = CopyMoreInfoSaleToOrder(sOperation, sooOrder, False)
                    End If
                End If
                found = MyGSale.SCashState.FindNextSOperationFromTransaction(sOperation)
            Loop
            ' Closes the operation search opened above before the order is updated.
            MyGSale.EndFindSOperationFromTransaction()
            If ok Then
                ' The order total becomes the sum of the copied sale amounts, for example 10.00
                ' and 5.50 give 15.50.
                .TotalAmount.Value = amount
                ok = .Update()
            End If
            'new ManageOrder
            Dim repResult As ValidationView = Nothing
            Dim nOrderView As Skidata.Services.BaseView = Nothing
            If ok Then
                ' The order is reloaded through the CRM manager after the update, and object read
                ' rights are checked on a short view built from its id, code and text.
                nOrderView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetFullView(mainCustomerLogin, order.Id)
                If nOrderView Is Nothing OrElse Not TypeOf nOrderView Is Skidata.CRMServices.OrderView Then
                    repResult = New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))
                Else
                    'risposta valida
                    Dim orderShort As New ShortView(nOrderView.Id, GGBasic.GetCodeFromId(nOrderView.Id).Value, nOrderView.StringRepresentation)
                    'verify obj right 
                    repResult = Skidata.CRMServices.OrderServiceManager.MyInstance.GetObjectRight(mainCustomerLogin, orderShort, ObjectFunctionEnum.Read)

                End If
                ' A Nothing rights answer counts as success; an explicit refusal makes ok False,
                ' so the transaction is not deleted.
                ok = repResult Is Nothing OrElse repResult.Value
                'fine ManageOrder
            End If
            'then delete transaction
            If ok Then
                ' The source transaction is deleted only when every earlier step succeeded; the
                ' third argument is True only when no outer persistence session is open.
                ok = MyGSale.DeleteTransaction(transactionId, Nothing, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
            End If

            ' Persistence, when opened here, and the client transaction are both ended with the
            ' final ok flag.
            If beginPersistenceWasCalled = False Then
                TransactionServiceManager.MyInstance.EndPersistence(ok)
            End If
            MyGClient.EndTransaction(ok)


            'ricrea transazione (doveva essere stata cancellata)
            TransactionServiceManager.MyInstance.CreateTransaction(login, shift)

            ' By this point a new transaction has already been created for the shift whatever the
            ' outcome; a rights refusal is returned with its own message, ahead of the generic
            ' exception text.
            If repResult IsNot Nothing AndAlso repResult.Value = False Then Return repResult

            If ok = False Then Return New ValidationView(False, GetExceptionString)

        End With
        ' Reached only when ok stayed True and no rights refusal occurred.
        Return New ValidationView(True)
    End Function

    ''' <summary>
    ''' Loads an order's lines into the current transaction. In capture mode the lines become plain
    ''' sale operations. In other modes they become product operations, a credit payment for the
    ''' total is added, and the order moves from the Order work table to Production with each line
    ''' marked as fully printed.
    ''' </summary>
    Public Overloads Overrides Function UpdateShiftFromOrder(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal order As OrderView) As ValidationView
        If transaction Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))
        If login Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))
        If order Is Nothing OrElse String.IsNullOrEmpty(order.Id) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))
        '/*** B2B order entry is not managed here ***/
        If String.IsNullOrEmpty(order.B2BCustomerId) = False Then
            ' Orders tied to a B2B customer whose contract has order entry enabled are refused
            ' here. If that contract customer cannot be found, the check is skipped and processing
            ' goes on.
            Dim contractCustomer As New GData.GContractCustomer
            If contractCustomer.Find(GGBasic.GetCompanyCodeFromId(order.B2BCustomerId), GGBasic.GetCodeFromId(order.B2BCustomerId)) Then
                If contractCustomer.OrderEntry.Value Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorB2BOrderEntry))
                End If
            End If
        End If
        Dim gOrder As GGCLient.GOrder
        gOrder = GetGOrder(order.Id)
        If gOrder Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))

        Dim mainCustomerLogin As Skidata.Services.LoginView = login.GetServicesLogin()
        Dim nOrder As Skidata.Services.BaseView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetFullView(mainCustomerLogin, order.Id)
        If nOrder Is Nothing OrElse Not TypeOf nOrder Is Skidata.CRMServices.OrderView Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrder))

        Dim nOrderView As Skidata.CRMServices.OrderView = CType(nOrder, Skidata.CRMServices.OrderView)
        ' These flags record only what this method itself opened, so the exit labels close nothing
        ' that an outer caller owns.
        Dim cashDeskServicesBeginPersistenceWasDone As Boolean = False
        Dim beginCommitDone As Boolean = False
        ' A Nothing rights answer counts as allowed; an explicit refusal returns its message
        ' before any session is opened.
        Dim repResult As ValidationView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetOrderRight(mainCustomerLogin, nOrderView, Skidata.CRMServices.OrderFunctionEnum.Read)
        If repResult IsNot Nothing AndAlso Not repResult.Value Then Return New ValidationView(False, repResult.Message)


        Dim orderOperations() As GGCLient.GSOOrder
        ' Capture mode copies the stored lines as they are. Persistence is opened before the lines
        ' are read and the client transaction after.
        If GetTransactionOrderMode(transaction) = OrderModeEnum.Capture Then
            If GGCashDeskService.MyInstance.BeginPersistenceWasCalled = False Then
                Dim csBeginPersistenceResult As ValidationView = TransactionServiceManager.MyInstance.BeginPersistence(login, shift, transaction)
                If csBeginPersistenceResult IsNot Nothing AndAlso Not csBeginPersistenceResult.Value Then Return csBeginPersistenceResult
                cashDeskServicesBeginPersistenceWasDone = True
            End If

            orderOperations = gOrder.GetSOOrders()
            ' A failed BeginTransaction jumps to FALSE_CONDITION, which ends persistence if this
            ' method opened it and returns the exception string.
            If MyGClient.BeginTransaction() = False Then GoTo FALSE_CONDITION
            beginCommitDone = True

            ' printMode False makes CopyOrderToSale insert sale operations and their extra info
            ' directly.
            Dim copyResult As ValidationView = CopyOrderToSale(login, shift, transaction, False, order.Id, nOrderView.B2CCustomerId, gOrder, orderOperations)
            If copyResult IsNot Nothing AndAlso Not copyResult.Value Then
                ' On a copy failure, whatever this method opened is ended with False and the
                ' copy's own result is returned, keeping its message.
                If cashDeskServicesBeginPersistenceWasDone = True Then TransactionServiceManager.MyInstance.EndPersistence(False)
                If beginCommitDone = True Then MyGClient.EndTransaction(False)
                Return copyResult
            End If
        Else
            ' Modes other than capture book a credit payment, so the configured order credit
            ' payment type must be valid before anything is opened.
            If MyGClient.CConfig.ValidateOrderCreditPaymentType() = False Then Return New ValidationView(False, GetExceptionString)
            Dim myOrderOperations() As GGCLient.GSOOrder
            ' Lines still in the Order work table are used as they are; otherwise the order is
            ' first prepared for reedition and its reedition lines are used.
            If gOrder.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.Order Then
                myOrderOperations = gOrder.GetSOOrders()
            Else
                If gOrder.PrepareOrderForReedition(True) = False Then Return New ValidationView(False, FindMessage(LocalizationEnum.EditOrderListIsEmpty))
                myOrderOperations = gOrder.GetSOOrdersForReedition()
            End If

            ' An empty line set is an error in both branches and is reported before persistence is
            ' opened.
            If myOrderOperations.Length = 0 Then Return New ValidationView(False, FindMessage(LocalizationEnum.EditOrderListIsEmpty))

            If GGCashDeskService.MyInstance.BeginPersistenceWasCalled = False Then
                Dim csBeginPersistenceResult As ValidationView = TransactionServiceManager.MyInstance.BeginPersistence(login, shift, transaction)
                If csBeginPersistenceResult IsNot Nothing AndAlso Not csBeginPersistenceResult.Value Then Return csBeginPersistenceResult
                cashDeskServicesBeginPersistenceWasDone = True
            End If

            If MyGClient.BeginTransaction() = False Then GoTo FALSE_CONDITION
            beginCommitDone = True

            ' printMode True makes the lines go through the transaction service as product
            ' operations, and the total is booked as a payment.
            Dim copyResult As ValidationView = CopyOrderToSale(login, shift, transaction, True, order.Id, nOrderView.B2CCustomerId, gOrder, myOrderOperations)
            If copyResult IsNot Nothing AndAlso Not copyResult.Value Then
                If cashDeskServicesBeginPersistenceWasDone = True Then TransactionServiceManager.MyInstance.EndPersistence(False)
                If beginCommitDone = True Then MyGClient.EndTransaction(False)
                Return copyResult
            End If

            ' After a successful copy, an order still in the Order work table is transferred to
            ' Production, and the in-memory lines are set to match, so the updates below carry the
            ' Production work table.
            If gOrder.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.Order Then
                If gOrder.Transfer(GGCLient.GDeclaration.EOrderWorkTable.Production) = False Then GoTo FALSE_CONDITION
                For Each orderOperation In myOrderOperations
                    orderOperation.WorkTable = GGCLient.GDeclaration.EOrderWorkTable.Production
                Next
            End If
            For Each orderOperation In myOrderOperations
                ' Each line is marked as fully printed by setting its printed count to its
                ' quantity, for example a line of quantity 3 gets RealNumberOfPrinted 3; the first
                ' failed update jumps to FALSE_CONDITION.
                orderOperation.RealNumberOfPrinted = orderOperation.Quantity
                If orderOperation.Update() = False Then GoTo FALSE_CONDITION
            Next
        End If
REMOVE_ORDER:
        ' Success path: ends persistence and the client transaction with True, but only those this
        ' method opened.
        If cashDeskServicesBeginPersistenceWasDone = True Then TransactionServiceManager.MyInstance.EndPersistence(True)
        If beginCommitDone = True Then MyGClient.EndTransaction(True)
        Return New ValidationView(True)
' Target of every GoTo in this method; closes whatever this method opened with False and returns
' the exception string.
FALSE_CONDITION:
        If cashDeskServicesBeginPersistenceWasDone = True Then TransactionServiceManager.MyInstance.EndPersistence(False)
        If beginCommitDone = True Then MyGClient.EndTransaction(False)
        Return New ValidationView(False, GetExceptionString)
    End Function

    ''' <summary>
    ''' Books a pending order payment into the current transaction as two payment operations through
    ''' CopyOrderPaymentToSale, then transfers the payment order to the Production work table.
    ''' </summary>
    Public Overrides Function UpdateShiftFromOrderPayment(ByVal login As Skidata.CashDeskServices.LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal orderPayment As OrderPaymentView) As ValidationView
        If transaction Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorTransaction))
        If login Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorLogin))
        ' Guards run in the order transaction, login, payment; a missing id is reported as an
        ' order payment error.
        If orderPayment Is Nothing OrElse String.IsNullOrEmpty(orderPayment.Id) Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrderPayment))
        Dim _GPaymentOrder As GGCLient.GPaymentOrder = GetGPaymentOrder(orderPayment.Id)
        If _GPaymentOrder Is Nothing Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrderPayment))

        Dim mainCustomerLogin As Skidata.Services.LoginView = login.GetServicesLogin()
        Dim nOrderPayment As Skidata.Services.BaseView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetFullView(mainCustomerLogin, orderPayment.Id)
        ' The full view must be a CRM order payment view; anything else is reported as an order
        ' payment error.
        If nOrderPayment Is Nothing OrElse Not TypeOf nOrderPayment Is Skidata.CRMServices.OrderPaymentView Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOrderPayment))

        Dim nOrderPaymentView As Skidata.CRMServices.OrderPaymentView = CType(nOrderPayment, Skidata.CRMServices.OrderPaymentView)
        Dim validation As ValidationView = Skidata.CRMServices.OrderServiceManager.MyInstance.GetOrderPaymentRight(mainCustomerLogin, nOrderPaymentView, Skidata.CRMServices.OrderPaymentFunctionEnum.Read)
        If validation IsNot Nothing AndAlso Not validation.Value Then Return New ValidationView(False, validation.Message)

        ' Only pending payments can be closed here; a payment in any other status is refused with
        ' a localized message.
        If nOrderPaymentView.Status <> Skidata.CRMServices.OrderStatusEnum.Pending Then Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorStatusToCloseOrderPayment))

        ' The reversal entry uses the configured order credit payment type, so it must be valid
        ' before anything is opened.
        If MyGClient.CConfig.ValidateOrderCreditPaymentType() = False Then Return New ValidationView(False, GetExceptionString)
        ' Here beginCommitDone means persistence can be used. It is True when an outer session
        ' exists; otherwise it is the result of this method's own BeginPersistence, with a Nothing
        ' result counted as success.
        Dim beginCommitDone As Boolean = True
        ' True means an outer caller already opened persistence, so this method must neither begin
        ' nor end it.
        Dim cashDeskServicesBeginPersistenceWasDone As Boolean = GGCashDeskService.MyInstance.BeginPersistenceWasCalled
        If cashDeskServicesBeginPersistenceWasDone = False Then
            Dim csBeginPersistenceResult As ValidationView = TransactionServiceManager.MyInstance.BeginPersistence(login, shift, transaction)
            beginCommitDone = csBeginPersistenceResult Is Nothing OrElse csBeginPersistenceResult.Value
        End If
        ' The client transaction is opened whether or not persistence began, and it is ended below
        ' in every case.
        Dim beginCommitWasCalled As Boolean = MyGClient.BeginTransaction
        Dim copyResult As ValidationView = New ValidationView(False, GetExceptionString)
        ' The copy runs only when both persistence and the client transaction began; otherwise
        ' copyResult stays a failed result.
        If beginCommitDone Then
            If beginCommitWasCalled = True Then
                copyResult = CopyOrderPaymentToSale(login, shift, transaction, orderPayment.Id, nOrderPaymentView.B2CCustomerId, _GPaymentOrder)
            End If
        End If
        ' Stays True when the copy failed, so the exception-string return below fires only when
        ' Transfer fails after a successful copy.
        Dim removeOrderPayment As Boolean = True
        If copyResult Is Nothing OrElse copyResult.Value = True Then
            ' The transfer runs while the client transaction is still open, and only after a
            ' successful or Nothing copy result.
            removeOrderPayment = _GPaymentOrder.Transfer(GGCLient.GDeclaration.EPaymentOrderWorkTable.Production, False)
        End If

        If cashDeskServicesBeginPersistenceWasDone = False Then
            ' Both sessions end with the copy's success alone; the Transfer result does not change
            ' the flag passed here.
            TransactionServiceManager.MyInstance.EndPersistence(copyResult Is Nothing OrElse (copyResult IsNot Nothing AndAlso copyResult.Value))
        End If
        MyGClient.EndTransaction(copyResult Is Nothing OrElse (copyResult IsNot Nothing AndAlso copyResult.Value))
        ' A failed Transfer is reported before a failed copy; both checks come after the sessions
        ' have been ended.
        If removeOrderPayment = False Then Return New ValidationView(False, GetExceptionString)

        If copyResult IsNot Nothing AndAlso copyResult.Value = False Then Return copyResult

        Return New ValidationView(True)
    End Function

#Region " GetModel per orders"

    ''' <summary>
    ''' Builds an order view from the local order record: the company id from its company and client
    ''' codes, the main company id from its contract customer, and a status text chosen from the
    ''' id's parent code and whether the order is a quote.
    ''' </summary>
    Public Overrides Function GetOrder(ByVal login As Skidata.CashDeskServices.LoginView, ByVal orderId As String) As OrderView
        If String.IsNullOrEmpty(orderId) Then Return Nothing
        Dim _GOrder As GGCLient.GOrder = GetGOrder(orderId)
        If _GOrder Is Nothing Then Return Nothing
        ' FormatId combines a company code and a code into the id form used by the views.
        Dim companyId As String = GGBasic.FormatId(_GOrder.CompanyCode, _GOrder.Client_Code)
        Dim mainCompanyId As String = GGBasic.FormatId(_GOrder.ContractCustomer_CompanyCode, _GOrder.ContractCustomer_Code)
        Dim coOrderStatus As String = Nothing
        ' The parent code is compared with the StatusEnum names, so a parent code of "Pending" or
        ' "Produced" picks the matching text; any other parent code leaves the status Nothing.
        If _GOrder.IsQuote.Value = True Then
            Select Case GGBasic.GetParentCodeFromId(orderId).Value
                Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingQuote)
                Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedQuote)
            End Select
        Else
            Select Case GGBasic.GetParentCodeFromId(orderId).Value
                Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingOrder)
                Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedOrder)
            End Select
        End If

        Return New OrderView(orderId, coOrderStatus, companyId, mainCompanyId)
    End Function

    ''' <summary>
    ''' Uses the same status choice as GetOrder but returns a short view carrying the order's code
    ''' as well.
    ''' </summary>
    Public Overrides Function GetOrderShortView(ByVal login As Skidata.CashDeskServices.LoginView, ByVal orderId As String) As ShortView
        If String.IsNullOrEmpty(orderId) Then Return Nothing

        Dim _GOrder As GGCLient.GOrder = GetGOrder(orderId)
        If _GOrder Is Nothing Then Return Nothing
        Dim coOrderStatus As String = Nothing
        If _GOrder.IsQuote.Value = True Then
            Select Case GGBasic.GetParentCodeFromId(orderId).Value
                Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingQuote)
                Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedQuote)
            End Select
        Else
            Select Case GGBasic.GetParentCodeFromId(orderId).Value
                Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingOrder)
                Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                    coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedOrder)
            End Select
        End If
        ' The short view holds the requested id, the stored order code and the status text, which
        ' may be Nothing.
        Return New ShortView(orderId, _GOrder.Code.Value, coOrderStatus)

    End Function

    ''' <summary>
    ''' Builds an order payment view the same way as GetOrder. Payments have no quote form, so only
    ''' the pending and produced payment texts apply, matched against the order status names.
    ''' </summary>
    Public Overrides Function GetOrderPayment(ByVal login As Skidata.CashDeskServices.LoginView, ByVal orderPaymentId As String) As OrderPaymentView
        If String.IsNullOrEmpty(orderPaymentId) Then Return Nothing
        Dim _GPaymentOrder As GGCLient.GPaymentOrder = GetGPaymentOrder(orderPaymentId)
        If _GPaymentOrder Is Nothing Then Return Nothing
        Dim companyId As String = GGBasic.FormatId(_GPaymentOrder.CompanyCode, _GPaymentOrder.Client_Code)
        Dim mainCompanyId As String = GGBasic.FormatId(_GPaymentOrder.ContractCustomer_CompanyCode, _GPaymentOrder.ContractCustomer_Code)
        Dim coOrderStatus As String = Nothing
        Select Case GGBasic.GetParentCodeFromId(orderPaymentId).Value
            Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingOrderPayment)
            Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedOrderPayment)
        End Select

        Return New OrderPaymentView(orderPaymentId, coOrderStatus, companyId, mainCompanyId)
    End Function

    ''' <summary>
    ''' Short view for an order payment, with the same status choice as GetOrderPayment.
    ''' </summary>
    Public Overrides Function GetOrderPaymentShortView(ByVal login As Skidata.CashDeskServices.LoginView, ByVal orderPaymentId As String) As ShortView
        If String.IsNullOrEmpty(orderPaymentId) Then Return Nothing
        Dim _GPaymentOrder As GGCLient.GPaymentOrder = GetGPaymentOrder(orderPaymentId)
        If _GPaymentOrder Is Nothing Then Return Nothing
        Dim coOrderStatus As String = Nothing
        Select Case GGBasic.GetParentCodeFromId(orderPaymentId).Value
            Case GGCLient.GMOrder.StatusEnum.Pending.ToString()
                coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationPendingOrderPayment)
            Case GGCLient.GMOrder.StatusEnum.Produced.ToString()
                coOrderStatus = FindMessage(LocalizationEnum.StringRepresentationProducedOrderPayment)
        End Select
        Return New ShortView(orderPaymentId, _GPaymentOrder.Code.Value, coOrderStatus)
    End Function

    ''' <summary>
    ''' Returns a plain True or False view without a message; a missing id or an order that cannot
    ''' be found counts as not a quote.
    ''' </summary>
    Public Overrides Function IsQuote(ByVal login As Skidata.CashDeskServices.LoginView, ByVal order As OrderView) As ValidationView
        If order Is Nothing OrElse String.IsNullOrEmpty(order.Id) Then Return New ValidationView(False)
        Dim _GOrder As GGCLient.GOrder = GetGOrder(order.Id)
        If _GOrder Is Nothing OrElse _GOrder.IsQuote.Value = False Then Return New ValidationView(False)
        Return New ValidationView(True)
    End Function

#End Region

#Region " Routine"

    ''' <summary>
    ''' Fills a sale operation from an order line for CopyOrderToSale. The line amount fills both
    ''' Amount and CurrencyAmount, with the main currency as currency, and the amount label is
    ''' formatted in the main currency. The real printed and duplicate counts, payment and caution
    ''' links, difference and transaction code are reset, and the date is set to now. InternalRef
    ''' and MainInternalRef are copied, but the caller overwrites both.
    ''' </summary>
    Private Sub CopySOOrderToSOperation(ByRef SOOrder As GGCLient.GSOOrder, ByRef SOperation As GSale.GSOperation)
        SOperation.Amount.Value = SOOrder.Amount.Value
        SOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(SOOrder.Amount.Value)
        'Manca l'assegnazione del Bank
        SOperation.CashDeskCode.Value = SOOrder.CashDeskCode.Value
        SOperation.CashDeskModelCode.Value = SOOrder.CashDeskModelCode.Value
        SOperation.CautionInternalRef = 0
        SOperation.ClientCode.Value = SOOrder.Client_Code.Value
        SOperation.ClientCompanyCode.Value = SOOrder.ClientCompanyCode.Value
        SOperation.CompanyCode.Value = SOOrder.CompanyCode.Value
        SOperation.CurrencyAmount.Value = SOOrder.Amount.Value
        SOperation.CurrencyCode.Value = SOOrder.MainCurrencyCode.Value
        SOperation.CurrencyTicketPrice.Value = SOOrder.TicketPrice.Value
        SOperation.Deposit.Value = SOOrder.Deposit.Value
        SOperation.Difference.Value = 0
        SOperation.EndValidityDate.Value = SOOrder.EndValidityDate.Value
        SOperation.ExternalRef.Value = SOOrder.ExternalRef.Value
        SOperation.InternalRef = SOOrder.InternalRef
        SOperation.Label.Value = SOOrder.TicketLabel.Value
        SOperation.LinkQuantity = SOOrder.LinkQuantity
        SOperation.MainCurrencyCode.Value = SOOrder.MainCurrencyCode.Value
        SOperation.MainInternalRef = SOOrder.MainInternalRef
        SOperation.NumberOfDuplicate = -2
        SOperation.NumberOfPrinted = -2
        SOperation.NumberOfUnit = SOOrder.NumberOfUnit
        SOperation.NumControlTicket = SOOrder.NumControlTicket
        SOperation.NumFirstTicket = SOOrder.NumFirstTicket
        SOperation.OperationDate.Value = Date.Now
        SOperation.OperationType = GSale.GDeclaration.EOperation.Sale
        SOperation.OrderCode.Value = SOOrder.Order_Code.Value
        SOperation.OrderCompanyCode.Value = SOOrder.OrderCompanyCode.Value
        SOperation.PaymentInternalRef = 0
        SOperation.PaymentTypeCode.Value = String.Empty
        SOperation.PriceGroupCode.Value = SOOrder.PriceGroupCode.Value
        SOperation.Quantity = SOOrder.Quantity
        SOperation.RealNumberOfDuplicate = 0
        SOperation.RealNumberOfPrinted = 0
        SOperation.SCashState_InternalRef.Value = SOOrder.SCashState_InternalRef.Value
        SOperation.StartValidityDate.Value = SOOrder.StartValidityDate.Value
        SOperation.TaxRate.Value = SOOrder.TaxRate.Value
        SOperation.TicketCode.Value = SOOrder.TicketCode.Value
        SOperation.TicketCompanyCode.Value = SOOrder.TicketCompanyCode.Value
        SOperation.TicketLabel.Value = SOOrder.TicketLabel.Value
        SOperation.TicketMinUnit = SOOrder.TicketMinUnit
        SOperation.TicketPrice.Value = SOOrder.TicketPrice.Value
        SOperation.TransactionCode = 0
        SOperation.Usage = SOOrder.TicketUsage
        SOperation.UserCode.Value = SOOrder.UserCode.Value
        SOperation.Voucher.Value = String.Empty

        'ContractCustomerCode
        Dim _cli As New GGCLient.GClient
        ' The contract customer code comes from the client record. It is cleared first, so a
        ' failed FindClient leaves it empty instead of holding a stale value.
        _cli.ContractCustomer_Code.Value = String.Empty
        MyGClient.FindClient(SOOrder.CompanyCode, SOOrder.Client_Code, _cli)
        SOperation.ContractCustomerCode.Value = _cli.ContractCustomer_Code.Value


    End Sub

    ''' <summary>
    ''' Copies each extra info record of an order line onto the sale operation as a sale extra info
    ''' with quantity 1, a fresh InternalRef and the operation's cash state. After the first failed
    ''' add, later records are skipped while the cursor still advances. The result is False if any
    ''' add failed, and True when there were no records.
    ''' </summary>
    Private Function CopyMoreInfoOrderToSale(ByRef SOOrder As GGCLient.GSOOrder, ByRef TmpSOperation As GSale.GSOperation) As Boolean
        CopyMoreInfoOrderToSale = True
        Dim SMIOrder As New GGCLient.GSMIOrder
        Dim found As Boolean = SOOrder.FindFirstSMIOrder(SMIOrder)
        Do While found
            If CopyMoreInfoOrderToSale = True Then
                Dim TmpSSaleMoreInfo As New GSale.GSSaleMoreInfo
                TmpSSaleMoreInfo.InternalRef = MyGBasic.InternalRef
                TmpSSaleMoreInfo.Quantity = 1
                TmpSSaleMoreInfo.SCashState_InternalRef.Value = TmpSOperation.SCashState_InternalRef.Value
                TmpSSaleMoreInfo.SOperation_InternalRef = TmpSOperation.InternalRef
                TmpSSaleMoreInfo.Store.Value = True
                TmpSSaleMoreInfo.CompanyCode.Value = SMIOrder.MoreInfoCompanyCode.Value
                TmpSSaleMoreInfo.Code.Value = SMIOrder.MoreInfoCode.Value
                TmpSSaleMoreInfo.Info.Value = SMIOrder.Info.Value
                TmpSSaleMoreInfo.NumOrder = SMIOrder.NumOrder
                ' The add writes on its own only when no outer persistence session is open,
                ' matching the flag used for the other sale writes.
                CopyMoreInfoOrderToSale = TmpSOperation.AddNewSSaleMoreInfo(TmpSSaleMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
            End If
            found = SOOrder.FindNextSMIOrder(SMIOrder)
        Loop
    End Function

    ''' <summary>
    ''' Copies a sale operation's fields onto an order line for UpdateOrderFromShift; the work
    ''' table, insert number, new InternalRef and parent link are set by the caller afterwards.
    ''' </summary>
    Private Sub CopySOperationToSOOrder(ByRef SOperation As GSale.GSOperation, ByRef SOOrder As GGCLient.GSOOrder)

        SOOrder.Amount.Value = SOperation.Amount.Value
        'Manca l'assegnazione del Bank
        SOOrder.CashDeskCode.Value = SOperation.CashDeskCode.Value
        SOOrder.CashDeskModelCode.Value = SOperation.CashDeskModelCode.Value
        SOOrder.Client_Code.Value = SOperation.ClientCode.Value
        SOOrder.ClientCompanyCode.Value = SOperation.ClientCompanyCode.Value
        SOOrder.CompanyCode.Value = SOperation.CompanyCode.Value
        SOOrder.Deposit.Value = SOperation.Deposit.Value
        SOOrder.EndValidityDate.Value = SOperation.EndValidityDate.Value
        SOOrder.ExternalRef.Value = SOperation.ExternalRef.Value
        SOOrder.InternalRef = SOperation.InternalRef
        SOOrder.LinkQuantity = SOperation.LinkQuantity
        SOOrder.MainCurrencyCode.Value = SOperation.MainCurrencyCode.Value
        SOOrder.MainInternalRef = SOperation.MainInternalRef
        SOOrder.NumberOfUnit = SOperation.NumberOfUnit
        SOOrder.NumControlTicket = SOperation.NumControlTicket
        SOOrder.NumFirstTicket = SOperation.NumFirstTicket
        SOOrder.Order_Code.Value = SOperation.OrderCode.Value
        SOOrder.OrderCompanyCode.Value = SOperation.OrderCompanyCode.Value
        SOOrder.PriceGroupCode.Value = SOperation.PriceGroupCode.Value

        SOOrder.Quantity = SOperation.Quantity
        ' The printed count carries over from the sale operation, while the reverse copy resets
        ' the real counts to 0.
        SOOrder.RealNumberOfPrinted = SOperation.RealNumberOfPrinted

        SOOrder.SCashState_InternalRef.Value = SOperation.SCashState_InternalRef.Value
        SOOrder.StartValidityDate.Value = SOperation.StartValidityDate.Value
        SOOrder.TaxRate.Value = SOperation.TaxRate.Value
        SOOrder.TicketCode.Value = SOperation.TicketCode.Value
        SOOrder.TicketCompanyCode.Value = SOperation.TicketCompanyCode.Value
        SOOrder.TicketLabel.Value = SOperation.TicketLabel.Value
        SOOrder.TicketMinUnit = SOperation.TicketMinUnit
        SOOrder.TicketPrice.Value = SOperation.TicketPrice.Value
        SOOrder.TicketUsage = SOperation.Usage
        SOOrder.UserCode.Value = SOperation.UserCode.Value
    End Sub

    ''' <summary>
    ''' Copies each extra info record of a sale operation under an order line, with the line's work
    ''' table, company, InternalRef and order code and a fresh InternalRef. Each add uses the given
    ''' commit flag, later records are skipped after the first failure, and the result is False if
    ''' any add failed.
    ''' </summary>
    Private Function CopyMoreInfoSaleToOrder(ByRef TmpSOperation As GSale.GSOperation, ByRef SOOrder As GGCLient.GSOOrder, ByVal commit As Boolean) As Boolean
        CopyMoreInfoSaleToOrder = True
        Dim TmpSSaleMoreInfo As New GSale.GSSaleMoreInfo
        Dim found As Boolean = TmpSOperation.FindFirstSSaleMoreInfo(TmpSSaleMoreInfo, False)
        Do While found
            If CopyMoreInfoSaleToOrder = True Then
                Dim SMIOrder As New GGCLient.GSMIOrder
                SMIOrder.WorkTable = SOOrder.WorkTable
                SMIOrder.Companycode.Value = SOOrder.CompanyCode.Value
                SMIOrder.SOOrder_InternalRef = SOOrder.InternalRef
                SMIOrder.InternalRef = MyGBasic.InternalRef
                SMIOrder.Order_Code.Value = SOOrder.Order_Code.Value
                SMIOrder.MoreInfoCompanyCode.Value = TmpSSaleMoreInfo.CompanyCode.Value
                SMIOrder.MoreInfoCode.Value = TmpSSaleMoreInfo.Code.Value
                SMIOrder.Info.Value = TmpSSaleMoreInfo.Info.Value
                SMIOrder.NumOrder = TmpSSaleMoreInfo.NumOrder
                CopyMoreInfoSaleToOrder = SMIOrder.AddNew(commit)
            End If
            found = TmpSOperation.FindNextSSaleMoreInfo(TmpSSaleMoreInfo, False)
        Loop
    End Function


    ''' <summary>
    ''' Writes order lines into the transaction whose last operation is a login, which acts as the
    ''' header: it receives the order, client, contract customer and voucher, and later the total
    ''' amount. In printMode False each line is inserted directly with its extra info. In printMode
    ''' True each line becomes a product operation with medium, contingent flow and attributes,
    ''' followed by one credit payment for the total. In basket-filler mode the method returns right
    ''' after the lines.
    ''' </summary>
    Private Function CopyOrderToSale(ByVal login As Skidata.CashDeskServices.LoginView, _
        ByVal shift As ShiftView, _
        ByVal transaction As TransactionView, _
        ByVal printMode As Boolean, _
        ByVal orderId As String, _
        ByVal b2CCustomerId As String, _
        ByVal gOrder As GGCLient.GOrder, _
        ByVal orderOperations() As GGCLient.GSOOrder) As ValidationView

        Dim TmpGContractCustomer As GData.GContractCustomer = Nothing
        Dim Voucher As New GBasic.GBString
        ' The contract customer comes from the order's own contract fields or, failing those, from
        ' the B2C customer's B2B id. When the B2C customer is not found, no contract customer is
        ' used and the voucher stays the newly created GBString.
        Dim b2CCustomerView As B2CCustomerView = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, b2CCustomerId)
        If b2CCustomerView IsNot Nothing Then
            If Not String.IsNullOrEmpty(gOrder.ContractCustomer_CompanyCode.Value) AndAlso Not String.IsNullOrEmpty(gOrder.ContractCustomer_Code.Value) Then
                TmpGContractCustomer = New GData.GContractCustomer
                If Not MyGData.FindContractCustomer(gOrder.ContractCustomer_CompanyCode, gOrder.ContractCustomer_Code, TmpGContractCustomer) Then Return New ValidationView(False, GetExceptionString)
            ElseIf Not String.IsNullOrEmpty(b2CCustomerView.B2BCustomerId) Then
                TmpGContractCustomer = New GData.GContractCustomer
                If Not MyGData.FindContractCustomer(GGBasic.GetCompanyCodeFromId(b2CCustomerView.B2BCustomerId), GGBasic.GetCodeFromId(b2CCustomerView.B2BCustomerId), TmpGContractCustomer) Then Return New ValidationView(False, GetExceptionString)
            End If
            '/*** Fine Prepagata ***/
            If TmpGContractCustomer IsNot Nothing AndAlso (TmpGContractCustomer.OrderEntry.Value Or TmpGContractCustomer.NumberOfVoucher.Value) Then
                If Not String.IsNullOrEmpty(gOrder.Voucher.Value) Then
                    Voucher = gOrder.Voucher
                Else
                    Voucher = GGBasic.GetCodeFromId(orderId)
                End If
            Else
                Voucher = gOrder.Voucher
            End If
        End If

        'Controlla se è stato fatto il login
        Dim sOperation As New GSale.GSOperation
        ' The last operation must be a login. It becomes the header, and its InternalRef and
        ' transaction code are the base for every new operation.
        If MyGSale.FindLastOperation(sOperation) AndAlso sOperation.OperationType = GSale.GDeclaration.EOperation.Login Then
            sOperation.OperationDate.Value = Now
            If TmpGContractCustomer IsNot Nothing Then
                sOperation.ContractCustomerCode.Value = TmpGContractCustomer.Code.Value
            Else
                sOperation.ContractCustomerCode.Value = String.Empty
            End If
            sOperation.Voucher.Value = Voucher.Value
            sOperation.OrderCode.Value = GBasic.GGBasic.GetCodeFromId(orderId).Value
            sOperation.OrderCompanyCode.Value = GBasic.GGBasic.GetCompanyCodeFromId(orderId).Value
            sOperation.ClientCode.Value = GBasic.GGBasic.GetCodeFromId(b2CCustomerId).Value
            sOperation.ClientCompanyCode.Value = GBasic.GGBasic.GetCompanyCodeFromId(b2CCustomerId).Value
            sOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
        Else
            Return New ValidationView(False, GetExceptionString)
        End If

        'InternalRef
        Dim newOperation As New GSale.GSOperation
        ' Holds the header's InternalRef until the loop replaces it; after the loop it is the last
        ' line built, whose company code the payment entry reuses.
        newOperation.InternalRef = sOperation.InternalRef
        Dim Inc As Double = 0
        Dim MainInternalRef As Double = 0
        Dim TmpSOperation As New GSale.GSOperation
        Dim AmountSale As Double = 0

        For Each orderOperation In orderOperations
            'Ricontrollo Listino e Biglietto per evitare errori in utilizzo concorrente
            If GetGPriceGroup(GGBasic.FormatId(orderOperation.CompanyCode, orderOperation.PriceGroupCode)) Is Nothing Then Return New ValidationView(False, GetExceptionString)
            If GetGTicket(GGBasic.FormatId(orderOperation.CompanyCode, orderOperation.PriceGroupCode), GGBasic.FormatId(orderOperation.TicketCompanyCode, orderOperation.TicketCode, orderOperation.TicketMinUnit)) Is Nothing Then Return New ValidationView(False, GetExceptionString)

            ' InternalRefs follow the header in line order, for example header 500 gives 501, 502
            ' and 503 for three lines.
            Inc = Inc + 1
            newOperation = New GSale.GSOperation
            ' A line without its own external reference takes the order's; this changes the
            ' in-memory order line as well.
            If String.IsNullOrEmpty(orderOperation.ExternalRef.Value) Then
                orderOperation.ExternalRef.Value = gOrder.ExternalRef.Value
            End If
            CopySOOrderToSOperation(orderOperation, newOperation)
            newOperation.InternalRef = sOperation.InternalRef + Inc
            newOperation.TransactionCode = sOperation.TransactionCode

            ' Main lines become Sale and child lines PartialSale, linked to the newest main line.
            ' For example, main, child, child after header 500 give 501 Sale, then 502 and 503
            ' PartialSale pointing to 501.
            If orderOperation.MainInternalRef = 0 Then
                newOperation.MainInternalRef = 0
                newOperation.OperationType = GSale.GDeclaration.EOperation.Sale
            Else
                newOperation.MainInternalRef = MainInternalRef
                newOperation.OperationType = GSale.GDeclaration.EOperation.PartialSale
            End If

            If newOperation.MainInternalRef = 0 Then
                MainInternalRef = newOperation.InternalRef
            End If

            If TmpGContractCustomer IsNot Nothing Then
                newOperation.ContractCustomerCode.Value = TmpGContractCustomer.Code.Value
            Else
                newOperation.ContractCustomerCode.Value = String.Empty
            End If
            newOperation.Voucher.Value = Voucher.Value

            newOperation.SCashState_InternalRef.Value = sOperation.SCashState_InternalRef.Value


            ' The total covers every line, whichever branch handles it, and later becomes the
            ' payment amount and the header amount.
            AmountSale += newOperation.Amount.Value

            If printMode = False Then
                'inserimento su sload
                If newOperation.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) = False Then GoTo FALSE_CONDITION
                If CopyMoreInfoOrderToSale(orderOperation, newOperation) = False Then GoTo FALSE_CONDITION
            Else
                '/*** Scarico prodotto da magazzino ***/
                'seleziono il prodotto
                Dim productOperationView As ProductOperationView = GetProductOperationViewFrom(login, newOperation)
                'AddProductOperation
                Dim taResult As ValidationView = TransactionServiceManager.MyInstance.AddProductOperation(login, shift, transaction, productOperationView)
                ' The product operation is added through the transaction service, and a refusal is
                ' returned unchanged.
                If taResult IsNot Nothing AndAlso Not taResult.Value Then Return taResult
                ' Only lines with an external reference update the last linked operation, and only
                ' that field is written.
                If Not String.IsNullOrEmpty(newOperation.ExternalRef.Value) Then
                    Dim sOperationLink As New GSale.GSOperation
                    If MyGSale.FindLastOperationWithLinked(sOperationLink) Then
                        'Copio solo External Ref perchè la logica prevede che i dati slave vengano ricopiati dal master ogni volta
                        'che questo viene modificato (nel caso di ebiglietto,sconto bimbo inteso come fratello etc.etc. non cè motivo 
                        'che vengano cambiarti qui a parte External Ref) 
                        sOperationLink.ExternalRef.Value = newOperation.ExternalRef.Value
                        sOperationLink.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                    End If
                End If
                'Inserisco il medium se è necessario
                Dim listAttributeTypeView As ListAttributeTypeView = (ProductAdditionalDataServiceManager.MyInstance.GetProductMedia(login, shift, transaction, productOperationView))
                ' A medium is set only when the product has a media list type with a default
                ' value; the attribute is named "Media" and carries that default.
                If listAttributeTypeView IsNot Nothing AndAlso listAttributeTypeView.DefaultValue IsNot Nothing Then
                    Dim attributeView As New AttributeView(Guid.NewGuid().ToString(), CType(listAttributeTypeView, BaseView).StringRepresentation, "Media", listAttributeTypeView.DefaultValue, 0)
                    taResult = ProductAdditionalDataServiceManager.MyInstance.SetProductMedium(login, shift, transaction, GetProductOperationViewFrom(login, newOperation), attributeView)
                    If taResult IsNot Nothing AndAlso Not taResult.Value Then Return taResult


                End If


                'InserisciMoreInfo
                Dim gSMIOrder As New GGCLient.GSMIOrder
                Dim f As Boolean = orderOperation.FindFirstSMIOrder(gSMIOrder)
                ' Each extra info record of the order line becomes a product attribute. Calendar
                ' and photo handling below may change the value first.
                Do While f = True

                    Dim CalendarCode As String = String.Empty
                    ' When the info code maps to a calendar, each contingent on that calendar
                    ' whose period type equals the info value gets a flow for the period holding
                    ' the product's validity start. If no such period exists, that contingent is
                    ' skipped.
                    If GCashDeskService.StockFeature.StockHelper.MICals IsNot Nothing AndAlso GCashDeskService.StockFeature.StockHelper.MICals.Count > 0 Then
                        If GCashDeskService.StockFeature.StockHelper.MICals.TryGetValue(gSMIOrder.MoreInfoCode.Value, CalendarCode) Then
                            For Each Contingent As GStock.GContingent In GCashDeskService.StockFeature.StockHelper.ContingentList
                                If Contingent.CalendarCode.Value = CalendarCode AndAlso Contingent.PeriodTypeCode.Value = gSMIOrder.Info.Value Then
                                    Dim _tmpGPeriodType As New GData.GPeriodType
                                    _tmpGPeriodType.Calendar_Code.Value = Contingent.CalendarCode.Value
                                    _tmpGPeriodType.Calendar_Type = GData.GDeclaration.ECalendarType.CreditCard
                                    _tmpGPeriodType.CompanyCode.Value = Contingent.CalendarCompanyCode.Value
                                    _tmpGPeriodType.Code.Value = Contingent.PeriodTypeCode.Value
                                    Dim _tmpGPeriod As New GData.GPeriod
                                    Dim f1 As Boolean = MyGData.FindPeriodWithDate(New GBasic.GBDate(productOperationView.ValidityStartDate), _tmpGPeriodType, _tmpGPeriod)
                                    If f1 = True Then
                                        ' Example: quantity 2 with 1 free at the start date fails
                                        ' the whole copy with the overrun message; quantity 2 with
                                        ' 2 free records a flow of 2.
                                        If productOperationView.Quantity <= Contingent.GetFree(productOperationView.ValidityStartDate) Then

                                            Dim CodeAndCompanyUser As New GBasic.GCodeAndCompany(MyGSale.SCashState.UserCode.Value, login.CompanyId)
                                            Dim CodeAndCompanyCashDesk As New GBasic.GCodeAndCompany(MyGSale.SCashState.CashDeskCode.Value, login.CompanyId)
                                            Dim CodeAndCompanyCashdeskModel As New GBasic.GCodeAndCompany(MyGSale.SCashState.CashDeskModelCode.Value, login.CompanyId)
                                            Contingent.AddFlow(_tmpGPeriod.StartDate.Value, productOperationView.Quantity, CodeAndCompanyUser, CodeAndCompanyCashDesk, CodeAndCompanyCashdeskModel, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                                        Else
                                            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorContingentOverRun))
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                    Dim _gtEnum As GGCLient.GDeclaration.EInfoClient = 0
                    Dim _tmpCl As New GGCLient.GClient
                    If Not String.IsNullOrEmpty(productOperationView.B2CCustomerId) Then
                        ' For a photo-type info of a known client, an existing photo is copied to
                        ' the temporary photo folder and the new file name becomes the info value;
                        ' a client without a photo gets an empty value.
                        If MyGClient.FindInfoClientCorrespondToMI(gSMIOrder.MoreInfoCompanyCode, gSMIOrder.MoreInfoCode, _gtEnum) AndAlso _gtEnum = GGCLient.GDeclaration.EInfoClient.Photo AndAlso MyGClient.FindClient(GGBasic.GetCompanyCodeFromId(productOperationView.B2CCustomerId), GGBasic.GetCodeFromId(productOperationView.B2CCustomerId), _tmpCl) Then
                            If _tmpCl.IsPhotoExist = True Then
                                Dim sourceImagePath As String = System.IO.Path.Combine(MyGClient.PathPhoto, _tmpCl.Code.Value & ".jpg")
                                ' Example: cash desk C1, cash state ref 7, operation ref 501 and
                                ' info order 2 give the name C1_7-501-2.jpg.
                                Dim destImageName As String = MyGSale.SCashState.CashDeskCode.Value & "_" & newOperation.SCashState_InternalRef.Value & "-" & newOperation.InternalRef.ToString & "-" & CStr(gSMIOrder.NumOrder) & ".jpg"
                                Try
                                    ' The copy overwrites any file with that name, and a copy
                                    ' error leaves the info value unchanged.
                                    System.IO.File.Copy(sourceImagePath, System.IO.Path.Combine(GGlobal.GetPathTempPhoto, destImageName), True)
                                    gSMIOrder.Info.Value = destImageName
                                Catch ex As Exception
                                    'Tralascio Eccezzione
                                End Try
                            Else
                                gSMIOrder.Info.Value = String.Empty
                            End If
                        End If
                    End If
                    ' The attribute takes the info code as its text, the formatted company and
                    ' code as its type, and the info order as its position.
                    Dim _attr As AttributeView = New AttributeView(Guid.NewGuid().ToString(), gSMIOrder.MoreInfoCode.Value, GGBasic.FormatId(gSMIOrder.MoreInfoCompanyCode, gSMIOrder.MoreInfoCode), gSMIOrder.Info.Value, gSMIOrder.NumOrder)

                    taResult = ProductAdditionalDataServiceManager.MyInstance.AddProductAttribute(login, shift, transaction, productOperationView, gSMIOrder.NumOrder, _attr)
                    If taResult IsNot Nothing AndAlso Not taResult.Value Then
                        Return taResult
                    End If
                    f = orderOperation.FindNextSMIOrder(gSMIOrder)
                Loop

            End If
        Next
        ' Basket-filler transactions end here without a payment entry and without updating the
        ' header.
        If GetTransactionOrderMode(transaction) = OrderModeEnum.BasketFiller Then
            Return New Skidata.Services.ValidationView(True)
        End If
        If printMode Then
            'Inserimento del movimento finanziario corrispondente
            'per il pagamento dell'ordine
            Dim paymentType As New GData.GPaymentType
            Dim currency As GData.GCurrency = Nothing
            ' The configured order credit payment type sets the currency: the main currency when
            ' it is flagged principal, otherwise its default currency. If a lookup or the
            ' conversion fails, no payment is added and the method still goes on to succeed.
            Dim ris As Boolean = MyGData.FindPaymentType(MyGClient.CConfig.OCreditPayment_CompanyCode, MyGClient.CConfig.OrderCreditPaymentType, paymentType)
            If ris Then
                If paymentType.PrincipalCurrency.Value = True Then
                    currency = MyGData.MainCurrency
                Else
                    currency = New GData.GCurrency
                    ris = MyGData.FindCurrency(paymentType.DefaultCurrency_CompanyCode, paymentType.DefaultCurrency, currency)
                End If
            End If

            Dim CurrencyAmount As Double
            If ris Then ris = MyGData.MainCurrency.Convert(AmountSale, currency, CurrencyAmount)
            If ris Then
                ' The company code is taken from the last line built before newOperation is
                ' replaced by the payment entry.
                Dim CashDeskCompanyCode As String = newOperation.CompanyCode.Value
                newOperation = New GSale.GSOperation
                newOperation.Amount.Value = AmountSale
                newOperation.CompanyCode.Value = CashDeskCompanyCode
                newOperation.OperationType = GSale.GDeclaration.EOperation.CreditCard
                newOperation.OrderCode = GGBasic.GetCodeFromId(orderId)
                newOperation.OrderCompanyCode = GGBasic.GetCompanyCodeFromId(orderId)
                newOperation.ClientCode = GGBasic.GetCodeFromId(b2CCustomerId)
                newOperation.ClientCompanyCode = GGBasic.GetCompanyCodeFromId(b2CCustomerId)
                newOperation.CurrencyCode.Value = currency.Code.Value
                newOperation.CurrencyAmount.Value = CurrencyAmount
                newOperation.Difference.Value = 0
                newOperation.ExternalRef.Value = gOrder.ExternalRef.Value
                ' Contracts with term payment for internet use the configured term payment code
                ' and its label instead, and the payment carries the contract customer code.
                If TmpGContractCustomer Is Nothing OrElse TmpGContractCustomer.TermPaymentForInternet.Value = False Then
                    newOperation.PaymentTypeCode.Value = paymentType.Code.Value
                    newOperation.TicketCompanyCode.Value = paymentType.CompanyCode.Value
                    newOperation.TicketLabel.Value = MyGData.GetLabel(paymentType)
                Else
                    newOperation.PaymentTypeCode.Value = MyGData.GDConfig.TermPayment_Code.Value
                    newOperation.TicketCompanyCode.Value = newOperation.CompanyCode.Value
                    Dim _paymentType As New GData.GPaymentType
                    If MyGData.FindPaymentType(newOperation.CompanyCode, MyGData.GDConfig.TermPayment_Code, _paymentType) Then
                        newOperation.TicketLabel.Value = MyGData.GetLabel(_paymentType)
                    End If
                    '/*** Fine Prepagata ***/
                    newOperation.ContractCustomerCode.Value = TmpGContractCustomer.Code.Value
                End If
                newOperation.InternalRef = Double.MaxValue
                Dim paymentOperationView As PaymentOperationView = GetPaymentOperationViewFrom(newOperation)
                Dim poResult As ValidationView = TransactionServiceManager.MyInstance.AddPaymentOperation(login, shift, transaction, paymentOperationView)
                If poResult IsNot Nothing AndAlso Not poResult.Value Then
                    Return poResult
                End If
            End If

        End If

        ' The header amount becomes the line total, with its label formatted in the main currency,
        ' before MakeTransactionLabel receives the header and it is saved.
        sOperation.Amount.Value = AmountSale
        sOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(sOperation.Amount.Value)

        '/*** Prepagata ***/
        MakeTransactionLabel(login, TmpGContractCustomer, Voucher, gOrder, Nothing, sOperation)
        sOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

        Return New ValidationView(True)

' Target of the GoTo statements in the direct-insert branch.
FALSE_CONDITION:
        Return New ValidationView(False, GetExceptionString)

    End Function


    ''' <summary>
    ''' Books an order payment into the transaction headed by the last login operation as two
    ''' payment operations. The first is a reversal in the configured order credit type, with
    ''' negated rounded amounts and difference, at header + 1. The second is the payment in its own
    ''' type and currency at header + 2. The header amount is set to 0 because both entries carry
    ''' the same rounded main-currency amount with opposite signs.
    ''' </summary>
    Private Function CopyOrderPaymentToSale(ByVal login As Skidata.CashDeskServices.LoginView, _
      ByVal shift As ShiftView, _
      ByVal transaction As TransactionView, _
      ByVal orderPaymentId As String, _
      ByVal b2CCustomerId As String, _
      ByVal gPaymentOrder As GGCLient.GPaymentOrder) As ValidationView

        Dim TmpGContractCustomer As GData.GContractCustomer = Nothing
        '/*** Fine Prepagata ***/
        Dim b2CCustomerView As B2CCustomerView = B2CCustomerServiceManager.MyInstance.GetB2CCustomer(login, b2CCustomerId)
        ' The contract customer is resolved as in CopyOrderToSale, first from the payment order's
        ' contract fields and then from the B2C customer's B2B id; no voucher is involved.
        If b2CCustomerView IsNot Nothing Then
            If Not String.IsNullOrEmpty(gPaymentOrder.ContractCustomer_CompanyCode.Value) AndAlso Not String.IsNullOrEmpty(gPaymentOrder.ContractCustomer_Code.Value) Then
                TmpGContractCustomer = New GData.GContractCustomer
                If Not MyGData.FindContractCustomer(gPaymentOrder.ContractCustomer_CompanyCode, gPaymentOrder.ContractCustomer_Code, TmpGContractCustomer) Then Return New ValidationView(False, GetExceptionString)
            ElseIf Not String.IsNullOrEmpty(b2CCustomerView.B2BCustomerId) Then
                TmpGContractCustomer = New GData.GContractCustomer
                If Not MyGData.FindContractCustomer(GGBasic.GetCompanyCodeFromId(b2CCustomerView.B2BCustomerId), GGBasic.GetCodeFromId(b2CCustomerView.B2BCustomerId), TmpGContractCustomer) Then Return New ValidationView(False, GetExceptionString)
            End If
        End If
        'Recupero informazione sull'ultima operazione per capire se è stata fatta la Login
        Dim sOperation As New GSale.GSOperation
        ' The last operation must be a login; it becomes the header and gets the client and
        ' contract customer.
        If MyGSale.FindLastOperation(sOperation) AndAlso sOperation.OperationType = GSale.GDeclaration.EOperation.Login Then
            sOperation.OperationDate.Value = Now
            If TmpGContractCustomer IsNot Nothing Then
                sOperation.ContractCustomerCode.Value = TmpGContractCustomer.Code.Value
            Else
                sOperation.ContractCustomerCode.Value = String.Empty
            End If
            sOperation.ClientCode = GGBasic.GetCodeFromId(b2CCustomerId)
            sOperation.ClientCompanyCode = GGBasic.GetCompanyCodeFromId(b2CCustomerId)
            sOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
        Else
            Return New ValidationView(False, GetExceptionString)
        End If
        'Inseriamo ora le due operazione relative al Pagamento dell'OrderPayment

        Dim paymentOperation As New GSale.GSOperation
        paymentOperation.InternalRef = sOperation.InternalRef

        '////////////////Apertura movimento finanziario contrario ////////////////////////////////////////
        Dim ptOrderCredit As GData.GPaymentType = GetGPaymentType(GGBasic.FormatId(MyGClient.CConfig.OCreditPayment_CompanyCode, MyGClient.CConfig.OrderCreditPaymentType))
        ' A missing payment type or currency stops the method before any payment operation is
        ' added.
        If ptOrderCredit Is Nothing Then Return New ValidationView(False, GetExceptionString)
        Dim myCurrencyOrderCredit As GData.GCurrency = Nothing
        If ptOrderCredit.PrincipalCurrency.Value Then
            myCurrencyOrderCredit = MyGData.MainCurrency
        Else
            myCurrencyOrderCredit = GetGCurrency(GGBasic.FormatId(ptOrderCredit.DefaultCurrency_CompanyCode, ptOrderCredit.DefaultCurrency))
            If myCurrencyOrderCredit Is Nothing Then Return New ValidationView(False, GetExceptionString)
        End If
        Dim newCurrAmount As Double
        ' The amount is converted from the main currency to the credit type's currency; a failed
        ' conversion stops here as well.
        If MyGData.MainCurrency.Convert(gPaymentOrder.Amount.Value, myCurrencyOrderCredit, newCurrAmount) = False Then Return New ValidationView(False, GetExceptionString)
        ' Example: an order payment of 20 gives -20 here and +20 in the second entry, so the two
        ' cancel in the main currency.
        paymentOperation.Amount.Value = -1 * MyGBasic.RoundDoubleWithPrecisionSym(gPaymentOrder.Amount.Value, MyGData.MainCurrency.CurrencyPrecision.Value, GBasic.GDeclaration.ERoundDoubleMode.Rounding)
        paymentOperation.CompanyCode.Value = login.CompanyId
        paymentOperation.OperationType = GSale.GDeclaration.EOperation.CreditCard
        paymentOperation.ClientCode.Value = gPaymentOrder.Client_Code.Value
        paymentOperation.ClientCompanyCode.Value = gPaymentOrder.CompanyCode.Value
        paymentOperation.CurrencyCode.Value = myCurrencyOrderCredit.Code.Value
        paymentOperation.CurrencyAmount.Value = -1 * MyGBasic.RoundDoubleWithPrecisionSym(newCurrAmount, myCurrencyOrderCredit.CurrencyPrecision.Value, GBasic.GDeclaration.ERoundDoubleMode.Rounding)
        paymentOperation.Difference.Value = -1 * gPaymentOrder.Difference.Value

        paymentOperation.TicketLabel.Value = MyGData.GetLabel(ptOrderCredit)
        paymentOperation.PaymentTypeCode.Value = ptOrderCredit.Code.Value
        paymentOperation.TicketCompanyCode.Value = ptOrderCredit.CompanyCode.Value

        'InternalRef
        paymentOperation.InternalRef = sOperation.InternalRef + 1
        Dim PaymentOperationView As PaymentOperationView = GetPaymentOperationViewFrom(paymentOperation)
        Dim ptResult As ValidationView = TransactionServiceManager.MyInstance.AddPaymentOperation(login, shift, transaction, PaymentOperationView)
        If ptResult IsNot Nothing AndAlso Not ptResult.Value Then
            Return ptResult
        End If
        '////////////////Apertura movimento finanziario ordinario///////////////////////////////////////
        Dim ptOrder As GData.GPaymentType = GetGPaymentType(GGBasic.FormatId(gPaymentOrder.Payment_CompanyCode, gPaymentOrder.PaymentTypeCode))
        If ptOrder Is Nothing Then Return New ValidationView(False, GetExceptionString)
        Dim myCurrencyOrder As GData.GCurrency = Nothing
        If ptOrder.PrincipalCurrency.Value Then
            myCurrencyOrder = MyGData.MainCurrency
        Else
            myCurrencyOrder = GetGCurrency(GGBasic.FormatId(gPaymentOrder.Currency_CompanyCode, gPaymentOrder.CurrencyCode))
            If myCurrencyOrder Is Nothing Then Return New ValidationView(False, GetExceptionString)
        End If

        ' The same object is reused, and each field set for the reversal is set again here.
        paymentOperation.Amount.Value = MyGBasic.RoundDoubleWithPrecisionSym(gPaymentOrder.Amount.Value, MyGData.MainCurrency.CurrencyPrecision.Value, GBasic.GDeclaration.ERoundDoubleMode.Rounding)
        paymentOperation.CompanyCode.Value = login.CompanyId
        paymentOperation.OperationType = GSale.GDeclaration.EOperation.CreditCard

        paymentOperation.ClientCode.Value = gPaymentOrder.Client_Code.Value
        paymentOperation.ClientCompanyCode.Value = gPaymentOrder.CompanyCode.Value
        ' The currency and currency amount are taken as stored on the payment order, while the
        ' reversal converted them.
        paymentOperation.CurrencyCode.Value = gPaymentOrder.CurrencyCode.Value
        paymentOperation.CurrencyAmount.Value = gPaymentOrder.CurrencyAmount.Value
        paymentOperation.Difference.Value = gPaymentOrder.Difference.Value

        paymentOperation.TicketLabel.Value = MyGData.GetLabel(ptOrder)
        paymentOperation.PaymentTypeCode.Value = ptOrder.Code.Value
        paymentOperation.TicketCompanyCode.Value = ptOrder.CompanyCode.Value


        'InternalRef
        paymentOperation.InternalRef = sOperation.InternalRef + 2
        Dim PaymentOperationView2 As PaymentOperationView = GetPaymentOperationViewFrom(paymentOperation)
        Dim ptResult2 As ValidationView = TransactionServiceManager.MyInstance.AddPaymentOperation(login, shift, transaction, PaymentOperationView2)
        If ptResult2 IsNot Nothing AndAlso Not ptResult2.Value Then
            Return ptResult2
        End If



        ' The header amount is 0 because the two payment entries cancel; MakeTransactionLabel
        ' receives the payment order instead of an order and voucher.
        sOperation.Amount.Value = 0
        sOperation.Amountlabel.Value = GGlobal.MyGData.MainCurrency.FormatCurr(sOperation.Amount.Value)
        MakeTransactionLabel(login, TmpGContractCustomer, Nothing, Nothing, gPaymentOrder, sOperation)
        sOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
        Return New ValidationView(True)
    End Function


#End Region


End Class
End Namespace
