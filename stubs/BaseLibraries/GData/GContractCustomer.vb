' Stand-in for the maker's GData library: contract (B2B) customers and their contracts. A
' customer's contract is a company contract (GData.GContract) or a contract of one of the
' contract libraries (GDCBlock, GDCBedDay, GDCComm, GDCReservation, GDCRide), all kept in the
' store "GData"; the price groups a contract sells are GContractPriceGroup rows.
Imports System.Collections.Generic
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GContractCustomer
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        Public Address1 As New GBString
        Public Address2 As New GBString
        Public Address3 As New GBString
        Public PostCode As New GBString
        Public Town As New GBString
        Public Country As New GBString
        Public Mail As New GBString
        Public Comment As New GBString
        Public CustomerType_CompanyCode As New GBString
        Public CustomerType_Code As New GBString
        Public ContractType As EContractCUType
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public PaymentGroup_CompanyCode As New GBString
        Public PaymentGroup_Type As New GBString
        Public PaymentGroup_Code As New GBString
        Public OrderEntry As New GBBoolean
        Public CashDeskPayment As New GBBoolean
        Public TermPaymentForInternet As New GBBoolean
        Public NumberOfVoucher As New GBBoolean
        Public DeliveryNoteValid As New GBBoolean
        ''' <summary>
        ''' EDeliveryNoteProperties flags of the big and the small delivery note.
        ''' </summary>
        Public BigDeliveryNote As Integer
        Public SmallDeliveryNote As Integer
        Public DeliveryNoteCopyQuantity As Integer = 1
        ''' <summary>
        ''' Sales to the customer are allowed between these dates (open when null) unless blocked.
        ''' </summary>
        Public StartDate As New GBDate
        Public EndDate As New GBDate
        Public Blocked As Boolean

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' True when the customer may be sold to today; False, with the error set, when blocked
        ''' or out of its dates.
        ''' </summary>
        Public Function ValidateContractCustomerSale() As Boolean
            If Not Blocked AndAlso InRange(Date.Today, New GBDate(StartDate.Value.Date), New GBDate(If(EndDate.DateTimeIsNull(), Date.MinValue, EndDate.EndOfDay()))) Then Return True
            GGData.GB.Error.InitWithString("No sale to contract customer " & Code.Value, GBasic.GDeclaration.EErrorLevel.error, "GContractCustomer", "ValidateContractCustomerSale", Code.Value)
            Return False
        End Function

        ''' <summary>
        ''' The contract customers of a company with a customer type (all when the type is empty):
        ''' items with the customer's code and its company code as suffix. Blocked customers only
        ''' with withBlocked, only those who may enter orders with onlyOrderEntry.
        ''' </summary>
        Public Shared Function MakeItemListFromCustomerType(ByVal company As GCompany, ByVal withBlocked As Boolean, ByVal onlyOrderEntry As Boolean,
                                                            ByVal customerTypeCompanyCode As Object, ByVal customerTypeCode As Object) As GItemList
            Dim result As New GItemList
            If company Is Nothing Then Return result
            For Each customer In New GContractCustomer().AllBy(Of GContractCustomer)("CompanyCode", company.Code)
                If Txt(customerTypeCode) <> "" AndAlso (customer.CustomerType_CompanyCode.Value <> Txt(customerTypeCompanyCode) OrElse customer.CustomerType_Code.Value <> Txt(customerTypeCode)) Then Continue For
                If customer.Blocked AndAlso Not withBlocked Then Continue For
                If onlyOrderEntry AndAlso Not customer.OrderEntry.Value Then Continue For
                result.Add(New GItem With {.Code = customer.Code.Value, .Suffix = customer.CompanyCode.Value})
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' A contract of a contract customer; each contract library has its own table.
    ''' </summary>
    Public MustInherit Class GAbstractGContract
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public PriceGroup_CompanyCode As New GBString

        Friend Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' The price groups the contract sells.
        ''' </summary>
        Public Function GetSalePriceGroupeList(ByRef priceGroups As GCollectionGCodeAndCompany) As Boolean
            If priceGroups Is Nothing Then priceGroups = New GCollectionGCodeAndCompany
            For Each link In AllBy(Of GContractPriceGroup)("Contract_Table", TableName, "CompanyCode", CompanyCode, "Contract_Code", Code)
                priceGroups.Add(New GCodeAndCompany(link.PriceGroup_Code.Value, link.PriceGroup_CompanyCode.Value))
            Next
            Return True
        End Function
    End Class

    ''' <summary>
    ''' A price group sold by a contract (Contract_Table names the contract's table).
    ''' </summary>
    Public Class GContractPriceGroup
        Inherits GDataRecord
        Public Contract_Table As String = ""
        Public CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public PriceGroup_CompanyCode As New GBString
        Public PriceGroup_Code As New GBString
    End Class

    ''' <summary>
    ''' A company contract.
    ''' </summary>
    Public Class GContract
        Inherits GAbstractGContract
        Public PrivilegedPriceGroup As New GBString
    End Class

    ''' <summary>
    ''' A contract library: finds its contracts.
    ''' </summary>
    Public MustInherit Class GAbstractGDCComponent
        Protected MustOverride Function NewContract() As GAbstractGContract

        Public Function FindContract(ByVal companyCode As Object, ByVal code As Object, ByRef contract As GAbstractGContract) As Boolean
            Dim found = NewContract()
            If Not found.Find(companyCode, code) Then Return False
            contract = found
            Return True
        End Function
    End Class

    Friend Class GDCComponent(Of T As {GAbstractGContract, New})
        Inherits GAbstractGDCComponent

        Protected Overrides Function NewContract() As GAbstractGContract
            Return New T
        End Function
    End Class

    Partial Public Class GGData

        Public Function FindContractCustomer(ByVal companyCode As Object, ByVal code As Object, ByRef customer As GContractCustomer) As Boolean
            If customer Is Nothing Then customer = New GContractCustomer
            Return customer.Find(companyCode, code)
        End Function

        ''' <summary>
        ''' A company contract.
        ''' </summary>
        Public Function FindContract(ByVal companyCode As Object, ByVal code As Object, ByRef contract As GAbstractGContract) As Boolean
            Return New GDCComponent(Of GContract)().FindContract(companyCode, code, contract)
        End Function

        ''' <summary>
        ''' The contract library of a contract type; Nothing for the company and self-payer types.
        ''' </summary>
        Public Function GetGDCComponentFromEnum(ByVal contractType As EContractCUType) As GAbstractGDCComponent
            Select Case contractType
                Case EContractCUType.eccutBlock
                    Return New GDCComponent(Of GDCBlock.GContract)
                Case EContractCUType.eccutBedDay
                    Return New GDCComponent(Of GDCBedDay.GContract)
                Case EContractCUType.eccutComm
                    Return New GDCComponent(Of GDCComm.GContract)
                Case EContractCUType.eccutReservation
                    Return New GDCComponent(Of GDCReservation.GContract)
                Case EContractCUType.eccutRide
                    Return New GDCComponent(Of GDCRide.GContract)
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
