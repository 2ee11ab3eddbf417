' Stand-in for the maker's GReport library: the report builders (GReportXxx.Make) compute the rows
' of the shift's reports from the sale journal, and GGReport hands them out. The journal is read
' straight from GSale's store, the shift being the last cash state (SCashState with the highest
' InternalRef), and labels and names from GData's store:
'   GSale SCashState: InternalRef
'   GSale SOperation: SCashState_InternalRef, InternalRef, TransactionCode, OperationType,
'     OperationDate, CompanyCode, TicketCompanyCode, TicketCode, Usage, TicketLabel,
'     PriceGroupCode, Quantity, TicketPrice, CurrencyTicketPrice, Amount, CurrencyAmount,
'     Difference, PaymentTypeCode, CurrencyCode, ContractCustomerCode, Voucher, OrderCode,
'     StartValidityDate, Deposit, NumFirstTicket
'   GSale SSaleMoreInfo: SCashState_InternalRef, SOperation_InternalRef, Code, Info
'   GSale SRecycledKeycard: SCashState_InternalRef, CompanyCode, InternalRef, SerialNumber,
'     RecycledDate
'   GData GCompany: Code, Name; GPriceGroup, GPaymentType, GMoreInfo: CompanyCode, Code, Label;
'     GContractCustomer: CompanyCode, Code, Name; GCurrency: CompanyCode, Code, CodeAlpha, CFormat;
'     GDConfig: CompanyCode, TermPayment_Code
' A product row has a ticket code, a payment row a payment type code; a free product is a product
' row with no amount; a cancellation counts against its product. The euro columns are the amounts
' in the operation's currency.
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports GBasic

Namespace GReport

    Public Class GRGlobal
        Private Shared ReadOnly _gr As New GGReport

        Public ReadOnly Property GR As GGReport
            Get
                Return _gr
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The rows the builders made last, one list a report.
    ''' </summary>
    Public Class GGReport
        Friend CashStates As New List(Of GRCashState)
        Friend SaleBooks As New List(Of GRSSaleBook)
        Friend FreeBooks As New List(Of GRSFreeBook)
        Friend ListPayments As New List(Of GRSListPayment)
        Friend TermBooks As New List(Of GRSTermBook)
        Friend ListTerms As New List(Of GRSListTerm)
        Friend RecycledKeycards As New List(Of GRSRecycledKeycard)

        Public Function Init() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The data source name of the report database ([Data] GReportDSN).
        ''' </summary>
        Public ReadOnly Property DSN As String
            Get
                Return New GBGlobal().GB.Setting("Data", "GReportDSN", "GReport")
            End Get
        End Property

        Public Function GetReportCashStates(ByRef list As List(Of GRCashState)) As Boolean
            Return Hand(CashStates, list)
        End Function

        Public Function GetReportSSaleBooks(ByRef list As List(Of GRSSaleBook)) As Boolean
            Return Hand(SaleBooks, list)
        End Function

        Public Function GetReportSFreeBooks(ByRef list As List(Of GRSFreeBook)) As Boolean
            Return Hand(FreeBooks, list)
        End Function

        Public Function GetReportSListPayments(ByRef list As List(Of GRSListPayment)) As Boolean
            Return Hand(ListPayments, list)
        End Function

        Public Function GetReportSTermBooks(ByRef list As List(Of GRSTermBook)) As Boolean
            Return Hand(TermBooks, list)
        End Function

        Public Function GetReportSListTerms(ByRef list As List(Of GRSListTerm)) As Boolean
            Return Hand(ListTerms, list)
        End Function

        Public Function GetReportSRecycledKeycards(ByRef list As List(Of GRSRecycledKeycard)) As Boolean
            Return Hand(RecycledKeycards, list)
        End Function

        Private Shared Function Hand(Of T)(ByVal rows As List(Of T), ByRef list As List(Of T)) As Boolean
            If list Is Nothing Then list = New List(Of T)
            list.AddRange(rows)
            Return True
        End Function

        Friend Shared ReadOnly Property Current As GGReport
            Get
                Return New GRGlobal().GR
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The journal rows of the shift and the lookups the builders share.
    ''' </summary>
    Friend Class GJournal
        Public ReadOnly CashStateRef As String = ""
        Public ReadOnly Operations As List(Of DataRow)

        Public Sub New()
            Dim cashStates = GStore.Get("GSale").Data.Tables("SCashState")
            If cashStates IsNot Nothing Then
                Dim last As Double = Double.MinValue
                For Each row As DataRow In cashStates.Rows
                    If row.RowState <> DataRowState.Deleted AndAlso Number(row, "InternalRef") > last Then
                        last = Number(row, "InternalRef")
                        CashStateRef = Text(row, "InternalRef")
                    End If
                Next
            End If
            Operations = Rows("SOperation")
        End Sub

        ''' <summary>
        ''' The rows of a GSale table that belong to the shift.
        ''' </summary>
        Public Function Rows(ByVal tableName As String) As List(Of DataRow)
            Dim result As New List(Of DataRow)
            Dim table = GStore.Get("GSale").Data.Tables(tableName)
            If table Is Nothing Then Return result
            For Each row As DataRow In table.Rows
                If row.RowState <> DataRowState.Deleted AndAlso Text(row, "SCashState_InternalRef") = CashStateRef Then result.Add(row)
            Next
            Return result
        End Function

        Public Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return ""
            Return CStr(row(column)).Trim()
        End Function

        Public Shared Function Number(ByVal row As DataRow, ByVal column As String) As Decimal
            Dim result As Decimal
            Decimal.TryParse(Text(row, column), NumberStyles.Float, CultureInfo.InvariantCulture, result)
            Return result
        End Function

        Public Shared Function DateOf(ByVal row As DataRow, ByVal column As String) As Date
            Dim result As Date
            Date.TryParse(Text(row, column), CultureInfo.InvariantCulture, DateTimeStyles.None, result)
            Return result
        End Function

        Public Shared Function IsProduct(ByVal row As DataRow) As Boolean
            Return Text(row, "TicketCode") <> ""
        End Function

        Public Shared Function IsPayment(ByVal row As DataRow) As Boolean
            Return Text(row, "PaymentTypeCode") <> "" AndAlso Not IsProduct(row)
        End Function

        ''' <summary>
        ''' The ticket with its usage, as the reports show it.
        ''' </summary>
        Public Shared Function Ticket(ByVal row As DataRow) As String
            Return Text(row, "TicketCode") & Text(row, "Usage")
        End Function

        Public Shared Function OperationType(ByVal row As DataRow) As GSale.GDeclaration.EOperation
            Dim result As GSale.GDeclaration.EOperation
            [Enum].TryParse(Text(row, "OperationType"), True, result)
            Return result
        End Function

        ''' <summary>
        ''' -1 for a cancellation (the journal keeps it with the figures of the line it cancels),
        ''' 1 for any other row.
        ''' </summary>
        Public Shared Function Sign(ByVal row As DataRow) As Integer
            Return If(New GSale.GSLGlobal().GSL.IsCancelOperation(OperationType(row)), -1, 1)
        End Function

        ''' <summary>
        ''' A column of the first row of a GData table whose key columns hold the values given
        ''' (pairs of column and value); "" when there is none.
        ''' </summary>
        Public Shared Function Lookup(ByVal tableName As String, ByVal column As String, ParamArray keys() As String) As String
            Dim row = LookupRow(tableName, keys)
            Return If(row Is Nothing, "", Text(row, column))
        End Function

        Public Shared Function LookupRow(ByVal tableName As String, ParamArray keys() As String) As DataRow
            Dim table = GStore.Get("GData").Data.Tables(tableName)
            If table Is Nothing Then Return Nothing
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim match = True
                For i = 0 To keys.Length - 2 Step 2
                    If Text(row, keys(i)) <> keys(i + 1) Then match = False
                Next
                If match Then Return row
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The payment type's place in GData's list of payment types, from 1; 0 when unknown.
        ''' </summary>
        Public Shared Function PaymentTypeOrder(ByVal companyCode As String, ByVal code As String) As Short
            Dim row = LookupRow("GPaymentType", "CompanyCode", companyCode, "Code", code)
            Return CShort(If(row Is Nothing, 0, row.Table.Rows.IndexOf(row) + 1))
        End Function

        ''' <summary>
        ''' Saves the rows as the report's, sorted; True (no result) when there are none.
        ''' </summary>
        Public Shared Function Keep(Of T)(ByVal target As List(Of T), ByVal rows As IEnumerable(Of T), ByVal sortKey As Func(Of T, String)) As Boolean
            target.Clear()
            target.AddRange(rows)
            target.Sort(Function(a, b) String.CompareOrdinal(sortKey(a), sortKey(b)))
            Return target.Count = 0
        End Function
    End Class

    ''' <summary>
    ''' Payments of the shift by payment type and currency.
    ''' </summary>
    Public Class GReportCashState
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim groups As New Dictionary(Of String, GRCashState)
            For Each row In journal.Operations
                If Not GJournal.IsPayment(row) Then Continue For
                Dim company = GJournal.Text(row, "CompanyCode")
                Dim paymentType = GJournal.Text(row, "PaymentTypeCode")
                Dim currency = GJournal.Text(row, "CurrencyCode")
                Dim line As GRCashState = Nothing
                If Not groups.TryGetValue(paymentType & "|" & currency, line) Then
                    line = New GRCashState
                    line.PaymentTypeCode.Value = paymentType
                    line.Label.Value = GJournal.Lookup("GPaymentType", "Label", "CompanyCode", company, "Code", paymentType)
                    line.CodeAlpha.Value = GJournal.Lookup("GCurrency", "CodeAlpha", "CompanyCode", company, "Code", currency)
                    If line.CodeAlpha.Value = "" Then line.CodeAlpha.Value = currency
                    line.Format_Renamed.Value = GJournal.Lookup("GCurrency", "CFormat", "CompanyCode", company, "Code", currency)
                    line.OrderPaymentType.Value = GJournal.PaymentTypeOrder(company, paymentType)
                    groups(paymentType & "|" & currency) = line
                End If
                line.NbOperation += 1
                line.Amount.Value += GJournal.Number(row, "Amount")
                line.currencyAmount.Value += GJournal.Number(row, "CurrencyAmount")
                line.Difference.Value += GJournal.Number(row, "Difference")
            Next
            Return GJournal.Keep(GGReport.Current.CashStates, groups.Values, Function(r) r.OrderPaymentType.Value.ToString("D5") & r.PaymentTypeCode.Value & r.CodeAlpha.Value)
        End Function
    End Class

    ''' <summary>
    ''' Products sold (with an amount) by company, ticket, price group and unit price.
    ''' </summary>
    Public Class GReportSSaleBook
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim groups As New Dictionary(Of String, GRSSaleBook)
            For Each row In journal.Operations
                If Not GJournal.IsProduct(row) OrElse GJournal.Number(row, "Amount") = 0 Then Continue For
                Dim company = GJournal.Text(row, "CompanyCode")
                Dim key = String.Join("|", {company, GJournal.Ticket(row), GJournal.Text(row, "PriceGroupCode"), GJournal.Text(row, "TicketPrice")})
                Dim line As GRSSaleBook = Nothing
                If Not groups.TryGetValue(key, line) Then
                    line = New GRSSaleBook
                    line.CompanyCode.Value = company
                    line.CompanyName.Value = GJournal.Lookup("GCompany", "Name", "Code", company)
                    line.Ticket.Value = GJournal.Ticket(row)
                    line.Label.Value = GJournal.Text(row, "TicketLabel")
                    line.PriceGroupCode.Value = GJournal.Text(row, "PriceGroupCode")
                    line.PriceGroupLabel.Value = GJournal.Lookup("GPriceGroup", "Label", "CompanyCode", company, "Code", line.PriceGroupCode.Value)
                    line.UnitPrice.Value = GJournal.Number(row, "TicketPrice")
                    line.EuroUnitPrice.Value = GJournal.Number(row, "CurrencyTicketPrice")
                    groups(key) = line
                End If
                line.Quantity += GJournal.Sign(row) * CInt(GJournal.Number(row, "Quantity"))
                line.Amount.Value += GJournal.Sign(row) * GJournal.Number(row, "Amount")
                line.euroAmount.Value += GJournal.Sign(row) * GJournal.Number(row, "CurrencyAmount")
            Next
            Return GJournal.Keep(GGReport.Current.SaleBooks, groups.Values, Function(r) r.CompanyCode.Value & "|" & r.Ticket.Value & "|" & r.PriceGroupCode.Value)
        End Function
    End Class

    ''' <summary>
    ''' Free products of the company: by ticket and price group, or one row an operation with the
    ''' values of the company's two free book infos when detailed.
    ''' </summary>
    Public Class GReportSFreeBook
        Public Function Make(ByVal company As GData.GCompany, ByVal detailed As Boolean) As Boolean
            Dim journal As New GJournal
            Dim companyCode As String = "", info1 As String = "", info2 As String = ""
            If company IsNot Nothing Then
                Dim fields As Object = company
                companyCode = CStr(fields.Code.Value)
                info1 = CStr(fields.FreeBookInfo1_Code.Value)
                info2 = CStr(fields.FreeBookInfo2_Code.Value)
            End If
            Dim infos = journal.Rows("SSaleMoreInfo")
            Dim groups As New Dictionary(Of String, GRSFreeBook)
            For Each row In journal.Operations
                If Not GJournal.IsProduct(row) OrElse GJournal.Number(row, "Amount") <> 0 OrElse GJournal.Number(row, "Quantity") = 0 Then Continue For
                If companyCode <> "" AndAlso GJournal.Text(row, "CompanyCode") <> companyCode Then Continue For
                Dim key = GJournal.Ticket(row) & "|" & GJournal.Text(row, "PriceGroupCode")
                If detailed Then key = GJournal.Text(row, "InternalRef")
                Dim line As GRSFreeBook = Nothing
                If Not groups.TryGetValue(key, line) Then
                    line = New GRSFreeBook
                    line.Ticket.Value = GJournal.Ticket(row)
                    line.Label.Value = GJournal.Text(row, "TicketLabel")
                    line.PriceGroupCode.Value = GJournal.Text(row, "PriceGroupCode")
                    line.PriceGroupLabel.Value = GJournal.Lookup("GPriceGroup", "Label", "CompanyCode", GJournal.Text(row, "CompanyCode"), "Code", line.PriceGroupCode.Value)
                    If detailed Then
                        line.NumTicket = CInt(GJournal.Number(row, "NumFirstTicket"))
                        Dim operationRef = GJournal.Number(row, "InternalRef")
                        For Each info In infos
                            If GJournal.Number(info, "SOperation_InternalRef") <> operationRef Then Continue For
                            If info1 <> "" AndAlso GJournal.Text(info, "Code") = info1 Then line.Info1Value.Value = GJournal.Text(info, "Info")
                            If info2 <> "" AndAlso GJournal.Text(info, "Code") = info2 Then line.Info2Value.Value = GJournal.Text(info, "Info")
                        Next
                        line.Info.Value = line.Info1Value.Value
                        If line.Info.Value <> "" Then line.InfoLabel.Value = GJournal.Lookup("GMoreInfo", "Label", "CompanyCode", companyCode, "Code", info1)
                    End If
                    groups(key) = line
                End If
                line.InfoQte += GJournal.Sign(row) * CInt(GJournal.Number(row, "Quantity"))
            Next
            Return GJournal.Keep(GGReport.Current.FreeBooks, groups.Values, Function(r) r.NumTicket.ToString("D10") & r.Ticket.Value & "|" & r.PriceGroupCode.Value)
        End Function
    End Class

    ''' <summary>
    ''' The payments of the shift, one row each, in time order.
    ''' </summary>
    Public Class GReportSListPayment
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim lines As New List(Of GRSListPayment)
            For Each row In journal.Operations
                If Not GJournal.IsPayment(row) Then Continue For
                Dim line As New GRSListPayment
                Dim company = GJournal.Text(row, "CompanyCode")
                line.PaymentTypeCode.Value = GJournal.Text(row, "PaymentTypeCode")
                line.Label.Value = GJournal.Lookup("GPaymentType", "Label", "CompanyCode", company, "Code", line.PaymentTypeCode.Value)
                line.OrderPaymentType.Value = GJournal.PaymentTypeOrder(company, line.PaymentTypeCode.Value)
                line.NbOperation = 1
                line.Amount.Value = GJournal.Number(row, "Amount")
                line.Difference.Value = GJournal.Number(row, "Difference")
                line.CurrencyAmount.Value = GJournal.Number(row, "CurrencyAmount")
                line.EuroAmount.Value = line.CurrencyAmount.Value
                line.OperationDate.Value = GJournal.DateOf(row, "OperationDate")
                lines.Add(line)
            Next
            Return GJournal.Keep(GGReport.Current.ListPayments, lines, Function(r) r.OperationDate.Value.ToString("o"))
        End Function
    End Class

    ''' <summary>
    ''' The contract customers' (B2B) sales, one row an operation: on credit when the transaction
    ''' has no payment but on account (GDConfig's term payment type), in cash when it has one, by
    ''' order when the operation has an order.
    ''' </summary>
    Public Class GReportSTermBook
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim paid = PaidTransactions(journal)
            Dim lines As New List(Of GRSTermBook)
            For Each row In journal.Operations
                If Not GJournal.IsProduct(row) OrElse GJournal.Text(row, "ContractCustomerCode") = "" Then Continue For
                Dim line As New GRSTermBook
                Dim company = GJournal.Text(row, "CompanyCode")
                line.CompanyCode.Value = company
                line.CompanyName.Value = GJournal.Lookup("GCompany", "Name", "Code", company)
                line.ContractCustomerCode.Value = GJournal.Text(row, "ContractCustomerCode")
                line.ContractCustomerName.Value = GJournal.Lookup("GContractCustomer", "Name", "CompanyCode", company, "Code", line.ContractCustomerCode.Value)
                line.Voucher.Value = GJournal.Text(row, "Voucher")
                line.OperationType = GJournal.OperationType(row)
                line.Ticket.Value = GJournal.Ticket(row)
                line.TicketLabel.Value = GJournal.Text(row, "TicketLabel")
                line.PriceGroupCode.Value = GJournal.Text(row, "PriceGroupCode")
                line.PriceGroupLabel.Value = GJournal.Lookup("GPriceGroup", "Label", "CompanyCode", company, "Code", line.PriceGroupCode.Value)
                line.SaleDate.Value = GJournal.DateOf(row, "OperationDate")
                line.StartValidityDate.Value = GJournal.DateOf(row, "StartValidityDate")
                line.Deposit.Value = {"true", "1"}.Contains(GJournal.Text(row, "Deposit").ToLowerInvariant())
                line.UnitPrice.Value = GJournal.Number(row, "TicketPrice")
                line.EuroUnitPrice.Value = GJournal.Number(row, "CurrencyTicketPrice")
                line.Quantity = GJournal.Sign(row) * CInt(GJournal.Number(row, "Quantity"))
                line.Amount.Value = GJournal.Sign(row) * GJournal.Number(row, "Amount")
                line.euroAmount.Value = GJournal.Sign(row) * GJournal.Number(row, "CurrencyAmount")
                If GJournal.Text(row, "OrderCode") <> "" Then
                    line.OrderAmount.Value = line.Amount.Value
                    line.EuroOrderAmount.Value = line.euroAmount.Value
                    line.OrderQuantity = line.Quantity
                ElseIf paid.Contains(GJournal.Text(row, "TransactionCode")) Then
                    line.CashAmount.Value = line.Amount.Value
                    line.EuroCashAmount.Value = line.euroAmount.Value
                Else
                    line.TermAmount.Value = line.Amount.Value
                    line.EuroTermAmount.Value = line.euroAmount.Value
                End If
                lines.Add(line)
            Next
            Return GJournal.Keep(GGReport.Current.TermBooks, lines, Function(r) r.CompanyCode.Value & "|" & r.ContractCustomerCode.Value & "|" & r.SaleDate.Value.ToString("o"))
        End Function

        ''' <summary>
        ''' The transactions of the shift that hold a payment other than on account.
        ''' </summary>
        Friend Shared Function PaidTransactions(ByVal journal As GJournal) As HashSet(Of String)
            Dim result As New HashSet(Of String)
            For Each row In journal.Operations
                If GJournal.IsPayment(row) AndAlso GJournal.Text(row, "PaymentTypeCode") <> GJournal.Lookup("GDConfig", "TermPayment_Code", "CompanyCode", GJournal.Text(row, "CompanyCode")) Then result.Add(GJournal.Text(row, "TransactionCode"))
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' The contract customers' sales on credit, one row a transaction and voucher.
    ''' </summary>
    Public Class GReportSListTerm
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim paid = GReportSTermBook.PaidTransactions(journal)
            Dim groups As New Dictionary(Of String, GRSListTerm)
            For Each row In journal.Operations
                Dim transaction = GJournal.Text(row, "TransactionCode")
                If Not GJournal.IsProduct(row) OrElse GJournal.Text(row, "ContractCustomerCode") = "" OrElse paid.Contains(transaction) OrElse GJournal.Text(row, "OrderCode") <> "" Then Continue For
                Dim company = GJournal.Text(row, "CompanyCode")
                Dim key = String.Join("|", {company, GJournal.Text(row, "ContractCustomerCode"), GJournal.Text(row, "Voucher"), transaction})
                Dim line As GRSListTerm = Nothing
                If Not groups.TryGetValue(key, line) Then
                    line = New GRSListTerm
                    line.CompanyCode.Value = company
                    line.CompanyName.Value = GJournal.Lookup("GCompany", "Name", "Code", company)
                    line.ContractCustomerCode.Value = GJournal.Text(row, "ContractCustomerCode")
                    line.ContractCustomerName.Value = GJournal.Lookup("GContractCustomer", "Name", "CompanyCode", company, "Code", line.ContractCustomerCode.Value)
                    line.Voucher.Value = GJournal.Text(row, "Voucher")
                    line.OperationDate.Value = GJournal.DateOf(row, "OperationDate")
                    groups(key) = line
                End If
                line.NbOperation += 1
                line.Amount.Value += GJournal.Sign(row) * GJournal.Number(row, "Amount")
                line.EuroAmount.Value += GJournal.Sign(row) * GJournal.Number(row, "CurrencyAmount")
            Next
            Return GJournal.Keep(GGReport.Current.ListTerms, groups.Values, Function(r) r.CompanyCode.Value & "|" & r.ContractCustomerCode.Value & "|" & r.OperationDate.Value.ToString("o"))
        End Function
    End Class

    ''' <summary>
    ''' The data carriers recycled during the shift.
    ''' </summary>
    Public Class GReportSRecycledKeycard
        Public Function Make() As Boolean
            Dim journal As New GJournal
            Dim lines As New List(Of GRSRecycledKeycard)
            For Each row In journal.Rows("SRecycledKeycard")
                Dim line As New GRSRecycledKeycard
                line.CompanyCode.Value = GJournal.Text(row, "CompanyCode")
                line.SCashState_InternalRef.Value = journal.CashStateRef
                line.InternalRef.Value = GJournal.Text(row, "InternalRef")
                line.SerialNumber.Value = GJournal.Text(row, "SerialNumber")
                line.RecycledDate.Value = GJournal.DateOf(row, "RecycledDate")
                lines.Add(line)
            Next
            Return GJournal.Keep(GGReport.Current.RecycledKeycards, lines, Function(r) r.RecycledDate.Value.ToString("o"))
        End Function
    End Class

    Public Class GRCashState
        Public PaymentTypeCode As New GBString
        Public Label As New GBString
        Public CodeAlpha As New GBString
        Public Format_Renamed As New GBString
        Public OrderPaymentType As New GBInteger
        Public NbOperation As Integer
        Public Amount As New GBDouble
        Public currencyAmount As New GBDouble
        Public Difference As New GBDouble
    End Class

    Public Class GRSSaleBook
        Public CompanyCode As New GBString
        Public CompanyName As New GBString
        Public Ticket As New GBString
        Public Label As New GBString
        Public PriceGroupCode As New GBString
        Public PriceGroupLabel As New GBString
        Public Quantity As Integer
        Public UnitPrice As New GBDouble
        Public EuroUnitPrice As New GBDouble
        Public Amount As New GBDouble
        Public euroAmount As New GBDouble
    End Class

    Public Class GRSFreeBook
        Public Ticket As New GBString
        Public Label As New GBString
        Public PriceGroupCode As New GBString
        Public PriceGroupLabel As New GBString
        Public NumTicket As Integer
        Public InfoQte As Integer
        Public Info As New GBString
        Public InfoLabel As New GBString
        Public Info1Value As New GBString
        Public Info2Value As New GBString
    End Class

    Public Class GRSListPayment
        Public PaymentTypeCode As New GBString
        Public Label As New GBString
        Public OrderPaymentType As New GBInteger
        Public NbOperation As Integer
        Public Amount As New GBDouble
        Public Difference As New GBDouble
        Public EuroAmount As New GBDouble
        Public CurrencyAmount As New GBDouble
        Public OperationDate As New GBDate
    End Class

    Public Class GRSTermBook
        Public CompanyCode As New GBString
        Public CompanyName As New GBString
        Public ContractCustomerCode As New GBString
        Public ContractCustomerName As New GBString
        Public Voucher As New GBString
        Public OperationType As GSale.GDeclaration.EOperation
        Public Ticket As New GBString
        Public TicketLabel As New GBString
        Public PriceGroupCode As New GBString
        Public PriceGroupLabel As New GBString
        Public SaleDate As New GBDate
        Public StartValidityDate As New GBDate
        Public Deposit As New GBBoolean
        Public Quantity As Integer
        Public OrderQuantity As Integer
        Public UnitPrice As New GBDouble
        Public EuroUnitPrice As New GBDouble
        Public TermAmount As New GBDouble
        Public EuroTermAmount As New GBDouble
        Public CashAmount As New GBDouble
        Public EuroCashAmount As New GBDouble
        Public Amount As New GBDouble
        Public euroAmount As New GBDouble
        Public OrderAmount As New GBDouble
        Public EuroOrderAmount As New GBDouble
    End Class

    Public Class GRSListTerm
        Public CompanyCode As New GBString
        Public CompanyName As New GBString
        Public ContractCustomerCode As New GBString
        Public ContractCustomerName As New GBString
        Public Voucher As New GBString
        Public NbOperation As Integer
        Public Amount As New GBDouble
        Public EuroAmount As New GBDouble
        Public OperationDate As New GBDate
    End Class

    Public Class GRSRecycledKeycard
        Public CompanyCode As New GBString
        Public SCashState_InternalRef As New GBString
        Public InternalRef As New GBString
        Public SerialNumber As New GBString
        Public RecycledDate As New GBDate
    End Class

End Namespace
