' Stand-in for the maker's GDta library (the data of the partner web service and of the catalogue
' publisher): its enums, the connection GMDB, the statics of GGDta and the G records, over the
' store "GDta" (GBasic.GStore: the XML file that G7.ini names under [Data] GDta).
Imports System.Collections.Generic
Imports GBasic
Imports GDta.GDeclaration
Imports GDta.GDTAPersist

Namespace GDta.GDeclaration

    ''' <summary>
    ''' The service a session runs: "E" and the service's name.
    ''' </summary>
    Public Enum EContractorService
        EApplicationStart
        EGetProductCatalog
        EGetContractorData
        EBookOrders
        ECancelItems
        ECancelTicketItems
        EBlockIdentifications
        EUnblockIdentifications
        ECheckOrderConsumptionStatus
        ECheckOnlineStatus
        EGetPermission
        EGetPermissions
        EBlockPermissions
        EUnblockPermissions
        EGetVersion
    End Enum

    Public Enum EControlType
        ECT_None
        eAC_370
    End Enum

    Public Enum ELogType
        Debug
        Information
        Warning
        [Error]
    End Enum

    Public Enum EOrderType
        Custom
        AdditionalRequirements
        Ticket
    End Enum

    Public Enum EOperationType
        Locked
    End Enum

    Public Enum EDeliveryMode
        SalesChannelDelivered
        ClientDelivered
        OperatorDelivered
    End Enum

    Public Enum EIntegrationStatus
        ERegistered
        EProduced
        ECanceled
    End Enum

    Public Enum EGender
        None
        Male
        Female
    End Enum

End Namespace

Namespace GDta

    ''' <summary>
    ''' A record of the GDta store, with the finders the library's classes share.
    ''' </summary>
    Public MustInherit Class GDtaRecord
        Inherits GRecord

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return "GDta"
            End Get
        End Property

        Friend Shared Function FindAll(Of T As {GDtaRecord, New})(ParamArray criteria() As Object) As List(Of T)
            Return New T().StoreFindAll(Of T)(criteria)
        End Function

        ''' <summary>
        ''' The first matching record, or Nothing with GB.Error set.
        ''' </summary>
        Friend Shared Function FindOne(Of T As {GDtaRecord, New})(ParamArray criteria() As Object) As T
            Dim record As New T
            Return If(record.StoreFind(criteria), record, Nothing)
        End Function

        Friend Shared Sub DeleteAll(Of T As {GDtaRecord, New})(ParamArray criteria() As Object)
            SyncLock GGDta.Store.SyncRoot
                For Each row In New T().StoreRows(criteria)
                    row.Delete()
                Next
            End SyncLock
        End Sub

        Friend Function Add(ByVal commit As Boolean) As Boolean
            Return StoreAdd(commit)
        End Function

        Friend Function Update(ByVal commit As Boolean) As Boolean
            Return StoreUpdate(commit)
        End Function

        Friend Function Delete(ByVal commit As Boolean) As Boolean
            Return StoreDelete(commit)
        End Function
    End Class

    ''' <summary>
    ''' A connection to the store. The store is one DataSet for the whole process, so a transaction
    ''' holds the store's lock until it ends: other connections wait instead of seeing, committing or
    ''' rolling back its rows.
    ''' </summary>
    Public Class GMDB
        Implements IDisposable

        Private _inTransaction As Boolean

        Public Sub BeginTransaction()
            Threading.Monitor.Enter(GGDta.Store.SyncRoot)
            _inTransaction = True
        End Sub

        Public Sub EndTransaction(ByVal commit As Boolean)
            If Not _inTransaction Then Return
            Try
                If commit Then GGDta.Store.Commit() Else GGDta.Store.Rollback()
            Finally
                _inTransaction = False
                Threading.Monitor.Exit(GGDta.Store.SyncRoot)
            End Try
        End Sub

        ''' <summary>
        ''' An open transaction is rolled back (only on the thread that began it).
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _inTransaction AndAlso Threading.Monitor.IsEntered(GGDta.Store.SyncRoot) Then EndTransaction(False)
        End Sub
    End Class

    Public Class GGDta

        Friend Shared ReadOnly Property Store As GStore
            Get
                Return GStore.Get("GDta")
            End Get
        End Property

        ''' <summary>
        ''' Reads the data file again; False when G7.ini names none or it is missing.
        ''' </summary>
        Public Shared Function Init() As Boolean
            GStore.Open("GDta")
            Return ConnectDB(Nothing)
        End Function

        Public Shared Function ConnectDB(ByVal mdb As GMDB) As Boolean
            If IO.File.Exists(Store.FileName) Then Return True
            Return Fail("Data file not found", "ConnectDB", Store.FileName)
        End Function

        Friend Shared Function Fail(ByVal text As String, ByVal method As String, ByVal info As String) As Boolean
            Dim gb = New GBGlobal().GB
            gb.Error.InitWithString(text, GBasic.GDeclaration.EErrorLevel.error, "GGDta", method, info)
            Return False
        End Function

        ''' <summary>
        ''' The config row of every company.
        ''' </summary>
        Public Shared Function GetAllConfigs(ByVal mdb As GMDB) As List(Of GConfig)
            Return GDtaRecord.FindAll(Of GConfig)()
        End Function

        Public Shared Function GetPartners(ByVal companyCode As GBString, ByVal mdb As GMDB) As List(Of GPartner)
            Return GDtaRecord.FindAll(Of GPartner)("CompanyCode", companyCode)
        End Function

        ''' <summary>
        ''' The data's version: the value of the counter "Version".
        ''' </summary>
        Public Shared Function GetVersion(ByVal mdb As GMDB) As String
            Dim counter As New GCounter
            Return If(counter.Find(New GBString("Version"), mdb), CStr(counter.CValue), "")
        End Function

        ''' <summary>
        ''' The access-control serial number of a booked ticket's permission.
        ''' </summary>
        Public Shared Function GetACPermissionSerialNumber(ByVal permissionSerialNumber As GBString, ByVal mdb As GMDB, ByRef acPermissionSerialNumber As String) As Boolean
            Dim ticket = GDtaRecord.FindOne(Of TicketItem)("PermissionSerialNumber", permissionSerialNumber, "IsCancelation", False)
            If ticket Is Nothing Then Return False
            acPermissionSerialNumber = ticket.ACPermissionSerialNumber
            Return True
        End Function

        Public Shared Function GetPermissionSerialNumber(ByVal acPermissionSerialNumber As GBString, ByVal mdb As GMDB, ByRef permissionSerialNumber As String) As Boolean
            Dim ticket = GDtaRecord.FindOne(Of TicketItem)("ACPermissionSerialNumber", acPermissionSerialNumber, "IsCancelation", False)
            If ticket Is Nothing Then Return False
            permissionSerialNumber = ticket.PermissionSerialNumber
            Return True
        End Function

        ''' <summary>
        ''' The highest number of the company's contact ids made by a cash desk: the cash desk's code
        ''' followed by seven digits; 0 when there is none.
        ''' </summary>
        Public Shared Function GetLastContactID(ByVal companyCode As GBString, ByVal cashDeskCode As GBString, ByVal mdb As GMDB) As Long
            Dim last As Long
            For Each contact In GContact.FindAllKinds("CompanyCode", companyCode)
                Dim id = contact.ContactID.Value
                Dim number As Long
                If id.Length = cashDeskCode.Value.Length + 7 AndAlso id.StartsWith(cashDeskCode.Value) AndAlso
                   Long.TryParse(id.Substring(cashDeskCode.Value.Length), number) Then last = Math.Max(last, number)
            Next
            Return last
        End Function
    End Class

    ''' <summary>
    ''' The config row of a company: its access-control type and the address of that system.
    ''' </summary>
    Public Class GConfig
        Inherits GDtaRecord
        Public CompanyCode As New GBString
        Public ACType As EControlType
        Public Url As New GBString
    End Class

    Public Class GPartner
        Inherits GDtaRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public CashDeskCode As New GBString
        Public Anonymous_ContactID As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString, ByVal mdb As GMDB) As Boolean
            Return StoreFind("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' Writes the partner's anonymous contact id back.
        ''' </summary>
        Public Function UpdateAnonymousContact(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Update(commit)
        End Function
    End Class

    ''' <summary>
    ''' A ticket seller of a partner.
    ''' </summary>
    Public Class GPartnerB2B
        Inherits GDtaRecord
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public TicketSellerId As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString, ByVal ticketSellerId As GBString, ByVal mdb As GMDB) As Boolean
            Return StoreFind("Partner_CompanyCode", companyCode, "Partner_Code", code, "TicketSellerId", ticketSellerId)
        End Function
    End Class

    ''' <summary>
    ''' The lock a catalogue publication holds on a partner's contract while it runs.
    ''' </summary>
    Public Class GpartnerContractLock
        Inherits GDtaRecord
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString

        Public Function IsPublicationRunning(ByVal partnerCompanyCode As GBString, ByVal partnerCode As GBString, ByVal contractCompanyCode As GBString, ByVal contractCode As GBString, ByVal mdb As GMDB) As Boolean
            Return StoreRows("Partner_CompanyCode", partnerCompanyCode, "Partner_Code", partnerCode, "Contract_CompanyCode", contractCompanyCode, "Contract_Code", contractCode).Count > 0
        End Function
    End Class

    Public Class GAuditLog
        Inherits GDtaRecord
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public State As New GBString
        Public Service As EContractorService
        Public LogType As ELogType
        Public LogDate As Date

        Public Function AddNew(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            LogDate = Date.Now
            Return Add(commit)
        End Function
    End Class

    Public Class GCounter
        Inherits GDtaRecord
        Public CKey As New GBString
        Public CValue As Long

        Public Function Find(ByVal key As GBString, ByVal mdb As GMDB) As Boolean
            Return StoreFind("CKey", key)
        End Function

        Public Function AddNew(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Add(commit)
        End Function

        Public Overloads Function Update(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Update(commit)
        End Function
    End Class

    ''' <summary>
    ''' A contact of a company; each kind has its table. UpdateContactData replaces the stored row
    ''' of the same company and id.
    ''' </summary>
    Public MustInherit Class GContact
        Inherits GDtaRecord
        Public CompanyCode As New GBString
        Public ContactID As New GBString
        Public DTAContactID As New GBString
        Public Abbreviation As New GBString
        Public Salutation As New GBString
        Public Phone As New GBString
        Public MobilePhone As New GBString
        Public Fax As New GBString
        Public EMail As New GBString
        Public Website As New GBString
        Public UpdateNeeded As New GBBoolean

        Friend Shared Function FindAllKinds(ParamArray criteria() As Object) As List(Of GContact)
            Dim result As New List(Of GContact)
            result.AddRange(FindAll(Of GB2CContact)(criteria))
            result.AddRange(FindAll(Of GGroupContact)(criteria))
            result.AddRange(FindAll(Of GB2BContact)(criteria))
            Return result
        End Function

        Public Shared Function GetContact(ByVal companyCode As GBString, ByVal contactID As GBString, ByVal mdb As GMDB) As GContact
            Dim found = FindAllKinds("CompanyCode", companyCode, "ContactID", contactID)
            Return If(found.Count > 0, found(0), Nothing)
        End Function

        Public Function AddNew(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Add(commit)
        End Function

        Public Function UpdateContactData(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Dim stored = GetContact(CompanyCode, ContactID, mdb)
            If stored Is Nothing Then Return GGDta.Fail("Contact not found", "UpdateContactData", ContactID.Value)
            stored.Delete(False)
            Return Add(commit)
        End Function

        Public Function DeleteAllAddresses(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            DeleteAll(Of GAddress)("Contact_CompanyCode", CompanyCode, "Contact_ContactID", ContactID)
            If commit Then GGDta.Store.Commit()
            Return True
        End Function

        Public Function DeleteAllAttributes(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            DeleteAll(Of GContactAttribute)("Contact_CompanyCode", CompanyCode, "Contact_ContactID", ContactID)
            If commit Then GGDta.Store.Commit()
            Return True
        End Function
    End Class

    Public Class GB2CContact
        Inherits GContact
        Public Photo As Byte()
        Public Title As New GBString
        Public FirstName As New GBString
        Public MiddleName As New GBString
        Public LastName As New GBString
        Public AdditionalFirstName As New GBString
        Public AdditionalLastName As New GBString
        Public Nationality As New GBString
        Public ClientCode As New GBString
        Public AcceptsMailing As New GBBoolean
        Public BirthDate As New GBDate
        Public Gender As EGender
    End Class

    Public Class GGroupContact
        Inherits GContact
        Public Name As New GBString
        Public Description As New GBString
    End Class

    Public Class GB2BContact
        Inherits GContact
        Public Name As New GBString
        Public Description As New GBString
        Public AdditionalName As New GBString
        Public Iban As New GBString
        Public Unique_Id As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
    End Class

    Public Class GAddress
        Inherits GDtaRecord
        Public Position As Integer
        Public FirstAddress As New GBString
        Public SecondAddress As New GBString
        Public ThirdAddress As New GBString
        Public FourthAddress As New GBString
        Public City As New GBString
        Public PostalCode As New GBString
        Public Region As New GBString
        Public Country As New GBString
        Public Contact_CompanyCode As New GBString
        Public Contact_ContactID As New GBString

        Public Function AddNew(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Add(commit)
        End Function
    End Class

    Public Class GContactAttribute
        Inherits GDtaRecord
        Public AKey As New GBString
        Public StringValue As New GBString
        Public Contact_CompanyCode As New GBString
        Public Contact_ContactID As New GBString

        Public Function AddNew(ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Return Add(commit)
        End Function
    End Class

    ''' <summary>
    ''' A sale contract: the cash desk model its catalogue is based on.
    ''' </summary>
    Public Class GContract
        Inherits GDtaRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public CashDeskModelCode As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return StoreFind("CompanyCode", companyCode, "Code", code)
        End Function
    End Class

    ''' <summary>
    ''' The published catalogue of a partner's contract, as XML.
    ''' </summary>
    Public Class GTicketCatalogue
        Inherits GDtaRecord
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public Catalogue As New GBString
    End Class

    ''' <summary>
    ''' The contractor data published with a partner's contract, as XML.
    ''' </summary>
    Public Class GContractor
        Inherits GDtaRecord
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public Contractor As New GBString
    End Class

End Namespace
