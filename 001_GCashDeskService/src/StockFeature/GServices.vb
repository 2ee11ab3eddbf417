' Stock and contingent bookkeeping for the cash desk service, done as three singleton services
' that override base service classes. The shift service cancels a transaction by passing its first
' sale operation to the transaction service. The transaction service takes stock out when a
' product operation is added and writes back stock and contingent flows when an operation is
' cancelled. It also builds reversing flows in ValidateRemoveProductOperation, kept in instance
' lists that RemoveProductOperation writes out, so the two must run in that order on the same
' singleton. The additional-data service checks contingent room before booking a flow for a period
' attribute. Writes pass the negation of BeginPersistenceWasCalled, and
' BeginPersistence/EndPersistence open and close the stock transaction.
Imports GStock
Imports GSale
Imports Skidata
Imports Skidata.CashDeskServices
Imports GData
Imports GBasic

Namespace StockFeature

    ''' <summary>
    ''' Shift service override whose only added behaviour is transaction cancellation, routed
    ''' through GTransactionService.
    ''' </summary>
    Public Class GShiftService
        Inherits ShiftService
        ''' <summary>
        ''' Lazily created single instance returned by MyInstance; the private constructor stops
        ''' other code from making a second one.
        ''' </summary>
        Private Shared _myInstance As GShiftService

        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared ReadOnly Property MyInstance() As GShiftService
            Get
                ' The instance is built on first access and then reused for every later call.
                If _myInstance Is Nothing Then
                    _myInstance = New GShiftService
                End If
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Looks up every sale operation of the cancelled transaction, using the company code and
        ''' internal reference of the current cash state. It hands only the first one found to
        ''' GTransactionService.CancelProductOperation. It returns Nothing whatever happens, so
        ''' callers get no operation views back from this override.
        ''' </summary>
        Public Overrides Function CancelTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView, transactionToCancel As TransactionView, mode As TransactionCancellationModeEnum) As ProductOperationView()
            Dim ListOfOperations As List(Of GSale.GSOperation) = New List(Of GSale.GSOperation)
            ' The transaction id is parsed with Integer.Parse, so a non-numeric id throws instead
            ' of returning. If the lookup fails or finds no operations, nothing is cancelled.
            If GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(GGlobal.MyGSale.SCashState.CompanyCode,
                                            GGlobal.MyGSale.SCashState.InternalRef,
                                            Integer.Parse(transactionToCancel.Id),
                                            GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.All,
                                            ListOfOperations) AndAlso ListOfOperations.Count > 0 Then
                'Cancellation of the ProductOperations of the transaction before cancel the transaction
                GTransactionService.MyInstance.CancelProductOperation(login, shift, transaction, HelperModule.GetProductOperationViewFrom(login, ListOfOperations(0)), CType(1, ProductCancellationModeEnum))
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Transaction service override that keeps stock and contingent flows in step with product
    ''' operations. Its instance fields carry state from one call to the next because the class is a
    ''' singleton.
    ''' </summary>
    Public Class GTransactionService
        Inherits TransactionService

        Private Shared _myInstance As GTransactionService
        'Variables specifics to OrderMode
        Private _tableFlowToRemove As List(Of GFlow) = New List(Of GFlow)
        ''' <summary>
        ''' Both lists are filled by ValidateRemoveProductOperation and read by
        ''' RemoveProductOperation: stock OUT flows to write, and contingent capacities to add. Each
        ''' validation clears its list before refilling it. CloseTransaction clears only the stock
        ''' flow list, so contingent capacities stay until the next validation.
        ''' </summary>
        Private _FlowToAdd As List(Of GCapacity) = New List(Of GCapacity)
        ''' <summary>
        ''' Message domain passed to FindMessage together with a LocalizationEnum value to load
        ''' localized text.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 19

        Private Enum LocalizationEnum
            LostLink
        End Enum

        ''' <summary>
        ''' The enum member's integer value is the message number inside domain 19, so LostLink asks
        ''' for message 0 of that domain.
        ''' </summary>
        Private Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Sub New()
            MyBase.New()
        End Sub

        Public Shared ReadOnly Property MyInstance() As GTransactionService
            Get
                ' Same lazy single instance pattern as the shift service; ValidateRemove and
                ' Remove must reach this same object so they share the pending lists.
                If _myInstance Is Nothing Then
                    _myInstance = New GTransactionService
                End If
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Opens a stock transaction only when stock is enabled; a failure to open comes back as an
        ''' invalid ValidationView carrying the helper's exception text.
        ''' </summary>
        Public Overrides Function BeginPersistence(login As LoginView, shift As ShiftView, transaction As TransactionView) As Services.ValidationView
            If StockHelper.IsStockEnabled Then
                If Not GGStock.BeginTransaction() Then
                    Return New Services.ValidationView(False, HelperModule.GetExceptionString())
                End If
            End If
            Return New Services.ValidationView(True)
        End Function

        ''' <summary>
        ''' Commits or rolls back the stock transaction according to commit. With stock disabled it
        ''' reports success without doing anything.
        ''' </summary>
        Public Overrides Function EndPersistence(commit As Boolean) As Services.ValidationView
            If StockHelper.IsStockEnabled Then
                If Not GGStock.EndTransaction(commit) Then
                    Return New Services.ValidationView(False, HelperModule.GetExceptionString())
                End If
            End If
            Return New Services.ValidationView(True)
        End Function

        ''' <summary>
        ''' Takes stock out for a newly added sale operation before the base class records it. A
        ''' Nothing result means this override skipped the stock step and did not call the base
        ''' either. Those cases are Capture mode, attribute-only changes, a non-numeric id and an
        ''' unknown operation.
        ''' </summary>
        Public Overrides Function AddProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Services.ValidationView
            If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then
                Return Nothing
            End If
            Dim maValidation As Services.ValidationView = New Services.ValidationView(True)
            Dim aSOperation As GSale.GSOperation = New GSale.GSOperation
            Dim NumIDope As Double

            ' An operation that only changes product attributes has no stock effect, so the method
            ' returns before the id is parsed.
            If HelperModule.IsProductAttributesModification(productOperation) Then
                Return Nothing
            End If

            ' The id is parsed here only to reject non-numeric values; the lookup below converts
            ' it again with CDbl.
            If Not Double.TryParse(productOperation.Id, NumIDope) Then
                Return Nothing
            End If

            If Not GGlobal.MyGSale.FindSOperation(CDbl(productOperation.Id), aSOperation) Then
                Return Nothing
            End If

            If StockHelper.IsStockEnabled Then
                ' IsAlreadyStored guards against taking stock twice for the same operation, for
                ' example when the same operation reaches both this method and
                ' CancelProductOperation.
                If Not aSOperation.IsAlreadyStored.Value Then
                    ' The stock key is the product code taken from the product id followed by its
                    ' validity unit, and the article ticket below is looked up with the same key.
                    ' Products with no stock entry pass through with no flow.
                    Dim MyStock = StockHelper.StockList.FindItem(GGBasic.GetCodeFromId(productOperation.ProductId).Value & GGBasic.GetValidityUnitFromId(productOperation.ProductId))
                    If MyStock IsNot Nothing Then
                        Dim articleTicket As GStock.GArticleTicket = StockHelper.ArticleTicketList.FindItem(GGBasic.GetCodeFromId(productOperation.ProductId).Value & GGBasic.GetValidityUnitFromId(productOperation.ProductId))
                        ' GetSaleFlowQuantity converts the sold quantity into the stock flow
                        ' quantity for this article ticket.
                        Dim qte As Integer = articleTicket.GetSaleFlowQuantity(productOperation.Quantity)
                        ' Sign rule: a normal sale gives -1 and a cancelling operation gives +1.
                        ' Tracing it, selling 3 units whose flow quantity is 3 gives -3, and
                        ' cancelling them gives +3. Both factors are Short, so a flow quantity
                        ' above the Short range throws.
                        Dim signeQuantity As Short = CShort(IIf(Not GGlobal.MyGSale.IsCancelOperation(aSOperation.OperationType), -1, 1)) * CShort(qte)
                        Dim isUpdateStockDone As Boolean = StockHelper.UpdateStock(MyStock, signeQuantity, login, aSOperation)
                        If isUpdateStockDone Then
                            ' The flag is saved on the sale operation only when the stock update
                            ' succeeded, so a failed update can be retried by a later call.
                            aSOperation.IsAlreadyStored.Value = True
                            aSOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                        End If
                        ' A failed update is an error only when the stock server is also
                        ' disconnected. A failed update while still connected falls through to the
                        ' base call with no stock flow recorded.
                        If Not isUpdateStockDone And Not GGStock.GetServerManager.IsConnected Then
                            Return New Services.ValidationView(False, FindMessage(LocalizationEnum.LostLink))
                        End If
                    End If
                End If
            End If
            ' The base class is reached only after the stock step, whether or not a stock entry
            ' existed.
            Return MyBase.AddProductOperation(login, shift, transaction, productOperation)

        End Function

        ''' <summary>
        ''' First phase of a removal. It builds the stock flows and contingent capacities that
        ''' RemoveProductOperation will write, but writes nothing itself. It fails only when the
        ''' operation id is not found.
        ''' </summary>
        Public Overrides Function ValidateRemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Services.ValidationView
            'For Capture TransactionType nothing to do 
            If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then
                Return Nothing
            End If

            If StockHelper.IsStockEnabled Then
                ' Clearing first makes sure flows left from an earlier removal are not written
                ' twice.
                _tableFlowToRemove.Clear()
                Dim aSOperation As GSale.GSOperation = New GSale.GSOperation
                If Not GGlobal.MyGSale.FindSOperation(CDbl(productOperation.Id), aSOperation) Then
                    Return New Services.ValidationView(False, "L'opération n'existe pas")
                End If

                Dim listSOp As List(Of GSale.GSOperation) = Nothing
                ' Linked ticket operations are collected too, and a failed lookup is treated as an
                ' empty list. The removed operation is put first, so the list always holds at
                ' least that one operation.
                If Not aSOperation.FindAllSOperationsLinkTicket(listSOp, True) Then
                    listSOp = New List(Of GSale.GSOperation)
                End If
                listSOp.Insert(0, aSOperation)

                ' Operations never stored produced no stock flow, so they need no reversal.
                For Each Operation As GSale.GSOperation In listSOp
                    ' only execute correction if StockFlow has been already done
                    If Operation.IsAlreadyStored.Value Then
                        ' The key here is the ticket code followed by the ticket minimum unit of
                        ' the stored operation.
                        Dim MyStock = StockHelper.StockList.FindItem(Operation.TicketCode.Value & CStr(Operation.TicketMinUnit))
                        If MyStock IsNot Nothing Then
                            ' The reversing flow is an OUT flow with the operation's quantity.
                            ' Company, cash desk, model and user codes come from the login, the
                            ' cash desk singleton and the current cash state.
                            Dim OldFlow As New GStock.GFlow
                            With OldFlow
                                .CompanyCode.Value = MyStock.CompanyCode.Value
                                .Stock_CompanyCode.Value = MyStock.CompanyCode.Value
                                .Stock_Code.Value = MyStock.Code.Value
                                .Type = GStock.GDeclaration.EFlowType.OUT
                                .Quantity = Operation.Quantity
                                .InternalRef = GGlobal.MyGBasic.InternalRef
                                .InsertUserCode.Value = GGlobal.MyGSale.SCashState.UserCode.Value
                                .InsertCashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value
                                .InsertCashDeskCompanyCode.Value = login.CompanyId
                                .InsertCashDeskModelCode.Value = GGBasic.GetCodeFromId(login.SaleProfileId).Value
                                .InsertCashDeskModelCompanyCode.Value = login.CompanyId
                                .InsertCompanyCode.Value = login.CompanyId
                            End With
                            _tableFlowToRemove.Add(OldFlow)
                        End If
                    End If
                Next
            End If

            ' Contingent capacities are prepared only for transactions with order mode None. The
            ' operation and its linked tickets are looked up again in the same way as the stock
            ' branch.
            If StockHelper.IsContingentEnabled AndAlso HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.None Then
                _FlowToAdd.Clear()
                Dim aSOperation As GSale.GSOperation = New GSale.GSOperation
                If Not GGlobal.MyGSale.FindSOperation(CDbl(productOperation.Id), aSOperation) Then
                    Return New Services.ValidationView(False, "L'opération n'existe pas")
                End If
                Dim listSOp As List(Of GSale.GSOperation) = Nothing
                If Not aSOperation.FindAllSOperationsLinkTicket(listSOp, True) Then
                    listSOp = New List(Of GSale.GSOperation)
                End If
                listSOp.Insert(0, aSOperation)

                For Each Operation As GSale.GSOperation In listSOp
                    ' FillContingentList reloads StockHelper.ContingentList for each operation, so
                    ' its Count tells whether this operation has any contingent.
                    StockHelper.FillContingentList(Operation)
                    If StockHelper.ContingentList.Count > 0 Then
                        ' Contingents that do not work with performances use a single contingent
                        ' chosen by the operation's start validity date. The flow date comes from
                        ' GetFlowDate, and the operation is skipped if no contingent or date is
                        ' found.
                        If Not StockHelper.DoesContingentWorkWithPerformance() Then
                            Dim x As GStock.GContingent = StockHelper.getcontingent(Operation.StartValidityDate.Value)
                            Dim flowDate As Date
                            If x IsNot Nothing Then
                                If StockHelper.GetFlowDate(x, Operation.StartValidityDate.Value, flowDate) Then
                                    _FlowToAdd.Add(StockHelper.FillCapacity(x, flowDate, Operation))
                                End If
                            End If
                        Else
                            ' Contingents that work with performances are matched through the
                            ' operation's sale more-info records. MICals maps a more-info code to
                            ' a calendar code. A contingent matches when its calendar code is that
                            ' calendar and its period type code equals the record's Info value.
                            If Not StockHelper.MICals Is Nothing AndAlso StockHelper.MICals.Count > 0 Then
                                Dim listMI As New List(Of GSale.GSSaleMoreInfo)
                                Dim hasMiBeenFound As Boolean = False
                                If Operation.FindAllSSaleMoreInfos(listMI, False, Nothing, 0) AndAlso Not listMI Is Nothing AndAlso listMI.Count > 0 Then
                                    Dim miCal As String = String.Empty
                                    For Each MI In listMI
                                        If StockHelper.MICals.TryGetValue(MI.Code.Value, miCal) Then
                                            For Each myContingent As GStock.GContingent In StockHelper.ContingentList
                                                If myContingent.CalendarCode.Value = miCal AndAlso myContingent.PeriodTypeCode.Value = MI.Info.Value Then
                                                    ' The period type is built from the matching
                                                    ' contingent so FindPeriodWithDate can find the
                                                    ' period that holds the operation's start validity
                                                    ' date. The capacity is dated at that period's
                                                    ' start.
                                                    Dim aPeriodType As New GPeriodType
                                                    aPeriodType.Calendar_Code.Value = myContingent.CalendarCode.Value
                                                    aPeriodType.Calendar_Type = GData.GDeclaration.ECalendarType.MI
                                                    aPeriodType.CompanyCode.Value = myContingent.CalendarCompanyCode.Value
                                                    aPeriodType.Code.Value = myContingent.PeriodTypeCode.Value
                                                    Dim aPeriod As New GPeriod
                                                    If GGlobal.MyGData.FindPeriodWithDate(Operation.StartValidityDate, aPeriodType, aPeriod) Then
                                                        _FlowToAdd.Add(StockHelper.FillCapacity(myContingent, aPeriod.StartDate.Value, Operation))
                                                        hasMiBeenFound = True
                                                    End If
                                                End If
                                                ' Both loops stop at the first match, so each
                                                ' operation adds at most one capacity in this
                                                ' branch.
                                                If hasMiBeenFound Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        If hasMiBeenFound Then
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                Next

            End If
            ' Success is returned whenever the operation was found, even if nothing was prepared.
            Return New Services.ValidationView(True)

        End Function

        ''' <summary>
        ''' Second phase of a removal. It writes the flows prepared by
        ''' ValidateRemoveProductOperation, so calling it without a fresh validation replays
        ''' whatever the lists still hold.
        ''' </summary>
        Public Overrides Function RemoveProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Services.ValidationView
            'For Capture TransactionType nothing to do 
            If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then
                Return Nothing
            End If

            If StockHelper.IsStockEnabled Then
                Dim OldFlow As New GFlow
                ' One stock object is reused for every pending flow; each Find reloads it by the
                ' flow's stock company and code. Flows whose stock no longer exists are skipped.
                Dim X As New GStock.GStock
                For Each OldFlow In _tableFlowToRemove
                    If X.Find(OldFlow.Stock_CompanyCode, OldFlow.Stock_Code) Then
                        X.AddNewFlow(OldFlow, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                    End If
                Next
            End If

            ' The same order-mode test as in validation keeps this step matched to how _FlowToAdd
            ' was filled.
            If StockHelper.IsContingentEnabled AndAlso HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.None Then
                For Each flowToCreate In _FlowToAdd
                    flowToCreate.AddNew(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                Next
            End If

            Return New Services.ValidationView(True)
        End Function
        'Personal Portion
        Private Function IsCancelation(Ope As GSale.GSOperation, mode As ProductCancellationModeEnum) As Boolean
            If (Ope.OperationType = GSale.GDeclaration.EOperation.TICKET_LINK) Then
                Return True
            ElseIf (Ope.OperationType = GSale.GDeclaration.EOperation.STOCK_INITIALISATION) Then
                Return True
            Else
                If (mode And ProductCancellationModeEnum.Quantity) = ProductCancellationModeEnum.Quantity Then
                    If (Ope.OperationType = GSale.GDeclaration.EOperation.SERVICE_SALE) And (Ope.Quantity < 0) Then
                        Return True
                    ElseIf (Ope.OperationType = GSale.GDeclaration.EOperation.GOODS_SALE) And (Ope.Quantity < 0) Then
                        Return True
                    End If
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' Cancels a transaction's product operations in two passes over the operations of
        ''' transaction.Id. The first pass books contingent flows for operations that IsCancelation
        ''' accepts. The second takes or returns stock for every operation not yet stored. It always
        ''' returns Nothing.
        ''' </summary>
        Public Overrides Function CancelProductOperation(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView, mode As ProductCancellationModeEnum) As ProductOperationView()
            Dim listOps As New List(Of GSale.GSOperation)
            Dim cashState As New GSale.GSCashState
            ' The cash state is looked up by login company, current user code, cash desk code and
            ' sale profile code. If none is found, the method returns before any flow is booked.
            Dim retval As Boolean = GGlobal.MyGSale.FindSCashState(New GBasic.GBString(login.CompanyId), GGlobal.MyGSale.SCashState.UserCode, GGCashDeskService.MyInstance.CashDesk.Code, GGBasic.GetCodeFromId(login.SaleProfileId), cashState)

            If Not retval Then
                Return Nothing
            End If
            'For Capture TransactionType no Stock & Contingent Flow
            If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.Capture Then
                Return Nothing
            End If

            'Recuperation of the list of SOperations for the cancelation
            If cashState.FindAllSOperationsFromTransactionEx(CInt(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.All, listOps) Then

                'Loops on each operation to create Flow for Contingent
                For Each op As GSale.GSOperation In listOps

                    'Contingent management for cancelation in Sale Transaction
                    If StockHelper.IsContingentEnabled AndAlso IsCancelation(op, mode) AndAlso HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.None Then
                        ' Contingent selection follows the same two branches as
                        ' ValidateRemoveProductOperation, but the flow is booked at once with
                        ' AddFlow instead of being queued.
                        StockHelper.FillContingentList(op)
                        If StockHelper.ContingentList.Count > 0 Then
                            If Not StockHelper.DoesContingentWorkWithPerformance() Then
                                Dim x As GStock.GContingent = StockHelper.getcontingent(op.StartValidityDate.Value)
                                Dim flowDate As Date
                                If x IsNot Nothing Then
                                    If StockHelper.GetFlowDate(x, op.StartValidityDate.Value, flowDate) Then
                                        ' Here a cancelling operation gives -1 and a sale gives
                                        ' +1, which is the opposite of the stock sign. For
                                        ' example, a cancellation of quantity 2 books -2 on the
                                        ' contingent.
                                        Dim signeQuantity As Integer = CShort(IIf(GGlobal.MyGSale.IsCancelOperation(op.OperationType), -1, 1)) * op.Quantity
                                        Dim gcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.UserCode.Value, login.CompanyId)
                                        Dim CDcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskCode.Value, login.CompanyId)
                                        Dim CDModelcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskModelCode.Value, login.CompanyId)
                                        x.AddFlow(flowDate, signeQuantity, gcode, CDcode, CDModelcode, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                                    End If
                                End If
                            Else
                                If Not StockHelper.MICals Is Nothing AndAlso StockHelper.MICals.Count > 0 Then
                                    Dim listMI As New List(Of GSale.GSSaleMoreInfo)
                                    If op.FindAllSSaleMoreInfos(listMI, False, Nothing, 0) AndAlso Not listMI Is Nothing AndAlso listMI.Count > 0 Then
                                        Dim miCal As String = String.Empty
                                        For Each MI In listMI
                                            If StockHelper.MICals.TryGetValue(MI.Code.Value, miCal) Then
                                                ' Unlike the validation code, this search does not
                                                ' stop at the first match: every matching contingent
                                                ' for every matching more-info record gets a flow.
                                                For Each myContingent As GStock.GContingent In StockHelper.ContingentList
                                                    If myContingent.CalendarCode.Value = miCal AndAlso myContingent.PeriodTypeCode.Value = MI.Info.Value Then
                                                        Dim aPeriodType As New GPeriodType
                                                        aPeriodType.Calendar_Code.Value = myContingent.CalendarCode.Value
                                                        aPeriodType.Calendar_Type = GData.GDeclaration.ECalendarType.MI
                                                        aPeriodType.CompanyCode.Value = myContingent.CalendarCompanyCode.Value
                                                        aPeriodType.Code.Value = myContingent.PeriodTypeCode.Value
                                                        Dim aPeriod As New GPeriod
                                                        If GGlobal.MyGData.FindPeriodWithDate(op.StartValidityDate, aPeriodType, aPeriod) Then
                                                            Dim signeQuantity As Integer = CShort(IIf(GGlobal.MyGSale.IsCancelOperation(op.OperationType), -1, 1)) * op.Quantity
                                                            Dim gcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.UserCode.Value, login.CompanyId)
                                                            Dim CDcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskCode.Value, login.CompanyId)
                                                            Dim CDModelcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskModelCode.Value, login.CompanyId)
                                                            myContingent.AddFlow(aPeriod.StartDate.Value, signeQuantity, gcode, CDcode, CDModelcode, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' The operation list is loaded again for the stock pass, after the contingent flows
            ' above have been booked.
            listOps = New List(Of GSale.GSOperation)
            If cashState.FindAllSOperationsFromTransactionEx(CInt(transaction.Id), GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.All, listOps) Then

                'Loops on each operation to Update Stock if the flow has not already been done
                For Each op As GSale.GSOperation In listOps
                    If StockHelper.IsStockEnabled Then
                        ' The same IsAlreadyStored check as AddProductOperation, so operations
                        ' already taken from stock there are not counted again.
                        If Not op.IsAlreadyStored.Value Then
                            Dim MyStock = StockHelper.StockList.FindItem(op.TicketCode.Value & CStr(op.TicketMinUnit))
                            If MyStock IsNot Nothing Then
                                Dim articleTicket As GStock.GArticleTicket = StockHelper.ArticleTicketList.FindItem(op.TicketCode.Value & CStr(op.TicketMinUnit))
                                ' Same sign rule as AddProductOperation: a normal sale gives -1
                                ' times the flow quantity, and a cancelling operation gives +1.
                                Dim signeQuantity As Short = CShort(IIf(Not GGlobal.MyGSale.IsCancelOperation(op.OperationType), -1, 1)) * CShort(articleTicket.GetSaleFlowQuantity(op.Quantity))
                                Dim isUpdateStockDone As Boolean = StockHelper.UpdateStock(MyStock, signeQuantity, login, op)
                                ' On success the operation is marked stored and updated, so later
                                ' passes over it skip the stock step.
                                If isUpdateStockDone Then
                                    op.IsAlreadyStored.Value = True
                                    op.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Clears only the pending stock flows; _FlowToAdd is left for the next validation to
        ''' clear.
        ''' </summary>
        Public Overrides Function CloseTransaction(login As LoginView, shift As ShiftView, transaction As TransactionView) As Services.ValidationView
            _tableFlowToRemove.Clear()
            Return New Services.ValidationView(True)
        End Function

    End Class

    ''' <summary>
    ''' Product additional data override that checks and books contingent capacity when a period
    ''' more-info attribute is attached to a sale operation.
    ''' </summary>
    Public Class GProductAdditionalDataService

        Inherits ProductAdditionalDataService
        Private Enum LocalizationEnum
            ContingentOverun
        End Enum
        ''' <summary>
        ''' Message domain 34 holds the contingent overrun text; ContingentOverun has value 0 inside
        ''' it.
        ''' </summary>
        Private Const _cLocalizationDomain As Integer = 34
        Private Shared _myInstance As GProductAdditionalDataService

        Private Function FindMessage(localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Same lazy single instance pattern as the other two services.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance() As GProductAdditionalDataService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GProductAdditionalDataService
                End If
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' Handles only the first product (productIndex = 1) with a non-null operation and
        ''' attribute. Any other call, a non-numeric id or an attribute type with no GMoreInfo goes
        ''' straight to the base class. Contingent flows are booked only in order mode None, for a
        ''' ListItemView value whose more-info code is mapped in MICals.
        ''' </summary>
        Public Overrides Function AddProductAttribute(login As CashDeskServices.LoginView, shift As CashDeskServices.ShiftView, transaction As CashDeskServices.TransactionView, productOperation As CashDeskServices.ProductOperationView, productIndex As Integer, attribute As Services.AttributeView) As Services.ValidationView
            If Not productOperation Is Nothing AndAlso productIndex = 1 AndAlso Not attribute Is Nothing Then

                Dim NumIDope As Double
                If Double.TryParse(productOperation.Id, NumIDope) Then
                    Dim aSOperation As New GSale.GSOperation

                    ' An unknown operation id returns an invalid result with the helper's
                    ' exception text, and the base class is not called.
                    If Not GGlobal.MyGSale.FindSOperation(NumIDope, aSOperation) Then
                        Return New Services.ValidationView(False, HelperModule.GetExceptionString)
                    End If

                    Dim gmoreInfo As GData.GMoreInfo = HelperModule.GetGMoreInfo(attribute.AttributeTypeId)
                    If gmoreInfo Is Nothing Then
                        Return MyBase.AddProductAttribute(login, shift, transaction, productOperation, productIndex, attribute)
                    End If
                    If StockHelper.IsContingentEnabled Then
                        Dim CalCode As String = String.Empty
                        If HelperModule.GetTransactionOrderMode(transaction) = HelperModule.OrderModeEnum.None Then
                            StockHelper.FillContingentList(aSOperation)
                            If StockHelper.ContingentList.Count > 0 AndAlso
                                Not StockHelper.MICals Is Nothing AndAlso
                                StockHelper.MICals.Count > 0 AndAlso
                                StockHelper.MICals.TryGetValue(gmoreInfo.Code.Value, CalCode) AndAlso
                                TypeOf attribute.Value Is Services.ListItemView Then

                                Dim myValue As Services.ListItemView = attribute.Value
                                Dim pendingFlows As New List(Of KeyValuePair(Of GStock.GContingent, Date))
                                ' The contingent quantity is the product quantity, made negative
                                ' for a cancelling operation. For example, a sale of 2 asks for 2
                                ' free places, while a cancellation of 2 gives -2, which passes
                                ' any check against a non-negative free count.
                                Dim qte As Integer = CShort(IIf(GGlobal.MyGSale.IsCancelOperation(aSOperation.OperationType), -1, 1)) * productOperation.Quantity
                                For Each myContingent As GStock.GContingent In StockHelper.ContingentList
                                    ' A contingent matches when its calendar is the one mapped
                                    ' from the attribute's more-info code. Its period type code
                                    ' must also equal the code taken from the chosen list item's
                                    ' id.
                                    If myContingent.CalendarCode.Value = CalCode AndAlso myContingent.PeriodTypeCode.Value = GGBasic.GetCodeFromId(myValue.Id).Value Then
                                        Dim aPeriodType As New GData.GPeriodType
                                        aPeriodType.Calendar_Code.Value = myContingent.CalendarCode.Value
                                        aPeriodType.Calendar_Type = GData.GDeclaration.ECalendarType.MI
                                        aPeriodType.CompanyCode.Value = myContingent.CalendarCompanyCode.Value
                                        aPeriodType.Code.Value = myContingent.PeriodTypeCode.Value
                                        Dim aPeriod As New GData.GPeriod

                                        If GGlobal.MyGData.FindPeriodWithDate(aSOperation.StartValidityDate, aPeriodType, aPeriod) Then
                                            ' GetFree is read at the start of the period that
                                            ' holds the operation's start validity date. For
                                            ' example, asking for 3 with 2 free rejects the
                                            ' attribute and names that contingent's label.
                                            If qte <= myContingent.GetFree(aPeriod.StartDate.Value) Then
                                                pendingFlows.Add(New KeyValuePair(Of GStock.GContingent, Date)(myContingent, aPeriod.StartDate.Value))
                                            Else
                                                ' No flow is booked until every matching
                                                ' contingent has been checked for room.
                                                Return New Services.ValidationView(False, FindMessage(LocalizationEnum.ContingentOverun) & " (" & myContingent.Label.Value & ")")
                                            End If
                                        End If
                                    End If
                                Next
                                ' Flows are booked only after the loop has checked every matching
                                ' contingent, so a rejection leaves no partial bookings. Each flow
                                ' records the current user, cash desk and cash desk model under
                                ' the login company.
                                For Each pending As KeyValuePair(Of GStock.GContingent, Date) In pendingFlows
                                    Dim gcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.UserCode.Value, login.CompanyId)
                                    Dim CDcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskCode.Value, login.CompanyId)
                                    Dim CDModelcode As New GBasic.GCodeAndCompany(GGlobal.MyGSale.SCashState.CashDeskModelCode.Value, login.CompanyId)
                                    pending.Key.AddFlow(pending.Value, qte, gcode, CDcode, CDModelcode, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            ' The base class records the attribute after any contingent flows have been booked.
            Return MyBase.AddProductAttribute(login, shift, transaction, productOperation, productIndex, attribute)
        End Function

    End Class

End Namespace
