Imports GDCBlock.GDeclaration
Imports GBasic.GGBasic

Namespace StockFeature
Module StockHelper
    Dim initOK As Boolean = False 'to check init
    Dim _isStockEnabled As Boolean = False  'to check if the stock feature is on
    Dim _articleTicketList As New GBasic.GGenericCollection(Of GStock.GArticleTicket) 'contains all the stockticket related to my owner
    Dim _stockList As New GStock.GCollectionGStock 'contains all the stock related to my owner

    'Boolean to know if there are contingent linked to the owner
    Dim _IsContingentEnabled As Boolean

    Dim _ContingentList As New List(Of GStock.GContingent)

    ''' <summary>
    ''' Tell you if the stock feature is enabled for your account
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property IsStockEnabled() As Boolean
        Get
            ' This is re-read on every access, so stock counts as off while the stock server is
            ' disconnected, even after a successful init.
            Return _isStockEnabled AndAlso GStock.GGStock.GetServerManager.IsConnected
        End Get
    End Property
    ''' <summary>
    ''' list of single ticket products subject to stock managment (all prices are included)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ArticleTicketList() As GBasic.GGenericCollection(Of GStock.GArticleTicket)
        Get
            Return _articleTicketList
        End Get
    End Property
    ''' <summary>
    ''' List of Stocks for each branched warehouse
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property StockList() As GStock.GCollectionGStock
        Get
            Return _stockList
        End Get
    End Property
    ''' <summary>
    ''' get the list of contingent
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ContingentList() As List(Of GStock.GContingent)
        Get
            Return _ContingentList
        End Get
    End Property
    ''' <summary>
    ''' Indicate if contingent management is enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Friend ReadOnly Property IsContingentEnabled() As Boolean
        Get
            ' Like IsStockEnabled, this depends on the live server connection as well as on what
            ' init found.
            Return _IsContingentEnabled AndAlso GStock.GGStock.GetServerManager.IsConnected
        End Get
    End Property
    ''' <summary>
    ''' init all the stock related things
    ''' </summary>
    ''' <param name="login"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function InitStockHelper(login As Skidata.CashDeskServices.LoginView) As Boolean
        If initOK Then Return True 'already init done , so exit

        Dim initSuccess As Boolean = True

        'watch up to see if the stock feature is on or not
        _isStockEnabled = False
        ' The flag is cleared first, so every early return below leaves the stock feature off.
        Dim csh = GCashDeskService.HelperModule.GetGCashier(login.UserId)
        ' A missing cashier is the only case reported as a failure before the stock module is
        ' touched.
        If csh Is Nothing Then Return False

        ' A cashier without the SSTK right is not an error. Init reports success and stock stays
        ' disabled.
        If Not csh.Allow("SSTK") Then Return True

        'now we know that stock are used, so we can init the module
        initSuccess = GStock.GGStock.Init()
        ' If GGStock.Init fails, neither stocks nor contingents are loaded and both features stay
        ' off.
        If initSuccess Then
            'For now , we suppose that stock access needs only the stock right


            'Try to loading the stocks and the list of article ticket managed in stock
            'mandatory: we need to know if there are some single ticket products linked to the owner

            _isStockEnabled = GStock.GGStock.GetPreferedStockList(New GStock.GOwner(New GBasic.GBString(login.CompanyId), _
                                                                                    New GBasic.GBString(login.CompanyId), _
                                                                                    GetCodeFromId(login.SaleProfileId), _
                                                                                    New GBasic.GBString(login.CompanyId), _
                                                                                    GGCashDeskService.MyInstance.CashDesk.Code, _
                                                                                    GetCodeFromId(login.UserId)), _
                                                                  _articleTicketList, _stockList) AndAlso _stockList.Count > 0

            'Try to loading the contingent list of the owner branch. (Fill the list)
            'mandatory: we need to know if there are some contingent linked to the branch

            _IsContingentEnabled = GStock.GGStock.AreContingentManaged(New GBasic.GBString(login.CompanyId))
            ' MICals is built only when contingents are managed. Otherwise it remains Nothing.
            If _IsContingentEnabled Then
                'Create dictionnary to avoid Database request in loop
                MakeCalendarMoreInfoDico(login.CompanyId)
            End If
        End If

        ' The result reflects only GGStock.Init. A failed or empty stock load still returns True,
        ' but leaves IsStockEnabled False.
        initOK = initSuccess
        Return initSuccess
    End Function

    ''' <summary>
    ''' update stock for a specific product
    ''' </summary>
    ''' <param name="stock">the corresponding product stock</param>
    ''' <param name="Quantity">the quantity to add(>0) or remove (&lt;0)</param>
    ''' <remarks></remarks>
    Friend Function UpdateStock(stock As GStock.GStock, Quantity As Integer, login As Skidata.CashDeskServices.LoginView, SOperation As GSale.GSOperation) As Boolean
        'for these operation types, we don't update stock, but the stock is automatically updated when we cancel or validate.
        If SOperation.OperationType = GSale.GDeclaration.EOperation.cTKSCancelATicket Or _
            SOperation.OperationType = GSale.GDeclaration.EOperation.cTKSReplaceTicket Or _
            SOperation.OperationType = GSale.GDeclaration.EOperation.cTKSTicketAfterReplace Or _
            SOperation.OperationType = GSale.GDeclaration.EOperation.TicketAfterCancel Then
            ' No flow is written for these operation types, and True is returned so the caller
            ' carries on normally.
            Return True
        End If

        Dim newflow As New GStock.GFlow

        With newflow
            .CompanyCode.Value = stock.CompanyCode.Value
            .Stock_CompanyCode.Value = stock.CompanyCode.Value
            .Stock_Code.Value = stock.Code.Value
            .Type = GStock.GDeclaration.EFlowType.cStockFLow_Sale
            ' A positive quantity adds to the stock and a negative one removes from it.
            .Quantity = Quantity
            .InternalRef = GGlobal.MyGBasic.InternalRef
            .InsertUserCode.Value = GGlobal.MyGSale.SCashState.UserCode.Value
            .InsertCashDeskCode.Value = GGCashDeskService.MyInstance.CashDesk.Code.Value

            ' Transmit the CashDeskCompanyCode to update Flow on Linked Stock
            .InsertCashDeskCompanyCode.Value = login.CompanyId
            .InsertCashDeskModelCode.Value = GBasic.GGBasic.GetCodeFromId(login.SaleProfileId).Value
            .InsertCashDeskModelCompanyCode.Value = login.CompanyId

            .InsertCompanyCode.Value = login.CompanyId
        End With

        Return stock.AddNewFlow(newflow, False)
    End Function

    ''' <summary>
    ''' Fill the contingent list related to the given product operation and news stock managment informations
    ''' </summary>
    ''' <param name="login"></param>
    ''' <param name="prodView"></param>
    ''' <remarks></remarks>
    Friend Sub FillContingentList(login As Skidata.CashDeskServices.LoginView, transaction As Skidata.CashDeskServices.TransactionView, prodView As Skidata.CashDeskServices.ProductOperationView)
        'Set up the context 
        _ContingentList.Clear()

        'tell to know if there is some contingent linked to the product
        Dim usage As New GBasic.GTicketCodeUsage

        ' The list is cleared before these checks, so an early exit leaves it empty rather than
        ' holding the previous product's contingents.
        If prodView Is Nothing Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(prodView.ProductId) Then
            Exit Sub
        End If

        usage.Code = GBasic.GGBasic.GetCodeFromId(prodView.ProductId).Value
        usage.CompanyCode = login.CompanyId
        usage.Usage = GBasic.GGBasic.GetValidityUnitFromId(prodView.ProductId)

        Dim grplist = GGlobal.MyGData.GetGroupFromTicket(usage, GData.GDeclaration.EGroupTypeCode.cGTSCurrent)

        If grplist Is Nothing OrElse grplist.Count = 0 Then
            Exit Sub
        End If

        Dim PriceGrp As New GBasic.GCodeAndCompany(GBasic.GGBasic.GetCodeFromId(prodView.PriceCategoryId).Value, GBasic.GGBasic.GetCompanyCodeFromId(prodView.PriceCategoryId).Value)
        Dim contractCustCode As GBasic.GCodeAndCompany
        ' Without a B2B customer, an empty code and company is passed, so contingents are matched
        ' without a contract customer.
        If Not String.IsNullOrEmpty(transaction.B2BCustomerId) Then
            contractCustCode = New GBasic.GCodeAndCompany(GBasic.GGBasic.GetCodeFromId(transaction.B2BCustomerId).Value, GBasic.GGBasic.GetCompanyCodeFromId(transaction.B2BCustomerId).Value)
        Else
            contractCustCode = New GBasic.GCodeAndCompany
        End If

        'check if group or product have a contingent linked (take only a minimum to show first error)
        For Each grp In grplist

            Dim contList As List(Of GStock.GContingent) = Nothing
            ' Contingents from every group are appended in turn, and duplicates across groups are
            ' not filtered out.
            If GStock.GGStock.IsProductInContingent(New GBasic.GCodeAndCompany(grp.Code.Value, grp.CompanyCode.Value), contractCustCode, PriceGrp, contList) Then
                _ContingentList.AddRange(contList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Specific treatment for transaction updating
    ''' Fill the contingent list related to the given product operation and news stock managment informations
    ''' </summary>
    ''' <param name="sope"></param>
    ''' <remarks></remarks>
    Friend Sub FillContingentList(sope As GSale.GSOperation)
        'Set up the context 
        _ContingentList.Clear()

        'tell to know if there is some contingent linked to the product
        Dim usage As New GBasic.GTicketCodeUsage

        If sope Is Nothing Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(sope.TicketCode.Value) Then
            Exit Sub
        End If

        usage.Code = sope.TicketCode.Value
        usage.CompanyCode = sope.TicketCompanyCode.Value
        usage.Usage = sope.TicketMinUnit

        Dim grplist = GGlobal.MyGData.GetGroupFromTicket(usage, GData.GDeclaration.EGroupTypeCode.cGTSCurrent)

        If grplist Is Nothing OrElse grplist.Count = 0 Then
            Exit Sub
        End If

        ' In this overload the price group and contract customer take the operation's company
        ' code. The other overload takes the company from each id.
        Dim PriceGrp As New GBasic.GCodeAndCompany(sope.PriceGroupCode.Value, sope.CompanyCode.Value)
        Dim contractCustCode As GBasic.GCodeAndCompany
        If Not String.IsNullOrEmpty(sope.ContractCustomerCode.Value) Then
            contractCustCode = New GBasic.GCodeAndCompany(sope.ContractCustomerCode.Value, sope.CompanyCode.Value)
        Else
            contractCustCode = New GBasic.GCodeAndCompany
        End If


        'check if group or product have a contingent linked (take only a minimum to show first error)
        For Each grp In grplist
            Dim contList As List(Of GStock.GContingent) = Nothing
            If GStock.GGStock.IsProductInContingent(New GBasic.GCodeAndCompany(grp.Code.Value, grp.CompanyCode.Value), contractCustCode, PriceGrp, contList) Then
                _ContingentList.AddRange(contList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Indicate if one of the contingents of the list is based on a MoreInfo calendar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function DoesContingentWorkWithPerformance() As Boolean
        ' With no contingents there is no performance calendar to report.
        If _ContingentList.Count = 0 Then
            Return False
        End If

        For Each cont In _ContingentList
            If cont.CalendarType = GData.GDeclaration.ECalendarType.cCLTMoreInfo Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Retrieves contingents depending of calendar type
    ''' </summary>
    ''' <param name="StartValidity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function getcontingent(StartValidity As DateTime) As GStock.GContingent
        ' Callers must fill the contingent list first, because an empty list throws here. Only the
        ' first contingent's calendar type decides the branch. Any type other than Immediate is
        ' looked up as a Period calendar.
        If _ContingentList(0).CalendarType = GData.GDeclaration.ECalendarType.cCLTImmediate Then
            Return _ContingentList(0)
        Else
            Dim cal = New GData.GCalendar
            If GGlobal.MyGData.FindCalendar(_ContingentList(0).CalendarCompanyCode, _ContingentList(0).CalendarCode, GData.GDeclaration.ECalendarType.cCLTPeriod, cal) Then
                Dim pt = New GData.GPeriodType
                If cal.FindPeriodType(New GBasic.GBDate(StartValidity), pt) Then
                    For Each cont In _ContingentList
                        If cont.PeriodTypeCode.Value = pt.Code.Value Then
                            Return cont
                        End If
                    Next
                End If
            End If
        End If

        ' Nothing is returned when the calendar, the period type of the date, or a contingent with
        ' that period type is not found.
        Return Nothing
    End Function

    ''' <summary>
    ''' FlowDate is based on a contingent (either on Immediate or Period)
    ''' This function returns the contingent start date based on the validity date of the ticket
    ''' </summary>
    ''' <param name="cont">is the contingent used</param>
    ''' <param name="ValidityDate">Validity date of ticket</param>
    ''' <param name="FlowDate">contingent start date based on the validity date of the ticket</param>
    ''' <returns>True if contingent start date determined</returns>
    ''' <remarks></remarks>
    Public Function GetFlowDate(cont As GStock.GContingent, ValidityDate As DateTime, ByRef FlowDate As DateTime) As Boolean
        ' Immediate Contingent
        If cont.CalendarType = GData.GDeclaration.ECalendarType.cCLTImmediate Then
            ' Immediate Contingent : the Flow Date is the validity date of the ticket
            FlowDate = ValidityDate
            ' The full DateTime is copied, including its time part.
            Return True
        End If

        ' Period based Contingent
        If cont.CalendarType = GData.GDeclaration.ECalendarType.cCLTPeriod Then
            ' Period Type Contingent : the Flow Date is the start date of the current period 
            Dim MyGPer As New GData.GPeriod

            Dim MyPeriodType = New GData.GPeriodType
            With MyPeriodType
                .Calendar_Code.Value = cont.CalendarCode.Value
                .Calendar_Type = GData.GDeclaration.ECalendarType.cCLTPeriod
                .Code.Value = cont.PeriodTypeCode.Value
                .CompanyCode.Value = cont.CalendarCompanyCode.Value
            End With

            ' The flow date is the start of the period that contains the validity date. A validity
            ' date in the middle of a period yields that period's first day.
            If GGlobal.MyGData.FindPeriodWithDate(New GBasic.GBDate(ValidityDate), MyPeriodType, MyGPer) Then
                FlowDate = MyGPer.StartDate.Value
                Return True
            End If

        End If
        ' A MoreInfo-based contingent, or a date outside every period, returns False and leaves
        ' FlowDate unchanged.
        Return False
    End Function

    ''' <summary>
    ''' This stays Nothing until at least one MoreInfo calendar matches a contingent, so readers of
    ''' MICals must handle Nothing.
    ''' </summary>
    Dim _MICals As Dictionary(Of String, String)
    Friend ReadOnly Property MICals As Dictionary(Of String, String)
        Get
            Return _MICals
        End Get
    End Property

    'For optimisation, fill a dictionary with Code MoreInfo and the associated CodeCalendar 
    Public Sub MakeCalendarMoreInfoDico(CompanyCode As String)
        Dim conts = GStock.GGStock.GetAllContingents(New GBasic.GBString(CompanyCode))
        ' When the company has no contingents, the dictionary is neither created nor changed.
        If conts IsNot Nothing AndAlso conts.Count <> 0 Then
            Dim miList As New List(Of GData.GMoreInfo)
            If GGlobal.MyGData.FindAllMoreInfo(New GBasic.GBString(CompanyCode), miList) Then
                For Each mi In miList
                    If mi.MIType = GData.GDeclaration.EMoreInfoType.cMITCalendar Then
                        For Each cont As GStock.GContingent In conts
                            ' The key is the MoreInfo code and the value is its list code, which
                            ' equals the calendar code of the contingent.
                            If cont.CalendarType = GData.GDeclaration.ECalendarType.cCLTMoreInfo AndAlso cont.CalendarCode.Value = mi.InfoListCode.Value Then
                                If _MICals Is Nothing Then
                                    _MICals = New Dictionary(Of String, String)
                                End If
                                ' Add throws on an existing key. The same MoreInfo code must not
                                ' be met twice, and the method must not run again on a filled
                                ' dictionary.
                                _MICals.Add(mi.Code.Value, mi.InfoListCode.Value)
                                ' This stops at the first matching contingent, so each MoreInfo
                                ' entry is added at most once per pass.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fill the capacity object with the needed value to increase/decrease the contingent flow
    ''' </summary>
    ''' <param name="cont">The used contingent</param>
    ''' <param name="startdate">The flow date to save</param>
    ''' <param name="soper">The sale operation possibly cancelled</param>
    ''' <returns>The filled capacity</returns>
    ''' <remarks></remarks>
    Public Function FillCapacity(cont As GStock.GContingent, startdate As DateTime, soper As GSale.GSOperation) As GStock.GCapacity
        ' Define the flow to save for the contingent
        Dim capacity = New GStock.GCapacity
        With capacity
            .CompanyCode.Value = cont.CompanyCode.Value
            .ContingentCode.Value = cont.Code.Value
            .ContingentCompanyCode.Value = cont.CompanyCode.Value
            .FlowDate.Value = startdate
            ' Cash desk, user and company come from the current cash state, not from a login as in
            ' UpdateStock.
            .InsertCashDeskCode.Value = GGlobal.MyGSale.SCashState.CashDeskCode.Value
            .InsertCashDeskCompanyCode.Value = GGlobal.MyGSale.SCashState.CompanyCode.Value
            .InsertCashDeskModelCode.Value = GGlobal.MyGSale.SCashState.CashDeskModelCode.Value
            .InsertCashDeskModelCompanyCode.Value = GGlobal.MyGSale.SCashState.CompanyCode.Value
            .InsertCompanyCode.Value = GGlobal.MyGSale.SCashState.CompanyCode.Value
            .InsertUserCode.Value = GGlobal.MyGSale.SCashState.UserCode.Value
            ' A cancel gives places back and a sale takes them. For example, selling 3 gives -3,
            ' and cancelling those 3 gives +3.
            .Quantity = CShort(IIf(GGlobal.MyGSale.IsCancelOperation(soper.OperationType), 1, -1)) * soper.Quantity
            .InternalRef = GGlobal.MyGBasic.InternalRef()
        End With
        Return capacity
    End Function

End Module
End Namespace
