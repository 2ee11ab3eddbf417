' Stand-in for the maker's GStock library: the stock server. It keeps in the store "GStock" the
' stocks and the articles (single ticket products) they hold, the flows it was sent, the
' contingents (capacity a flow date for a product group, price group and B2B customer) and their
' capacity flows, and answers the free places from them. The server can go down (a test sets
' GGStock.GetServerManager.ServerDown): the link is lost at the next call that reaches it, and the
' library takes it again itself once the server is up.
Imports GBasic

Namespace GStock

    Public Class GGStock
        Friend Const StoreName As String = "GStock"
        Private Shared ReadOnly _serverManager As New GStockServerManager
        Private Shared _depth As Integer
        Private Shared _failed As Boolean

        Public Shared Function GetServerManager() As GStockServerManager
            Return _serverManager
        End Function

        ''' <summary>
        ''' Opens the store and links to the server; False when the server is down.
        ''' </summary>
        Public Shared Function Init() As Boolean
            Try
                GStore.Open(StoreName)
                _depth = 0
                _failed = False
                Return _serverManager.Reconnect()
            Catch ex As Exception
                Dim gb = New GBGlobal().GB
                gb.Error.InitWithException(ex, "GGStock", "Init")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Opens a transaction: the flows are kept until the outermost EndTransaction.
        ''' </summary>
        Public Shared Function BeginTransaction() As Boolean
            _depth += 1
            Return True
        End Function

        ''' <summary>
        ''' Closes a transaction. The outermost one writes the store, unless one of the nested ones
        ''' was ended with False or the server went down: then every flow since Begin is dropped.
        ''' </summary>
        Public Shared Function EndTransaction(ByVal commit As Boolean) As Boolean
            If _depth = 0 Then Return True
            If Not commit Then _failed = True
            _depth -= 1
            If _depth > 0 Then Return True
            Dim store = GStore.Get(StoreName)
            Dim ok = _failed OrElse _serverManager.CheckLink("GGStock", "EndTransaction")
            If ok AndAlso Not _failed Then store.Commit() Else store.Rollback()
            _failed = False
            Return ok
        End Function

        ''' <summary>
        ''' Writes the store when asked and no transaction is open.
        ''' </summary>
        Friend Shared Function Save(ByVal commit As Boolean) As Boolean
            If commit AndAlso _depth = 0 Then GStore.Get(StoreName).Commit()
            Return True
        End Function

        ''' <summary>
        ''' The stocks an owner sells from, and their articles, both keyed by ticket code followed
        ''' by validity unit. Where an article lies in several stocks, the stock of the owner's cash
        ''' desk wins over the stock of its cash desk model, and that one over a stock for all.
        ''' </summary>
        Public Shared Function GetPreferedStockList(ByVal owner As GOwner, ByRef articleTickets As GGenericCollection(Of GArticleTicket), ByRef stocks As GCollectionGStock) As Boolean
            If articleTickets Is Nothing Then articleTickets = New GGenericCollection(Of GArticleTicket)
            If stocks Is Nothing Then stocks = New GCollectionGStock
            articleTickets.Clear()
            stocks.Clear()
            Dim probe As New GArticleTicket
            If Not probe.Linked("GetPreferedStockList") Then Return False
            Dim scores As New Dictionary(Of String, Integer)
            For Each article In probe.All(owner.CompanyCode)
                Dim stock As New GStock
                If Not stock.Find(owner.CompanyCode, article.Stock_Code) Then Continue For
                Dim score = stock.OwnerScore(owner)
                Dim key = article.TicketCode.Value & CStr(article.Usage)
                Dim best As Integer
                If score < 0 OrElse (scores.TryGetValue(key, best) AndAlso best >= score) Then Continue For
                scores(key) = score
                articleTickets.Add(article, key)
                stocks.Add(stock, key)
            Next
            Return True
        End Function

        Public Shared Function AreContingentManaged(ByVal companyCode As GBString) As Boolean
            Dim contingents = GetAllContingents(companyCode)
            Return contingents IsNot Nothing AndAlso contingents.Count > 0
        End Function

        ''' <summary>
        ''' The contingents of a company; Nothing when the server is not reached.
        ''' </summary>
        Public Shared Function GetAllContingents(ByVal companyCode As GBString) As List(Of GContingent)
            Dim probe As New GContingent
            If Not probe.Linked("GetAllContingents") Then Return Nothing
            Return probe.All("CompanyCode", companyCode)
        End Function

        ''' <summary>
        ''' The contingents of a product group; a contingent without a price group or B2B customer
        ''' holds for all of them.
        ''' </summary>
        Public Shared Function IsProductInContingent(ByVal group As GCodeAndCompany, ByVal contractCustomer As GCodeAndCompany, ByVal priceGroup As GCodeAndCompany, ByRef contingents As List(Of GContingent)) As Boolean
            Dim probe As New GContingent
            contingents = New List(Of GContingent)
            If Not probe.Linked("IsProductInContingent") Then Return False
            For Each contingent In probe.All("Group_CompanyCode", group.CompanyCode, "Group_Code", group.Code)
                If contingent.HoldsFor(contingent.PriceGroup_CompanyCode, contingent.PriceGroup_Code, priceGroup) AndAlso
                   contingent.HoldsFor(contingent.ContractCustomer_CompanyCode, contingent.ContractCustomer_Code, contractCustomer) Then contingents.Add(contingent)
            Next
            Return contingents.Count > 0
        End Function
    End Class

    ''' <summary>
    ''' The link to the stock server, as the on-line view shows it.
    ''' </summary>
    Public Class GStockServerManager
        Implements GBasic.IServerManager
        Private _connected As Boolean

        ''' <summary>
        ''' The state of the server itself. A test sets it to take the server down; IsConnected
        ''' turns False at the next call that reaches the server (a flow, a free count ...), and True
        ''' again at the first status read or call once the server is up.
        ''' </summary>
        Public Property ServerDown As Boolean

        Public ReadOnly Property IsConnected As Boolean Implements GBasic.IServerManager.IsConnected
            Get
                If Not _connected Then _connected = Not ServerDown
                Return _connected
            End Get
        End Property

        Public ReadOnly Property Name As String Implements GBasic.IServerManager.Name
            Get
                Return GGStock.StoreName
            End Get
        End Property

        Public Function Reconnect() As Boolean Implements GBasic.IServerManager.Reconnect
            Return CheckLink("GStockServerManager", "Reconnect")
        End Function

        Public Function TestConnection(ByVal updateStatus As Boolean) As Boolean Implements GBasic.IServerManager.TestConnection
            If updateStatus Then _connected = Not ServerDown
            Return Not ServerDown
        End Function

        Friend Function CheckLink(ByVal className As String, ByVal methodName As String) As Boolean
            _connected = Not ServerDown
            If _connected Then Return True
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString("Stock server not connected", GBasic.GDeclaration.EErrorLevel.error, className, methodName, "")
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A record of the stock server: every call needs the link.
    ''' </summary>
    Public MustInherit Class GStockRecord
        Inherits GRecord

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGStock.StoreName
            End Get
        End Property

        Friend Function Linked(ByVal methodName As String) As Boolean
            Return GGStock.GetServerManager().CheckLink(TableName, methodName)
        End Function

        Protected Function Insert(ByVal commit As Boolean) As Boolean
            Return Linked("AddNew") AndAlso StoreAdd(False) AndAlso GGStock.Save(commit)
        End Function
    End Class

    ''' <summary>
    ''' A stock (warehouse); CashDeskModelCode and CashDeskCode, when set, keep it for one cash
    ''' desk model or cash desk.
    ''' </summary>
    Public Class GStock
        Inherits GStockRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public CashDeskModelCode As New GBString
        Public CashDeskCode As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return Linked("Find") AndAlso StoreFind("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' How closely the stock is meant for the owner: -1 not for it, 0 for all, 1 its cash desk
        ''' model, 2 its cash desk, 3 both.
        ''' </summary>
        Friend Function OwnerScore(ByVal owner As GOwner) As Integer
            If CashDeskCode.Value <> "" AndAlso CashDeskCode.Value <> owner.CashDeskCode.Value Then Return -1
            If CashDeskModelCode.Value <> "" AndAlso CashDeskModelCode.Value <> owner.CashDeskModelCode.Value Then Return -1
            Return If(CashDeskCode.Value <> "", 2, 0) + If(CashDeskModelCode.Value <> "", 1, 0)
        End Function

        ''' <summary>
        ''' Sends a flow of this stock to the server.
        ''' </summary>
        Public Function AddNewFlow(ByVal flow As GFlow, ByVal commit As Boolean) As Boolean
            flow.Stock_CompanyCode.Value = CompanyCode.Value
            flow.Stock_Code.Value = Code.Value
            flow.FlowDate.Value = Date.Now
            Return flow.AddNew(commit)
        End Function
    End Class

    Public Class GCollectionGStock
        Inherits GGenericCollection(Of GStock)
    End Class

    ''' <summary>
    ''' A single ticket product held in a stock: a sale of one takes FlowQuantity units.
    ''' </summary>
    Public Class GArticleTicket
        Inherits GStockRecord
        Public CompanyCode As New GBString
        Public TicketCode As New GBString
        Public Usage As Short
        Public Stock_Code As New GBString
        Public FlowQuantity As Short = 1

        Friend Function All(ByVal companyCode As GBString) As List(Of GArticleTicket)
            Return StoreFindAll(Of GArticleTicket)("CompanyCode", companyCode)
        End Function

        ''' <summary>
        ''' The stock units a sale of quantity products takes.
        ''' </summary>
        Public Function GetSaleFlowQuantity(ByVal quantity As Integer) As Short
            Return CShort(FlowQuantity * quantity)
        End Function
    End Class

    ''' <summary>
    ''' A move of a stock: negative takes units out, positive puts them back.
    ''' </summary>
    Public Class GFlow
        Inherits GStockRecord
        Public CompanyCode As New GBString
        Public InternalRef As Double
        Public Stock_CompanyCode As New GBString
        Public Stock_Code As New GBString
        Public Type As GDeclaration.EFlowType
        Public Quantity As Integer
        Public FlowDate As New GBDate
        Public InsertCompanyCode As New GBString
        Public InsertUserCode As New GBString
        Public InsertCashDeskCompanyCode As New GBString
        Public InsertCashDeskCode As New GBString
        Public InsertCashDeskModelCompanyCode As New GBString
        Public InsertCashDeskModelCode As New GBString

        Friend Function AddNew(ByVal commit As Boolean) As Boolean
            Return Insert(commit)
        End Function
    End Class

    ''' <summary>
    ''' A contingent: Capacity places a flow date for the products of a group, limited to a price
    ''' group and a B2B customer when those are set. Its flow dates come from its calendar.
    ''' </summary>
    Public Class GContingent
        Inherits GStockRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public Capacity As Integer
        Public CalendarCompanyCode As New GBString
        Public CalendarCode As New GBString
        Public CalendarType As GData.GDeclaration.ECalendarType
        Public PeriodTypeCode As New GBString
        Public Group_CompanyCode As New GBString
        Public Group_Code As New GBString
        Public PriceGroup_CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString

        Friend Function All(ParamArray criteria() As Object) As List(Of GContingent)
            Return StoreFindAll(Of GContingent)(criteria)
        End Function

        Friend Function HoldsFor(ByVal companyCode As GBString, ByVal code As GBString, ByVal wanted As GCodeAndCompany) As Boolean
            Return code.Value = "" OrElse (wanted IsNot Nothing AndAlso code.Value = wanted.Code AndAlso companyCode.Value = wanted.CompanyCode)
        End Function

        ''' <summary>
        ''' The places left on a flow date: the capacity less the places its flows hold.
        ''' </summary>
        Public Function GetFree(ByVal flowDate As Date) As Integer
            Dim probe As New GCapacity
            If Not probe.Linked("GetFree") Then Return 0
            Dim held As Integer
            For Each flow In probe.All(CompanyCode, Code)
                If flow.FlowDate.Value.Date = flowDate.Date Then held += flow.Quantity
            Next
            Return Capacity - held
        End Function

        ''' <summary>
        ''' Books places on a flow date (a negative quantity gives them back).
        ''' </summary>
        Public Function AddFlow(ByVal flowDate As Date, ByVal quantity As Integer, ByVal user As GCodeAndCompany, ByVal cashDesk As GCodeAndCompany, ByVal cashDeskModel As GCodeAndCompany, ByVal commit As Boolean) As Boolean
            Dim flow As New GCapacity
            With flow
                .CompanyCode.Value = CompanyCode.Value
                .ContingentCompanyCode.Value = CompanyCode.Value
                .ContingentCode.Value = Code.Value
                .FlowDate.Value = flowDate
                .Quantity = quantity
                .InternalRef = New GBGlobal().GB.InternalRef()
                .InsertCompanyCode.Value = user.CompanyCode
                .InsertUserCode.Value = user.Code
                .InsertCashDeskCompanyCode.Value = cashDesk.CompanyCode
                .InsertCashDeskCode.Value = cashDesk.Code
                .InsertCashDeskModelCompanyCode.Value = cashDeskModel.CompanyCode
                .InsertCashDeskModelCode.Value = cashDeskModel.Code
            End With
            Return flow.AddNew(commit)
        End Function
    End Class

    ''' <summary>
    ''' A flow of a contingent: the places it holds on its flow date (negative gives places back).
    ''' </summary>
    Public Class GCapacity
        Inherits GStockRecord
        Public CompanyCode As New GBString
        Public InternalRef As Double
        Public ContingentCompanyCode As New GBString
        Public ContingentCode As New GBString
        Public FlowDate As New GBDate
        Public Quantity As Integer
        Public InsertCompanyCode As New GBString
        Public InsertUserCode As New GBString
        Public InsertCashDeskCompanyCode As New GBString
        Public InsertCashDeskCode As New GBString
        Public InsertCashDeskModelCompanyCode As New GBString
        Public InsertCashDeskModelCode As New GBString

        Friend Function All(ByVal companyCode As GBString, ByVal contingentCode As GBString) As List(Of GCapacity)
            Return StoreFindAll(Of GCapacity)("ContingentCompanyCode", companyCode, "ContingentCode", contingentCode)
        End Function

        Public Function AddNew(ByVal commit As Boolean) As Boolean
            Return Insert(commit)
        End Function
    End Class

    ''' <summary>
    ''' Who sells: company, cash desk model, cash desk and user.
    ''' </summary>
    Public Class GOwner
        Public CompanyCode As GBString
        Public CashDeskModelCompanyCode As GBString
        Public CashDeskModelCode As GBString
        Public CashDeskCompanyCode As GBString
        Public CashDeskCode As GBString
        Public UserCode As GBString

        Public Sub New(ByVal companyCode As GBString, ByVal cashDeskModelCompanyCode As GBString, ByVal cashDeskModelCode As GBString,
                       ByVal cashDeskCompanyCode As GBString, ByVal cashDeskCode As GBString, ByVal userCode As GBString)
            Me.CompanyCode = companyCode
            Me.CashDeskModelCompanyCode = cashDeskModelCompanyCode
            Me.CashDeskModelCode = cashDeskModelCode
            Me.CashDeskCompanyCode = cashDeskCompanyCode
            Me.CashDeskCode = cashDeskCode
            Me.UserCode = userCode
        End Sub
    End Class

End Namespace

Namespace GStock.GDeclaration

    Public Enum EFlowType
        cStockFLow_Sale = 0
        OUT = 1
    End Enum

End Namespace
