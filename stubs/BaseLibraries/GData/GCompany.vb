' Stand-in for the maker's GData library: companies, cash desks and their sale profiles
' (GCashDeskModel), cashiers and their rights, payment types, taxes and groups, with the finders
' GGData offers on them.
Imports System.Collections.Generic
Imports System.Linq
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GCompany
        Inherits GDataRecord
        Public Code As New GBString
        Public Name As New GBString
        Public Address1 As New GBString
        Public Address2 As New GBString
        Public Address3 As New GBString
        Public PostCode As New GBString
        Public Town As New GBString
        Public Country As New GBString
        Public TelephonNumber As New GBString
        Public FaxNumber As New GBString
        Public Mail As New GBString
        Public MailServerName As New GBString
        Public MailServerPort As Integer = 25
        Public MailServerLogin As New GBString
        Public MailServerPwd As New GBString
        Public MailSSL As New GBBoolean
        Public TaxID As New GBString
        Public LegalStatus As New GBString
        Public ExternRef As New GBString
        Public Logo As Byte()
        Public UseTax As New GBBoolean
        Public WithDongle As New GBBoolean
        Public AutomaticMoreInfoCancel As New GBBoolean
        ''' <summary>
        ''' The company's own (default) price group.
        ''' </summary>
        Public PriceGroup_CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
        Public ReceiptSupport_CompanyCode As New GBString
        Public ReceiptSupport_Code As New GBString
        Public DuplicateSupport_CompanyCode As New GBString
        Public DuplicateSupport_Code As New GBString
        Public CDuplicateSupport_CompanyCode As New GBString
        Public CDuplicateSupport_Code As New GBString
        Public AddReportInfo_CompanyCode As New GBString
        Public AddReportInfo_Code As New GBString
        Public FreeBookInfo1_CompanyCode As New GBString
        Public FreeBookInfo1_Code As New GBString
        Public FreeBookInfo2_CompanyCode As New GBString
        Public FreeBookInfo2_Code As New GBString

        Public Function Find(ByVal code As Object) As Boolean
            Return FindBy("Code", code)
        End Function

        ''' <summary>
        ''' True when the company has the option (a GCompanyOption row).
        ''' </summary>
        Public Function Allow(ByVal [option] As Object) As Boolean
            Return New GCompanyOption().FindBy("CompanyCode", Code, "Option", [option])
        End Function

        ''' <summary>
        ''' The printing format of the company's receipt support on a printer type.
        ''' </summary>
        Public Function FindReceiptPrintingFormat(ByVal printerTypeCode As Object, ByRef format As GPrintingFormat) As Boolean
            Return GPrintingFormatLink.FindFormat(ReceiptSupport_CompanyCode, ReceiptSupport_Code, printerTypeCode, EPFType.SALE, "", Nothing, format)
        End Function

        ''' <summary>
        ''' The printing format of the company's duplicate support (of its cancel duplicate support
        ''' for a cancel) on a printer type.
        ''' </summary>
        Public Function FindDuplicatePrintingFormat(ByVal printerTypeCode As Object, ByVal pfType As EPFType, ByRef format As GPrintingFormat) As Boolean
            If pfType = EPFType.CANCEL Then
                Return GPrintingFormatLink.FindFormat(CDuplicateSupport_CompanyCode, CDuplicateSupport_Code, printerTypeCode, EPFType.DUPLICATE, "", Nothing, format)
            End If
            Return GPrintingFormatLink.FindFormat(DuplicateSupport_CompanyCode, DuplicateSupport_Code, printerTypeCode, EPFType.DUPLICATE, "", Nothing, format)
        End Function
    End Class

    Public Class GCompanyOption
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public [Option] As String = ""
    End Class

    ''' <summary>
    ''' A cash desk, found by the lock key of its machine. The Connected* columns keep who works
    ''' on it with which sale profile.
    ''' </summary>
    Public Class GCashDesk
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public LockKey As String = ""
        Public Type As ECashDeskType
        Public Sale As New GBBoolean
        Public Authorization As ECashDeskAuthorization
        Public AutoReceiveInventory As Boolean
        Public AutoSendShift As Boolean
        ''' <summary>
        ''' The master cash desk data is received from, and the one shifts are sent to.
        ''' </summary>
        Public MasterReceive_Code As String = ""
        Public MasterSend_Code As String = ""
        Public ConnectedModel_Code As String = ""
        Public ConnectedUser_Code As String = ""
        Public ConnectedState As Integer

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function TypeCodeIs(ByVal type As ECashDeskType) As Boolean
            Return Me.Type = type
        End Function

        Public Function GetAuthorization() As ECashDeskAuthorization
            Return Authorization
        End Function

        Public Function FindMaster(ByRef master As GCashDesk, ByVal direction As ETransmissionDirection) As Boolean
            If master Is Nothing Then master = New GCashDesk
            Dim code = If(direction = ETransmissionDirection.tdReceive, MasterReceive_Code, MasterSend_Code)
            If code = "" Then Return NotFound("Master of cash desk " & Me.Code.Value)
            Return master.Find(CompanyCode, code)
        End Function

        ''' <summary>
        ''' The sale profiles the cash desk may work with.
        ''' </summary>
        Public Function GetCashDeskModels() As GCollection(Of GCashDeskModel)
            Dim result As New GCollection(Of GCashDeskModel)
            For Each link In AllBy(Of GCashDeskCashDeskModel)("CompanyCode", CompanyCode, "CashDesk_Code", Code)
                Dim model As New GCashDeskModel
                If model.Find(link.CashDeskModel_CompanyCode, link.CashDeskModel_Code) Then result.Add(model)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Records that the cashier works on the cash desk with the sale profile (state 1) and
        ''' writes it to the data file.
        ''' </summary>
        Public Function Connect(ByVal model As GCashDeskModel, ByVal userCode As Object, ByVal state As Integer) As Boolean
            If Not IsStored AndAlso Not Find(CompanyCode, Code) Then Return False
            ConnectedModel_Code = If(model Is Nothing, "", model.Code.Value)
            ConnectedUser_Code = Txt(userCode)
            ConnectedState = state
            Return Update()
        End Function
    End Class

    Public Class GCashDeskCashDeskModel
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public CashDesk_Code As New GBString
        Public CashDeskModel_CompanyCode As New GBString
        Public CashDeskModel_Code As New GBString
    End Class

    ''' <summary>
    ''' A sale profile: what a cash desk sells (its price groups, hence their tickets, and its
    ''' contract customers), behind a password.
    ''' </summary>
    Public Class GCashDeskModel
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public Password As String = ""
        Public LockContractCustomer As New GBBoolean

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function Validate(ByVal password As Object) As Boolean
            If Txt(password) = Me.Password Then Return True
            GGData.GB.Error.InitWithString("Wrong password for the sale profile " & Code.Value, GBasic.GDeclaration.EErrorLevel.error, "GCashDeskModel", "Validate", Code.Value)
            Return False
        End Function

        ''' <summary>
        ''' The contract customers, price groups and tickets of the profile: its own rows in
        ''' GCashDeskModelPriceGroup and GCashDeskModelContractCustomer, or, without rows, the
        ''' company's price groups to sale and all its contract customers.
        ''' </summary>
        Public Function GetLimitations(ByRef customers As GCollectionGContractCustomer, ByRef priceGroups As GCollectionGPriceGroup, ByRef products As GCollectionGTicket) As Boolean
            customers = New GCollectionGContractCustomer
            priceGroups = New GCollectionGPriceGroup
            products = New GCollectionGTicket
            Dim groupLinks = AllBy(Of GCashDeskModelPriceGroup)("CompanyCode", CompanyCode, "CashDeskModel_Code", Code)
            If groupLinks.Count = 0 Then
                For Each group In AllBy(Of GPriceGroup)("CompanyCode", CompanyCode, "Sale", True)
                    priceGroups.Add(group)
                Next
            Else
                For Each link In groupLinks
                    Dim group As New GPriceGroup
                    If Not group.Find(link.PriceGroup_CompanyCode, link.PriceGroup_Code) Then Return False
                    priceGroups.Add(group)
                Next
            End If
            For Each group In priceGroups
                Dim tickets As New GCollectionGTicket
                group.FindProducts(tickets)
                For Each ticket In tickets
                    products.AddOnce(ticket)
                Next
            Next
            Dim customerLinks = AllBy(Of GCashDeskModelContractCustomer)("CompanyCode", CompanyCode, "CashDeskModel_Code", Code)
            If customerLinks.Count = 0 Then
                For Each customer In AllBy(Of GContractCustomer)("CompanyCode", CompanyCode)
                    customers.Add(customer)
                Next
            Else
                For Each link In customerLinks
                    Dim customer As New GContractCustomer
                    If Not customer.Find(link.ContractCustomer_CompanyCode, link.ContractCustomer_Code) Then Return False
                    customers.Add(customer)
                Next
            End If
            Return True
        End Function
    End Class

    Public Class GCashDeskModelPriceGroup
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public CashDeskModel_Code As New GBString
        Public PriceGroup_CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
    End Class

    Public Class GCashDeskModelContractCustomer
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public CashDeskModel_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
    End Class

    ''' <summary>
    ''' A cashier, with a password and the rights of GCashierRight; an administrator has every
    ''' right.
    ''' </summary>
    Public Class GCashier
        Inherits GDataRecord

        ''' <summary>
        ''' Rights the callers name through constants.
        ''' </summary>
        Public NotInheritable Class Right
            Public Const SSale As String = "SSale"
            Public Const SAdjustment As String = "SAdjustment"
            Public Const SNewCashDesk As String = "SNewCashDesk"
            Public Const SAdjSubstractSale As String = "SAdjSubstractSale"
        End Class

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        Public Password As String = ""
        Public IsAdmin As Boolean

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        Public Function Allow(ByVal right As Object) As Boolean
            If IsAdmin Then Return True
            Return New GCashierRight().FindBy("CompanyCode", CompanyCode, "Cashier_Code", Code, "Right", right)
        End Function
    End Class

    Public Class GCashierRight
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Cashier_Code As New GBString
        Public Right As String = ""
    End Class

    ''' <summary>
    ''' A payment type, in its default currency or in a currency the cashier selects.
    ''' </summary>
    Public Class GPaymentType
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public Sale As New GBBoolean
        Public Cash As New GBBoolean
        Public UseCashDrawer As New GBBoolean
        Public SelectCurrency As New GBBoolean
        Public PrincipalCurrency As New GBBoolean
        Public DefaultCurrency_CompanyCode As New GBString
        Public DefaultCurrency As New GBString

        Private _links As List(Of GPaymentTypeMoreInfo)
        Private _linkIndex As Integer

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' The first more-info asked with the payment type, whether it is shown and its position.
        ''' </summary>
        Public Function FindFirstLinkMoreInfo(ByRef moreInfo As GMoreInfo, ByRef visible As Boolean, ByRef position As Short) As Boolean
            _links = AllBy(Of GPaymentTypeMoreInfo)("CompanyCode", CompanyCode, "PaymentType_Code", Code).OrderBy(Function(l) l.Position).ToList()
            _linkIndex = 0
            Return FindNextLinkMoreInfo(moreInfo, visible, position)
        End Function

        Public Function FindNextLinkMoreInfo(ByRef moreInfo As GMoreInfo, ByRef visible As Boolean, ByRef position As Short) As Boolean
            Do While _links IsNot Nothing AndAlso _linkIndex < _links.Count
                Dim link = _links(_linkIndex)
                _linkIndex += 1
                If moreInfo Is Nothing Then moreInfo = New GMoreInfo
                If moreInfo.Find(link.MoreInfo_CompanyCode, link.MoreInfo_Code) Then
                    visible = link.Visible
                    position = link.Position
                    Return True
                End If
            Loop
            _links = Nothing
            Return False
        End Function
    End Class

    Public Class GPaymentTypeMoreInfo
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public PaymentType_Code As New GBString
        Public MoreInfo_CompanyCode As New GBString
        Public MoreInfo_Code As New GBString
        Public Visible As Boolean
        Public Position As Short
    End Class

    Partial Public Class GGData

        Public Function FindCompany(ByVal code As Object, ByRef company As GCompany) As Boolean
            If company Is Nothing Then company = New GCompany
            Return company.Find(code)
        End Function

        Public Function FindFirstCompany(ByRef company As GCompany) As Boolean
            If company Is Nothing Then company = New GCompany
            Return company.FindFirstBy()
        End Function

        Public Function FindNextCompany(ByRef company As GCompany) As Boolean
            Return company IsNot Nothing AndAlso company.FindNextBy()
        End Function

        Public Function FindCashDesk(ByVal companyCode As Object, ByVal code As Object, ByRef cashDesk As GCashDesk) As Boolean
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            Return cashDesk.Find(companyCode, code)
        End Function

        ''' <summary>
        ''' The cash desk of the company whose lock key is the machine's.
        ''' </summary>
        Public Function FindCashDeskWithLockKey(ByVal companyCode As Object, ByVal lockKey As Object, ByRef cashDesk As GCashDesk) As Boolean
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            Return GDataRecord.Txt(lockKey) <> "" AndAlso cashDesk.FindBy("CompanyCode", companyCode, "LockKey", lockKey)
        End Function

        Public Function FindFirstCashDesk(ByVal companyCode As Object, ByRef cashDesk As GCashDesk) As Boolean
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            Return cashDesk.FindFirstBy("CompanyCode", companyCode)
        End Function

        Public Function FindNextCashDesk(ByRef cashDesk As GCashDesk) As Boolean
            Return cashDesk IsNot Nothing AndAlso cashDesk.FindNextBy()
        End Function

        Public Function FindCashDeskModel(ByVal companyCode As Object, ByVal code As Object, ByRef model As GCashDeskModel) As Boolean
            If model Is Nothing Then model = New GCashDeskModel
            Return model.Find(companyCode, code)
        End Function

        Public Function FindFirstCashDeskModel(ByVal companyCode As Object, ByRef model As GCashDeskModel) As Boolean
            If model Is Nothing Then model = New GCashDeskModel
            Return model.FindFirstBy("CompanyCode", companyCode)
        End Function

        Public Function FindNextCashDeskModel(ByRef model As GCashDeskModel) As Boolean
            Return model IsNot Nothing AndAlso model.FindNextBy()
        End Function

        ''' <summary>
        ''' Logs a cashier in: finds the cashier and, when checkPassword is True, compares the
        ''' password. False, with the error set, when either fails.
        ''' </summary>
        Public Function Connect(ByVal companyCode As Object, ByVal code As Object, ByVal password As Object, ByVal checkPassword As Boolean,
                                ByRef cashier As GCashier, ByVal cashDesk As GCashDesk) As Boolean
            Dim found As New GCashier
            If Not found.Find(companyCode, code) Then Return False
            If checkPassword AndAlso found.Password <> GDataRecord.Txt(password) Then
                GB.Error.InitWithString("Wrong password", GBasic.GDeclaration.EErrorLevel.error, "GGData", "Connect", GDataRecord.Txt(code))
                Return False
            End If
            cashier = found
            Return True
        End Function

        Public Function FindPaymentType(ByVal companyCode As Object, ByVal code As Object, ByRef paymentType As GPaymentType) As Boolean
            If paymentType Is Nothing Then paymentType = New GPaymentType
            Return paymentType.Find(companyCode, code)
        End Function

        ''' <summary>
        ''' The first payment type of the company: of those to sale when sale is True; the term
        ''' payment (GDConfig) is left out when withTermPayment is False.
        ''' </summary>
        Public Function FindFirstPaymentTypeToSale(ByVal company As GCompany, ByVal sale As Boolean, ByVal withTermPayment As Boolean, ByRef paymentType As GPaymentType) As Boolean
            If paymentType Is Nothing Then paymentType = New GPaymentType
            _paymentWithTerm = withTermPayment
            Dim found = If(sale, paymentType.FindFirstBy("CompanyCode", company.Code, "Sale", True), paymentType.FindFirstBy("CompanyCode", company.Code))
            If found AndAlso IsLeftOut(paymentType) Then Return FindNextPaymentTypeToSale(paymentType)
            Return found
        End Function

        Public Function FindNextPaymentTypeToSale(ByRef paymentType As GPaymentType) As Boolean
            Do While paymentType IsNot Nothing AndAlso paymentType.FindNextBy()
                If Not IsLeftOut(paymentType) Then Return True
            Loop
            Return False
        End Function

        Private _paymentWithTerm As Boolean = True

        Private Function IsLeftOut(ByVal paymentType As GPaymentType) As Boolean
            Return Not _paymentWithTerm AndAlso paymentType.Code.Value = GDConfig.TermPayment_Code.Value AndAlso paymentType.CompanyCode.Value = GDConfig.TermPayment_CompanyCode.Value
        End Function

        Public Function FindTax(ByVal companyCode As Object, ByVal code As Object, ByRef tax As GTax) As Boolean
            If tax Is Nothing Then tax = New GTax
            Return tax.FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' The rate of a tax at a date: the rate with the latest start not after the date.
        ''' </summary>
        Public Function FindTaxRate(ByVal companyCode As Object, ByVal code As Object, ByVal [date] As GBDate, ByVal rate As GBDouble) As Boolean
            Dim found As Decimal
            If Not TaxRateAt(companyCode, code, [date], found) Then Return False
            rate.Value = found
            Return True
        End Function

        Public Function FindTaxRate(ByVal companyCode As Object, ByVal code As Object, ByVal [date] As GBDate, ByVal rate As GBInteger) As Boolean
            Dim found As Decimal
            If Not TaxRateAt(companyCode, code, [date], found) Then Return False
            rate.Value = CShort(found)
            Return True
        End Function

        Private Function TaxRateAt(ByVal companyCode As Object, ByVal code As Object, ByVal [date] As GBDate, ByRef rate As Decimal) As Boolean
            Dim best = New GTaxRate().AllBy(Of GTaxRate)("CompanyCode", companyCode, "Tax_Code", code).
                Where(Function(r) r.StartDate.Value <= [date].Value).OrderByDescending(Function(r) r.StartDate.Value).FirstOrDefault()
            If best Is Nothing Then Return GDataRecord.NotFound("TaxRate " & GDataRecord.Txt(code))
            rate = best.Rate
            Return True
        End Function

        Public Function FindGroup(ByVal companyCode As Object, ByVal groupType As Object, ByVal code As Object, ByRef group As GGroup) As Boolean
            If group Is Nothing Then group = New GGroup
            Return group.FindBy("CompanyCode", companyCode, "GroupType", groupType, "Code", code)
        End Function

        ''' <summary>
        ''' The groups of a type that hold a ticket (company, code and usage).
        ''' </summary>
        Public Function GetGroupFromTicket(ByVal ticket As GTicketCodeUsage, ByVal groupType As EGroupTypeCode) As List(Of GGroup)
            Dim result As New List(Of GGroup)
            For Each link In New GGroupTicket().AllBy(Of GGroupTicket)("Ticket_CompanyCode", ticket.CompanyCode, "Ticket_Code", ticket.Code, "Group_Type", groupType)
                If link.Ticket_Usage <> 0 AndAlso link.Ticket_Usage.ToString() <> ticket.Usage Then Continue For
                Dim group As New GGroup
                If FindGroup(link.CompanyCode, link.Group_Type, link.Group_Code, group) Then result.Add(group)
            Next
            Return result
        End Function

    End Class

End Namespace
