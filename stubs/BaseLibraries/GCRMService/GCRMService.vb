' Stand-in for the maker's GCRMService library: the CRM service layer of a cash desk, over the
' customer server of GGCLient. Before login it needs the customer library started, and it registers
' with the host's CRM managers the services that show the server's customers, families, orders and
' order payments; after login (at a central cash desk) it opens the CRM session of the cashier,
' which needs the server linked. The customer reports (features, use history, miles history) are
' report documents over the server's data: the customer, its cards, their rides at the access
' control and its miles.
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports CrystalDecisions.CrystalReports.Engine
Imports GBasic
Imports GGCLient
Imports Skidata.CRMServices
Imports Skidata.Services

Namespace GCRMService

    Public Class GGCRMService
        Private _initBeforeLogin As Boolean

        ''' <summary>
        ''' The company and user of the open CRM session; "" before InitAfterLogin.
        ''' </summary>
        Public Property CompanyId As String = ""
        Public Property UserId As String = ""

        Public Function InitBeforeLogin_ForCashDeskUsing() As Boolean
            If Not _initBeforeLogin Then
                B2CCustomerServiceManager.MyInstance.RegisteredServices.Add(New GB2CCustomerCRMService)
                FamilyServiceManager.MyInstance.RegisteredServices.Add(New GFamilyCRMService)
                OrderServiceManager.MyInstance.RegisteredServices.Add(New GOrderCRMService)
            End If
            _initBeforeLogin = True
            Return True
        End Function

        Public Function InitAfterLogin_ForCashDeskUsing(ByVal companyId As String, ByVal userId As String, ByVal userPassword As String) As Boolean
            Dim gb = New GBGlobal().GB
            If Not _initBeforeLogin OrElse String.IsNullOrEmpty(companyId) OrElse String.IsNullOrEmpty(userId) Then
                gb.Error.InitWithString("CRM service: no login", GBasic.GDeclaration.EErrorLevel.error, "GGCRMService", "InitAfterLogin_ForCashDeskUsing", userId)
                Return False
            End If
            If Not New GGCGlobal().GGC.Reconnect() Then Return False
            Me.CompanyId = companyId
            Me.UserId = userId
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The clients of the server ("company;code"): name, address, contract customer, family.
    ''' </summary>
    Friend Class GB2CCustomerCRMService
        Inherits CRMService

        Public Overrides Function GetFullView(ByVal login As LoginView, ByVal id As String) As BaseView
            Dim client As New GClient
            If Not New GGCGlobal().GGC.FindClient(GGBasic.GetCompanyCodeFromId(id), GGBasic.GetCodeFromId(id), client) Then Return Nothing
            Return New B2CCustomerView With {.Id = id, .StringRepresentation = Trim(client.SurName.Value & " " & client.Name.Value),
                .InternalReference = client.Code.Value, .Address1 = client.Address1.Value, .Address2 = client.Address2.Value,
                .Address3 = client.Address3.Value, .ZipCode = client.PostCode.Value, .Town = client.Town.Value,
                .B2BCustomerId = If(client.ContractCustomer_Code.Value = "", Nothing, GGBasic.FormatId(client.ContractCustomer_CompanyCode, client.ContractCustomer_Code)),
                .FamilyId = If(client.Family_Code.Value = "", Nothing, GGBasic.FormatId(client.CompanyCode, client.Family_Code))}
        End Function

        Public Overrides Function GetShortView(ByVal login As LoginView, ByVal id As String) As ShortView
            Dim client = FindClient(id)
            If client Is Nothing Then Return Nothing
            Return New ShortView(id, client.Code.Value, Trim(client.SurName.Value & " " & client.Name.Value))
        End Function

        ''' <summary>
        ''' The customer's features: name, address, contract customer, family, miles, and its cards.
        ''' </summary>
        Public Overrides Function GetReportSheet(ByVal login As LoginView, ByVal b2CCustomerId As String) As ReportDocument
            Dim client = FindClient(b2CCustomerId)
            If client Is Nothing Then Return Nothing
            Return Report("Customer features", client, Table("Cards", {"Card", "CardType", "EndValidityDate", "Recycled"},
                From badge In GBadgeHisto.FindAll(client.CompanyCode, client.Code) Select New Object() {badge.NumBadge.Value, badge.CardType, badge.EndValidityDate.Value, Not badge.CauseDate.DateIsNull()}))
        End Function

        ''' <summary>
        ''' The rides of the customer's cards at the access control, by date.
        ''' </summary>
        Public Overrides Function GetRideHistoryReport(ByVal login As LoginView, ByVal b2CCustomer As ShortView) As ReportDocument
            Dim client = If(b2CCustomer Is Nothing, Nothing, FindClient(b2CCustomer.Id))
            If client Is Nothing Then Return Nothing
            Call New GSDControl.GSDGlobal().GGSDC.EnsureInit()
            Return Report("Use history", client, Table("Rides", {"Card", "Date", "Location", "Operation"},
                From badge In GBadgeHisto.FindAll(client.CompanyCode, client.Code), ride In GSDControl.GRideView.FindAll(New GSDControl.DataCarrierIdView(badge.NumBadge.Value).SerialNumber)
                Order By ride.RideDate Select New Object() {badge.NumBadge.Value, ride.RideDate, ride.Location, ride.Operation}))
        End Function

        ''' <summary>
        ''' The miles credited and spent by the customer, by date.
        ''' </summary>
        Public Overrides Function GetMilesHistoryReport(ByVal login As LoginView, ByVal b2CCustomer As ShortView) As ReportDocument
            Dim client = If(b2CCustomer Is Nothing, Nothing, FindClient(b2CCustomer.Id))
            If client Is Nothing Then Return Nothing
            Return Report("Miles history", client, Table("Miles", {"Date", "Label", "Quantity"},
                From miles In GMileHisto.FindAll(client.CompanyCode, client.Code) Order By miles.OperationDate.Value Select New Object() {miles.OperationDate.Value, miles.Label.Value, miles.Quantity}))
        End Function

        ''' <summary>
        ''' The client of a customer id ("company;code"); Nothing when the server has none.
        ''' </summary>
        Private Shared Function FindClient(ByVal id As String) As GClient
            Dim client As New GClient
            Return If(New GGCGlobal().GGC.FindClient(GGBasic.GetCompanyCodeFromId(id), GGBasic.GetCodeFromId(id), client), client, Nothing)
        End Function

        ''' <summary>
        ''' A report of the customer (table Customer) and of the rows of a table about it.
        ''' </summary>
        Private Shared Function Report(ByVal title As String, ByVal client As GClient, ByVal rows As DataTable) As ReportDocument
            Dim result As New ReportDocument
            result.SummaryInfo.ReportTitle = title
            Dim data As New DataSet
            data.Tables.Add(Table("Customer", {"Customer", "Address", "ZipCode", "Town", "B2BCustomer", "Family", "Miles"},
                {New Object() {Trim(client.SurName.Value & " " & client.Name.Value), client.Address1.Value, client.PostCode.Value, client.Town.Value,
                               client.ContractCustomer_Code.Value, client.Family_Code.Value, client.GetMilesAmount()}}))
            data.Tables.Add(rows)
            result.SetDataSource(data)
            Return result
        End Function

        Private Shared Function Table(ByVal name As String, ByVal columns As String(), ByVal rows As IEnumerable(Of Object())) As DataTable
            Dim result As New DataTable(name)
            For Each column In columns
                result.Columns.Add(column, GetType(Object))
            Next
            For Each row In rows
                result.Rows.Add(row)
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' The families of the server ("company;code").
    ''' </summary>
    Friend Class GFamilyCRMService
        Inherits CRMService

        Public Overrides Function GetFullView(ByVal login As LoginView, ByVal id As String) As BaseView
            Dim family As New GFamily
            If Not family.Find(GGBasic.GetCompanyCodeFromId(id), GGBasic.GetCodeFromId(id)) Then Return Nothing
            Return New FamilyView With {.Id = id, .Name = family.Name.Value, .StringRepresentation = family.Name.Value}
        End Function
    End Class

    ''' <summary>
    ''' The orders and order payments of the server, by the ids the cash desk gives them
    ''' ("kind;status>company;code", GMOrder): Pending and InProgress stand for the work tables not
    ''' produced yet, Produced and Validated for the others.
    ''' </summary>
    Friend Class GOrderCRMService
        Inherits CRMService

        Public Overrides Function GetFullView(ByVal login As LoginView, ByVal id As String) As BaseView
            Dim status As GMOrder.StatusEnum
            Dim kind As GMOrder.TypeEnum
            If Not [Enum].TryParse(GGBasic.GetParentCodeFromId(id).Value, status) OrElse Not [Enum].TryParse(GGBasic.GetParentCompanyCodeFromId(id).Value, kind) Then Return Nothing
            Dim produced = status = GMOrder.StatusEnum.Produced OrElse status = GMOrder.StatusEnum.Validated
            Dim companyCode = GGBasic.GetChildCompanyCodeFromId(id)
            Dim code = GGBasic.GetChildCodeFromId(id)
            If kind = GMOrder.TypeEnum.Payment Then
                Dim payment As New GPaymentOrder
                If Not payment.Find(If(produced, GDeclaration.EPaymentOrderWorkTable.Validated, GDeclaration.EPaymentOrderWorkTable.InProgress), companyCode, code) Then Return Nothing
                Return New OrderPaymentView With {.Id = id, .StringRepresentation = code.Value, .B2CCustomerId = ClientId(payment.CompanyCode, payment.Client_Code),
                    .Status = If(payment.WorkTable = GDeclaration.EPaymentOrderWorkTable.InProgress, OrderStatusEnum.Pending, OrderStatusEnum.Produced)}
            End If
            Dim order As New GOrder
            If Not order.Find(If(produced, GDeclaration.EOrderWorkTable.Validated, GDeclaration.EOrderWorkTable.InProgress), companyCode, code) Then Return Nothing
            Return New OrderView With {.Id = id, .StringRepresentation = code.Value, .B2CCustomerId = ClientId(order.CompanyCode, order.Client_Code)}
        End Function

        Private Shared Function ClientId(ByVal companyCode As GBString, ByVal code As GBString) As String
            Return If(code.Value = "", Nothing, GGBasic.FormatId(companyCode, code))
        End Function
    End Class

End Namespace
