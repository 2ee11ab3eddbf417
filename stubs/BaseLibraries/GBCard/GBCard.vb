' Stand-in for the maker's GBCard library: the loyalty card, its management model (table
' GCardManagementModel of the store "GCard") and the debit and credit parameters the model
' computes: the miles a sale can be paid with and the miles it earns.
Imports System.Collections.Generic

Namespace GBCard

    Public Class GCardCard
        ''' <summary>
        ''' The serial number of the card.
        ''' </summary>
        Public Property CardNumber As String = ""
    End Class

    ''' <summary>
    ''' A product of the sale, as the loyalty rules see it.
    ''' </summary>
    Public Class GSoldProduct
        Public Type As GDeclaration.ESoldProductType
        Public Amount As New GBasic.GBDouble
        Public PriceGroupCode As New GBasic.GBString
        Public PriceGroupCompanyCode As New GBasic.GBString
        Public TicketCode As New GBasic.GBString
        Public TicketCompanyCode As New GBasic.GBString
        Public TicketMinUnit As String = ""
        Public TicketUsage As String = ""
        Public Quantity As Integer
        Public TicketVariableManualUnit As Integer
        Public ValidityStartDate As New GBasic.GBDate
        ''' <summary>
        ''' The miles the product earns (filled by GetCreditParameterFromTransaction).
        ''' </summary>
        Public Credit As Integer
    End Class

    ''' <summary>
    ''' The sold products, counted from 1 as in the VB6 collections.
    ''' </summary>
    Public Class GCollectionSoldProduct
        Implements IEnumerable(Of GSoldProduct)
        Private ReadOnly _items As New List(Of GSoldProduct)

        Public Sub Add(ByVal item As GSoldProduct, Optional ByVal key As Object = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing)
            _items.Add(item)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As GSoldProduct
            Get
                Return _items(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of GSoldProduct) Implements IEnumerable(Of GSoldProduct).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A request to pay with miles: in, the sale and the miles at hand (CreditUnit); out, the
    ''' ticket that debits the miles and how many the sale takes (DebitUnit).
    ''' </summary>
    Public Class GDebitParameter
        Public PriceGroupCode As New GBasic.GBString
        Public PriceGroupCompanyCode As New GBasic.GBString
        Public StartValidityDate As New GBasic.GBDate
        Public CreditUnit As Integer
        Public SoldProducts As New GCollectionSoldProduct
        Public DebitTicketCompanyCode As New GBasic.GBString
        Public DebitTicketCode As New GBasic.GBString
        Public DebitTicketUsage As String = ""
        Public DebitTicketMinUnit As String = ""
        Public DebitUnit As Integer
    End Class

    Public Class GCreditParameter
        Public SoldProducts As New GCollectionSoldProduct
    End Class

    ''' <summary>
    ''' What a loyalty card gives at a sale: the price groups offered and the customer type.
    ''' </summary>
    Public Class GSaleParameterCard
        Public BirthDate As New GBasic.GBDate
        Public StartValidityDate As New GBasic.GBDate
        Public PriceGroupCodes As New List(Of String)
        Public CustomerTypeCode As String = ""
    End Class

    ''' <summary>
    ''' The rules of a kind of loyalty card (card type and contract): its label, the price groups
    ''' and customer type it gives, the ticket that debits miles and the value of a mile
    ''' (MileValue, in the main currency), the miles a currency unit earns (CreditRate), and the
    ''' guarantee ticket of an unpaid card.
    ''' </summary>
    Public Class GCardManagementModel
        Inherits GBasic.GRecord
        Public CompanyCode As String = ""
        Public CardType As GData.GDeclaration.ECardType
        Public ContractCode As String = ""
        Public Label As String = ""
        Public PriceGroupCode As String = ""
        Public PriceGroupCodes As String = ""
        Public CustomerTypeCode As String = ""
        Public DebitTicketCompanyCode As String = ""
        Public DebitTicketCode As String = ""
        Public DebitTicketUsage As String = ""
        Public DebitTicketMinUnit As String = ""
        Public MileValue As Decimal
        Public CreditRate As Decimal
        Public GuaranteeTicketCode As String = ""
        Public GuaranteeTicketUsage As String = ""

        Friend Const GCardStore As String = "GCard"

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GCardStore
            End Get
        End Property

        Friend Function Find(ByVal companyCode As String, ByVal cardType As GData.GDeclaration.ECardType, ByVal contractCode As String) As Boolean
            Dim criteria = New Object() {"CompanyCode", companyCode, "CardType", cardType, "ContractCode", contractCode}
            Return StoreRows(criteria).Count > 0 AndAlso StoreFind(criteria)
        End Function

        Friend Function ExistsFor(ByVal companyCode As String) As Boolean
            Return StoreRows("CompanyCode", companyCode).Count > 0
        End Function

        Public Function GetLabel() As String
            Return Label
        End Function

        ''' <summary>
        ''' The miles the sale takes: its amount (without the miles ticket itself) divided by the
        ''' value of a mile, rounded up; negative for a cancellation.
        ''' </summary>
        Public Function GetDebitParameterBeforePayment(ByVal card As GCardCard, ByVal debitParameter As GDebitParameter) As Boolean
            debitParameter.DebitTicketCompanyCode.Value = DebitTicketCompanyCode
            debitParameter.DebitTicketCode.Value = DebitTicketCode
            debitParameter.DebitTicketUsage = DebitTicketUsage
            debitParameter.DebitTicketMinUnit = DebitTicketMinUnit
            debitParameter.DebitUnit = 0
            If MileValue <= 0 Then Return True
            Dim amount As Decimal
            For Each product In debitParameter.SoldProducts
                If product.TicketCompanyCode.Value <> DebitTicketCompanyCode OrElse product.TicketCode.Value <> DebitTicketCode Then amount += product.Amount.Value
            Next
            debitParameter.DebitUnit = CInt(Math.Sign(amount) * Math.Ceiling(Math.Abs(amount) / MileValue))
            Return True
        End Function

        ''' <summary>
        ''' The miles each product earns: its amount times the credit rate, rounded.
        ''' </summary>
        Friend Function GetCreditParameter(ByVal card As GCardCard, ByVal creditParameter As GCreditParameter) As Boolean
            For Each product In creditParameter.SoldProducts
                product.Credit = CInt(Math.Round(product.Amount.Value * CreditRate, MidpointRounding.AwayFromZero))
            Next
            Return True
        End Function

        Friend Function GetSaleParameter(ByVal card As GCardCard, ByVal saleParameter As GSaleParameterCard) As Boolean
            saleParameter.PriceGroupCodes.Clear()
            For Each code In PriceGroupCodes.Split(","c)
                If code.Trim() <> "" Then saleParameter.PriceGroupCodes.Add(code.Trim())
            Next
            saleParameter.CustomerTypeCode = CustomerTypeCode
            Return saleParameter.PriceGroupCodes.Count > 0 OrElse CustomerTypeCode <> ""
        End Function
    End Class

End Namespace

Namespace GBCard.GDeclaration

    Public Enum ESoldProductType
        NEW_SALE = 0
        PRINTING = 1
    End Enum

End Namespace
