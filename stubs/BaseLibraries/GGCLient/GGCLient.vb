' Stand-in for the maker's GGCLient library: the customer server (CRM) seen from the cash desk.
' Customers, their families, badges and miles, the orders and quotes with their lines, line
' more-infos and payments are records of the store "GGCLient" (one table a record class), opened at
' Init and written back on commit. The server can go down (ServerDown): the link notices it at the
' next call, and Reconnect or TestConnection(True) finds it again.
Imports System.Data
Imports System.IO
Imports GBasic

Namespace GGCLient

    Public Class GGCGlobal
        Friend Shared ReadOnly Instance As New GGGCLient

        ''' <summary>
        ''' One GGGCLient for the whole process.
        ''' </summary>
        Public ReadOnly Property GGC As GGGCLient
            Get
                Return Instance
            End Get
        End Property
    End Class

    Public Class GGGCLient
        Implements GBasic.IServerManager
        Friend Const StoreName As String = "GGCLient"
        Private _connected As Boolean
        Private _depth As Integer
        Private _failed As Boolean

        ''' <summary>
        ''' The order settings of the server: the first row of the table GCConfig.
        ''' </summary>
        Public Property CConfig As New GCConfig

        ''' <summary>
        ''' The state of the server itself. A test sets it to take the server down; the link
        ''' (IsConnected) is lost at the next call that reaches the server.
        ''' </summary>
        Public Property ServerDown As Boolean

        ''' <summary>
        ''' The client and badge of the ticket being printed (UpdateClientInfoToEdit,
        ''' UpdateBadgeHistoInfoToEdit).
        ''' </summary>
        Public Property ClientToEdit As GClient
        Public Property BadgeHistoToEdit As GBadgeHisto

        Public Property DSN As String = StoreName

        ''' <summary>
        ''' The folder of the client photos, one "&lt;client code&gt;.jpg" a client.
        ''' </summary>
        Public Property PathPhoto As String = ""

        Public ReadOnly Property GClientPhotoPath As String
            Get
                Return PathPhoto
            End Get
        End Property

        Public ReadOnly Property Name As String Implements GBasic.IServerManager.Name
            Get
                Return StoreName
            End Get
        End Property

        Public ReadOnly Property IsConnected As Boolean Implements GBasic.IServerManager.IsConnected
            Get
                Return _connected
            End Get
        End Property

        ''' <summary>
        ''' Reads the settings ([GGCLient] DSN, PhotoPath), opens the store and links to the server.
        ''' </summary>
        Public Function Init(ByVal withMessages As Boolean, ByVal applicationName As String) As Boolean
            Dim gb = New GBGlobal().GB
            Try
                DSN = gb.Setting(StoreName, "DSN", StoreName)
                PathPhoto = gb.SettingPath(StoreName, "PhotoPath")
                If PathPhoto = "" Then PathPhoto = Path.Combine(gb.GSharedPath, "Photo")
                GStore.Open(StoreName)
                _depth = 0
                _failed = False
                _connected = Not ServerDown
                CConfig = New GCConfig
                CConfig.Load()
                Return True
            Catch ex As Exception
                gb.Error.InitWithException(ex, "GGGCLient", "Init")
                Return False
            End Try
        End Function

        Public Function Reconnect() As Boolean Implements GBasic.IServerManager.Reconnect
            _connected = Not ServerDown
            Return CheckLink("GGGCLient", "Reconnect")
        End Function

        Public Function TestConnection(ByVal updateStatus As Boolean) As Boolean Implements GBasic.IServerManager.TestConnection
            If updateStatus Then _connected = Not ServerDown
            Return Not ServerDown
        End Function

        ''' <summary>
        ''' True while the link holds; a call that finds the server down loses the link.
        ''' </summary>
        Friend Function CheckLink(ByVal className As String, ByVal methodName As String) As Boolean
            If ServerDown Then _connected = False
            If _connected Then Return True
            Return Fail(className, methodName, "Customer server not connected", DSN)
        End Function

        Friend Shared Function Fail(ByVal className As String, ByVal methodName As String, ByVal text As String, ByVal info As String) As Boolean
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.error, className, methodName, info)
            Return False
        End Function

        ''' <summary>
        ''' Opens a transaction: writes are kept until the outermost EndTransaction.
        ''' </summary>
        Public Function BeginTransaction() As Boolean
            If Not CheckLink("GGGCLient", "BeginTransaction") Then Return False
            _depth += 1
            Return True
        End Function

        ''' <summary>
        ''' Closes a transaction. The outermost one writes the store, unless one of the nested ones
        ''' was ended with False or the server went down: then every write since Begin is dropped.
        ''' </summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            If _depth = 0 Then Return commit
            If Not commit Then _failed = True
            _depth -= 1
            If _depth > 0 Then Return commit
            Dim store = GStore.Get(StoreName)
            Dim ok = Not _failed AndAlso CheckLink("GGGCLient", "EndTransaction")
            _failed = False
            If ok Then store.Commit() Else store.Rollback()
            Return ok
        End Function

        ''' <summary>
        ''' Writes the store when asked and no transaction is open.
        ''' </summary>
        Friend Function Save(ByVal commit As Boolean) As Boolean
            If commit AndAlso _depth = 0 Then GStore.Get(StoreName).Commit()
            Return True
        End Function

        Public Function FindClient(ByVal companyCode As GBString, ByVal code As GBString, ByRef client As GClient) As Boolean
            If client Is Nothing Then client = New GClient
            Return client.Find(companyCode, code)
        End Function

        ''' <summary>
        ''' The badge with this serial number; with onlyValid, only a badge without a cause date
        ''' (neither recycled nor lost). The last one given out wins.
        ''' </summary>
        Public Function FindBadgeHistoFromSerialNumber(ByVal companyCode As GBString, ByVal serialNumber As GBString, ByVal onlyValid As Boolean, ByRef badgeHisto As GBadgeHisto) As Boolean
            If badgeHisto Is Nothing Then badgeHisto = New GBadgeHisto
            Return badgeHisto.FindFromSerialNumber(companyCode, serialNumber, Nothing, onlyValid)
        End Function

        ''' <summary>
        ''' As FindBadgeHistoFromSerialNumber, for one client (any client when the code is empty).
        ''' </summary>
        Public Function FindBadgeHistoFromClientAndSerialNumber(ByVal companyCode As GBString, ByVal serialNumber As GBString, ByVal clientCode As GBString, ByVal onlyValid As Boolean, ByRef badgeHisto As GBadgeHisto) As Boolean
            If badgeHisto Is Nothing Then badgeHisto = New GBadgeHisto
            Return badgeHisto.FindFromSerialNumber(companyCode, serialNumber, clientCode, onlyValid)
        End Function

        Public Function FindClientFromSerialNumber(ByVal companyCode As GBString, ByVal serialNumber As GBString, ByRef clientCode As GBString, ByVal onlyValid As Boolean) As Boolean
            Dim badgeHisto As New GBadgeHisto
            If Not badgeHisto.FindFromSerialNumber(companyCode, serialNumber, Nothing, onlyValid) Then Return False
            If clientCode Is Nothing Then clientCode = New GBString
            clientCode.Value = badgeHisto.Client_Code.Value
            Return True
        End Function

        ''' <summary>
        ''' The client information a more-info stands for (table GInfoClientMI).
        ''' </summary>
        Public Function FindInfoClientCorrespondToMI(ByVal moreInfoCompanyCode As GBString, ByVal moreInfoCode As GBString, ByRef infoClient As GDeclaration.EInfoClient) As Boolean
            Dim map As New GInfoClientMI
            If Not map.Find(moreInfoCompanyCode, moreInfoCode) Then Return False
            infoClient = map.InfoClient
            Return True
        End Function

        ''' <summary>
        ''' The client's value for a more-info, as text: the birth date, or the photo file name when
        ''' the client has a photo; "" when the more-info stands for nothing of the client.
        ''' </summary>
        Public Function MapMoreInfoOnClient(ByVal moreInfoCompanyCode As GBString, ByVal moreInfoCode As GBString, ByVal client As GClient) As String
            Dim infoClient As GDeclaration.EInfoClient
            If client Is Nothing OrElse Not FindInfoClientCorrespondToMI(moreInfoCompanyCode, moreInfoCode, infoClient) Then Return ""
            Select Case infoClient
                Case GDeclaration.EInfoClient.DateNaissance
                    Return client.BirthDate.DateFormatString()
                Case GDeclaration.EInfoClient.Photo
                    If client.IsPhotoExist() Then Return client.Code.Value & ".jpg"
            End Select
            Return ""
        End Function

        Public Sub UpdateClientInfoToEdit(ByVal companyCode As GBString, ByVal code As GBString)
            Dim client As New GClient
            ClientToEdit = If(client.Find(companyCode, code), client, Nothing)
        End Sub

        Public Sub UpdateBadgeHistoInfoToEdit(ByRef badgeHisto As GBadgeHisto)
            BadgeHistoToEdit = badgeHisto
        End Sub
    End Class

    ''' <summary>
    ''' A record of the customer server: every call needs the link, writes are kept by
    ''' GGGCLient.Save (at once, or at the end of the open transaction).
    ''' </summary>
    Public MustInherit Class GGCRecord
        Inherits GRecord

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGGCLient.StoreName
            End Get
        End Property

        Protected Function Linked(ByVal methodName As String) As Boolean
            Return GGCGlobal.Instance.CheckLink(TableName, methodName)
        End Function

        Protected Function FindWith(ParamArray criteria() As Object) As Boolean
            Return Linked("Find") AndAlso StoreFind(criteria)
        End Function

        Friend Function Insert(ByVal commit As Boolean) As Boolean
            Return Linked("AddNew") AndAlso StoreAdd(False) AndAlso GGCGlobal.Instance.Save(commit)
        End Function

        Friend Function Write(ByVal commit As Boolean) As Boolean
            Return Linked("Update") AndAlso StoreUpdate(False) AndAlso GGCGlobal.Instance.Save(commit)
        End Function

        Friend Function Remove(ByVal commit As Boolean) As Boolean
            Return Linked("Delete") AndAlso StoreDelete(False) AndAlso GGCGlobal.Instance.Save(commit)
        End Function
    End Class

    ''' <summary>
    ''' A B2C customer, with the contract customer (B2B) it belongs to.
    ''' </summary>
    Public Class GClient
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        Public SurName As New GBString
        Public Address1 As New GBString
        Public Address2 As New GBString
        Public Address3 As New GBString
        Public PostCode As New GBString
        Public Town As New GBString
        Public Mail As New GBString
        Public BirthDate As New GBDate
        Public ClientType As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
        Public Family_Code As New GBString

        ''' <summary>
        ''' The badge the caller works with (not stored).
        ''' </summary>
        Public CurrentBadgeHisto As GBadgeHisto

        Friend Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return FindWith("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function IsPhotoExist() As Boolean
            Return File.Exists(Path.Combine(GGCGlobal.Instance.PathPhoto, Code.Value & ".jpg"))
        End Function

        ''' <summary>
        ''' The miles of the client: the sum of its miles history.
        ''' </summary>
        Public Function GetMilesAmount() As Integer
            Return GMileHisto.Total(CompanyCode, Code, Date.MaxValue)
        End Function

        ''' <summary>
        ''' The miles of the client from the operations before the date.
        ''' </summary>
        Public Function GetMilesAmountBeforeDate(ByVal before As GBDate) As Integer
            Return GMileHisto.Total(CompanyCode, Code, before.Value)
        End Function
    End Class

    ''' <summary>
    ''' A family of clients (GClient.Family_Code).
    ''' </summary>
    Public Class GFamily
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return FindWith("CompanyCode", companyCode, "Code", code)
        End Function
    End Class

    ''' <summary>
    ''' A badge (card) given to a client: serial number, card type and contract, miles owner.
    ''' </summary>
    Public Class GBadgeHisto
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public NumBadge As New GBString
        Public Client_Code As New GBString
        Public MilesOwner_CompanyCode As New GBString
        Public MilesOwner_Code As New GBString
        Public CardType As GData.GDeclaration.ECardType
        Public CardSystemCode As GGCardSystem.GDeclaration.ECardSystem
        Public ContractCode As New GBString
        Public UnpaidCard As New GBBoolean
        Public EndValidityDate As New GBDate

        ''' <summary>
        ''' When the badge was taken back (recycled) or lost; null while the badge is valid.
        ''' </summary>
        Public CauseDate As New GBDate

        Friend Function FindFromSerialNumber(ByVal companyCode As GBString, ByVal serialNumber As GBString, ByVal clientCode As GBString, ByVal onlyValid As Boolean) As Boolean
            If Not Linked("FindFromSerialNumber") Then Return False
            Dim found As DataRow = Nothing
            For Each row In StoreRows("CompanyCode", companyCode, "NumBadge", serialNumber)
                LoadFrom(row)
                If (clientCode Is Nothing OrElse clientCode.Value = "" OrElse Client_Code.Value = clientCode.Value) AndAlso
                   (Not onlyValid OrElse CauseDate.DateIsNull()) Then found = row
            Next
            If found Is Nothing Then Return GGGCLient.Fail("GBadgeHisto", "FindFromSerialNumber", "Badge not found", serialNumber.Value)
            LoadFrom(found)
            Return True
        End Function

        Public Function Update(Optional ByVal commit As Boolean = True) As Boolean
            Return Write(commit)
        End Function

        ''' <summary>
        ''' The badges given to a client.
        ''' </summary>
        Friend Shared Function FindAll(ByVal companyCode As GBString, ByVal clientCode As GBString) As List(Of GBadgeHisto)
            Dim probe As New GBadgeHisto
            If Not probe.Linked("FindAll") Then Return New List(Of GBadgeHisto)
            Return probe.StoreFindAll(Of GBadgeHisto)("CompanyCode", companyCode, "Client_Code", clientCode)
        End Function

        ''' <summary>
        ''' The badge was taken back: it is no more valid from now on.
        ''' </summary>
        Public Function Recycle(ByVal commit As Boolean) As Boolean
            CauseDate.Value = Date.Now
            Return Write(commit)
        End Function
    End Class

    ''' <summary>
    ''' A line of the miles account of a client: miles credited (positive) or debited (negative).
    ''' </summary>
    Public Class GMileHisto
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public ClientCode As New GBString
        Public OperationType As GDeclaration.EMileOperationType
        Public Quantity As Integer
        Public Label As New GBString
        Public OperationDate As New GBDate
        Public InsertDate As New GBDate
        Public SaleRef As Double
        Public TransactionCode As Integer
        Public CashDeskRef As New GBString
        Public CashDeskCompanyCode As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCompanyCode As New GBString
        Public CashDeskModelCode As New GBString
        Public UserCompanyCode As New GBString
        Public UserCode As New GBString

        Public Function Add(ByVal commit As Boolean) As Boolean
            Return Insert(commit)
        End Function

        ''' <summary>
        ''' The miles history of a client.
        ''' </summary>
        Friend Shared Function FindAll(ByVal companyCode As GBString, ByVal clientCode As GBString) As List(Of GMileHisto)
            Dim probe As New GMileHisto
            If Not probe.Linked("FindAll") Then Return New List(Of GMileHisto)
            Return probe.StoreFindAll(Of GMileHisto)("CompanyCode", companyCode, "ClientCode", clientCode)
        End Function

        Friend Shared Function Total(ByVal companyCode As GBString, ByVal clientCode As GBString, ByVal before As Date) As Integer
            Dim probe As New GMileHisto
            Dim result As Integer
            If Not probe.Linked("GetMilesAmount") Then Return 0
            For Each histo In probe.StoreFindAll(Of GMileHisto)("CompanyCode", companyCode, "ClientCode", clientCode)
                If histo.OperationDate.Value < before Then result += histo.Quantity
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' An order or a quote of a client. Where it stands is its work table; the lines are the
    ''' GSOOrder of the same company, code and work table, in InsertNum order.
    ''' </summary>
    Public Class GOrder
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public WorkTable As GDeclaration.EOrderWorkTable
        Public IsQuote As New GBBoolean
        Public IsBasketFiller As Boolean
        Public Client_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
        Public ExternalRef As New GBString
        Public Voucher As New GBString
        Public TotalAmount As New GBDouble
        Public SendToHome As New GBBoolean
        Public Address1 As New GBString
        Public Address2 As New GBString
        Public Address3 As New GBString
        Public PostCode As New GBString
        Public Town As New GBString
        Private _reedition As List(Of GSOOrder)

        ''' <summary>
        ''' Finds the order in a work table. InProgress stands for the orders not produced yet
        ''' (work tables Order, Basket, WashBasket, InProgress), Validated for the produced ones
        ''' (Production, Validated).
        ''' </summary>
        Public Function Find(ByVal workTable As GDeclaration.EOrderWorkTable, ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Dim tables() As GDeclaration.EOrderWorkTable = {workTable}
            Select Case workTable
                Case GDeclaration.EOrderWorkTable.InProgress
                    tables = {GDeclaration.EOrderWorkTable.InProgress, GDeclaration.EOrderWorkTable.Order, GDeclaration.EOrderWorkTable.Basket, GDeclaration.EOrderWorkTable.WashBasket}
                Case GDeclaration.EOrderWorkTable.Validated
                    tables = {GDeclaration.EOrderWorkTable.Validated, GDeclaration.EOrderWorkTable.Production}
            End Select
            For Each table In tables
                If FindWith("CompanyCode", companyCode, "Code", code, "WorkTable", table) Then Return True
            Next
            Return False
        End Function

        Private Function Lines() As List(Of GSOOrder)
            Return StoreFindAll(Of GSOOrder)("CompanyCode", CompanyCode, "Order_Code", Code, "WorkTable", WorkTable).OrderBy(Function(line) line.InsertNum).ToList()
        End Function

        Public Function GetSOOrders() As GSOOrder()
            If Not Linked("GetSOOrders") Then Return New GSOOrder() {}
            Return Lines().ToArray()
        End Function

        ''' <summary>
        ''' Takes the lines to print again: all of them, or those not printed in full.
        ''' </summary>
        Public Function PrepareOrderForReedition(ByVal allLines As Boolean) As Boolean
            If Not Linked("PrepareOrderForReedition") Then Return False
            _reedition = Lines().Where(Function(line) allLines OrElse line.RealNumberOfPrinted < line.Quantity).ToList()
            If _reedition.Count = 0 Then Return GGGCLient.Fail("GOrder", "PrepareOrderForReedition", "No order line to print", Code.Value)
            Return True
        End Function

        Public Function GetSOOrdersForReedition() As GSOOrder()
            If _reedition Is Nothing Then Return New GSOOrder() {}
            Return _reedition.ToArray()
        End Function

        ''' <summary>
        ''' Deletes the lines of the order and their more-infos.
        ''' </summary>
        Public Function DeleteAllSOOrder(Optional ByVal commit As Boolean = True) As Boolean
            If Not Linked("DeleteAllSOOrder") Then Return False
            For Each line In Lines()
                For Each moreInfo In line.MoreInfos()
                    moreInfo.Remove(False)
                Next
                line.Remove(False)
            Next
            Return GGCGlobal.Instance.Save(commit)
        End Function

        ''' <summary>
        ''' Moves the order, its lines and their more-infos to another work table (the order is
        ''' loaded into the till: Order to Production).
        ''' </summary>
        Public Function Transfer(ByVal workTable As GDeclaration.EOrderWorkTable, Optional ByVal commit As Boolean = True) As Boolean
            If Not Linked("Transfer") Then Return False
            For Each line In Lines()
                For Each moreInfo In line.MoreInfos()
                    moreInfo.WorkTable = workTable
                    moreInfo.Write(False)
                Next
                line.WorkTable = workTable
                line.Write(False)
            Next
            Me.WorkTable = workTable
            Return Write(commit)
        End Function

        Public Function Update(Optional ByVal commit As Boolean = True) As Boolean
            Return Write(commit)
        End Function
    End Class

    ''' <summary>
    ''' A line of an order: a sale operation kept by the customer server. A child line
    ''' (MainInternalRef &lt;&gt; 0) follows its master.
    ''' </summary>
    Public Class GSOOrder
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public Order_Code As New GBString
        Public OrderCompanyCode As New GBString
        Public WorkTable As GDeclaration.EOrderWorkTable
        Public InternalRef As Double
        Public MainInternalRef As Double
        Public InsertNum As Short
        Public ExternalRef As New GBString
        Public Client_Code As New GBString
        Public ClientCompanyCode As New GBString
        Public CashDeskCode As New GBString
        Public CashDeskModelCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public UserCode As New GBString
        Public PriceGroupCode As New GBString
        Public TicketCompanyCode As New GBString
        Public TicketCode As New GBString
        Public TicketMinUnit As Short
        Public TicketUsage As String = ""
        Public TicketLabel As New GBString
        Public TicketPrice As New GBDouble
        Public Quantity As Integer
        Public LinkQuantity As Integer
        Public NumberOfUnit As Integer
        Public Amount As New GBDouble
        Public MainCurrencyCode As New GBString
        Public TaxRate As New GBDouble
        Public Deposit As New GBBoolean
        Public StartValidityDate As New GBDate
        Public EndValidityDate As New GBDate
        Public NumFirstTicket As Integer
        Public NumControlTicket As Integer
        Public RealNumberOfPrinted As Integer
        Private _moreInfos As List(Of DataRow)
        Private _moreInfoIndex As Integer

        Public Function AddNew(Optional ByVal commit As Boolean = True) As Boolean
            Return Insert(commit)
        End Function

        Public Function Update(Optional ByVal commit As Boolean = True) As Boolean
            Return Write(commit)
        End Function

        Friend Function MoreInfos() As List(Of GSMIOrder)
            Return StoreFindAll(Of GSMIOrder)("Companycode", CompanyCode, "SOOrder_InternalRef", InternalRef)
        End Function

        ''' <summary>
        ''' Walks the more-infos of the line, in the order they were added.
        ''' </summary>
        Public Function FindFirstSMIOrder(ByRef moreInfo As GSMIOrder) As Boolean
            If Not Linked("FindFirstSMIOrder") Then Return False
            If moreInfo Is Nothing Then moreInfo = New GSMIOrder
            _moreInfos = moreInfo.Rows(CompanyCode, InternalRef)
            _moreInfoIndex = 0
            Return FindNextSMIOrder(moreInfo)
        End Function

        Public Function FindNextSMIOrder(ByRef moreInfo As GSMIOrder) As Boolean
            If _moreInfos Is Nothing OrElse _moreInfoIndex >= _moreInfos.Count Then Return False
            If moreInfo Is Nothing Then moreInfo = New GSMIOrder
            moreInfo.LoadFrom(_moreInfos(_moreInfoIndex))
            _moreInfoIndex += 1
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A more-info of an order line.
    ''' </summary>
    Public Class GSMIOrder
        Inherits GGCRecord
        Public Companycode As New GBString
        Public Order_Code As New GBString
        Public WorkTable As GDeclaration.EOrderWorkTable
        Public SOOrder_InternalRef As Double
        Public InternalRef As Double
        Public NumOrder As Short
        Public MoreInfoCompanyCode As New GBString
        Public MoreInfoCode As New GBString
        Public Info As New GBString

        Public Function AddNew(Optional ByVal commit As Boolean = True) As Boolean
            Return Insert(commit)
        End Function

        Friend Function Rows(ByVal companyCode As GBString, ByVal soOrderInternalRef As Double) As List(Of DataRow)
            Return StoreRows("Companycode", companyCode, "SOOrder_InternalRef", soOrderInternalRef)
        End Function
    End Class

    ''' <summary>
    ''' A payment order: an amount a client paid on an order, to book at the cash desk.
    ''' </summary>
    Public Class GPaymentOrder
        Inherits GGCRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public WorkTable As GDeclaration.EPaymentOrderWorkTable
        Public Client_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
        Public Payment_CompanyCode As New GBString
        Public PaymentTypeCode As New GBString
        Public Currency_CompanyCode As New GBString
        Public CurrencyCode As New GBString
        Public Amount As New GBDouble
        Public CurrencyAmount As New GBDouble
        Public Difference As New GBDouble

        ''' <summary>
        ''' Finds the payment order in a work table; Validated also finds those in Production.
        ''' </summary>
        Public Function Find(ByVal workTable As GDeclaration.EPaymentOrderWorkTable, ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            If FindWith("CompanyCode", companyCode, "Code", code, "WorkTable", workTable) Then Return True
            Return workTable = GDeclaration.EPaymentOrderWorkTable.Validated AndAlso
                   FindWith("CompanyCode", companyCode, "Code", code, "WorkTable", GDeclaration.EPaymentOrderWorkTable.Production)
        End Function

        Public Function Transfer(ByVal workTable As GDeclaration.EPaymentOrderWorkTable, Optional ByVal commit As Boolean = True) As Boolean
            Me.WorkTable = workTable
            Return Write(commit)
        End Function
    End Class

    ''' <summary>
    ''' The order settings of the server (GGGCLient.CConfig).
    ''' </summary>
    Public Class GCConfig
        Inherits GGCRecord
        Public BigOrderInvoice As GData.GDeclaration.EDeliveryNoteProperties = GData.GDeclaration.EDeliveryNoteProperties.None
        Public SmallOrderInvoice As GData.GDeclaration.EDeliveryNoteProperties = GData.GDeclaration.EDeliveryNoteProperties.None
        Public OrderInvoiceCopyQuantity As Integer = 1
        Public OCreditPayment_CompanyCode As New GBString
        Public OrderCreditPaymentType As New GBString
        Public OPrintSupport_CompanyCode As New GBString
        Public OrderPrintingSupport As New GBString
        Public NVCClientSelection As New GBBoolean
        Public OrderBodyText As New GBString
        Public QuoteBodyText As New GBString

        Friend Sub Load()
            Dim rows = StoreRows()
            If rows.Count > 0 Then LoadFrom(rows(0))
        End Sub

        ''' <summary>
        ''' The payment type that books an order paid in advance must be set.
        ''' </summary>
        Public Function ValidateOrderCreditPaymentType() As Boolean
            If OCreditPayment_CompanyCode.Value <> "" AndAlso OrderCreditPaymentType.Value <> "" Then Return True
            Return GGGCLient.Fail("GCConfig", "ValidateOrderCreditPaymentType", "No order credit payment type", "")
        End Function
    End Class

    ''' <summary>
    ''' Which client information a more-info stands for.
    ''' </summary>
    Friend Class GInfoClientMI
        Inherits GGCRecord
        Public MoreInfoCompanyCode As New GBString
        Public MoreInfoCode As New GBString
        Public InfoClient As GDeclaration.EInfoClient

        Friend Function Find(ByVal moreInfoCompanyCode As GBString, ByVal moreInfoCode As GBString) As Boolean
            Return FindWith("MoreInfoCompanyCode", moreInfoCompanyCode, "MoreInfoCode", moreInfoCode)
        End Function
    End Class

    ''' <summary>
    ''' The states and kinds of orders, as they stand in order ids (parent company code: the
    ''' kind, parent code: the state). An order not produced yet is pending (in progress), one
    ''' produced is validated: the names of a state are one number.
    ''' </summary>
    Public Class GMOrder
        Public Enum StatusEnum
            Pending = 0
            InProgress = 0
            Produced = 1
            Validated = 1
        End Enum

        Public Enum TypeEnum
            Sale = 0
            [Return] = 1
            Payment = 2
        End Enum
    End Class

End Namespace

Namespace GGCLient.GDeclaration

    Public Enum EOrderWorkTable
        Order = 0
        Basket = 1
        WashBasket = 2
        InProgress = 3
        Production = 4
        Validated = 5
    End Enum

    Public Enum EPaymentOrderWorkTable
        InProgress = 0
        Production = 1
        Validated = 2
    End Enum

    Public Enum EInfoClient
        Notransfert = 0
        Photo = 1
        DateNaissance = 2
    End Enum

    Public Enum EMileOperationType
        Purchases = 0
    End Enum

End Namespace
