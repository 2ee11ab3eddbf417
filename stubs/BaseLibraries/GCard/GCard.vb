' Stand-in for the maker's GCard library: the loyalty card of the current sale and the rules of
' its management model (GBCard.GCardManagementModel, table of the store "GCard", opened at Init).
' A card is shown from its badge (the CRM's record of the card): its card type and contract name
' the model.
Imports GBCard

Namespace GCard

    Public Class GCGlobal
        Private Shared ReadOnly _gc As New GGCard

        Public ReadOnly Property GC As GGCard
            Get
                Return _gc
            End Get
        End Property
    End Class

    Public Class GGCard
        ''' <summary>
        ''' The loyalty card shown in the current sale.
        ''' </summary>
        Public ReadOnly Property MLoyaltyCard As New GLoyaltyCard

        Public Function Init() As Boolean
            Try
                GBasic.GStore.Open(GCardManagementModel.GCardStore)
                Return True
            Catch ex As Exception
                Call New GBasic.GBGlobal().GB.Error.InitWithException(ex, "GGCard", "Init")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Nothing depends on the cashier here.
        ''' </summary>
        Public Sub InitAfterConnect(ByVal cashier As GData.GCashier)
        End Sub

        ''' <summary>
        ''' Whether the company has loyalty cards: True when a management model is set for it.
        ''' </summary>
        Public Function Allow(ByVal companyCode As GBasic.GBString) As Boolean
            Return New GCardManagementModel().ExistsFor(companyCode.Value)
        End Function

        Public Function FindManagementModel(ByVal companyCode As String, ByVal cardType As GData.GDeclaration.ECardType, ByVal contractCode As String, ByRef model As GCardManagementModel) As Boolean
            Dim found As New GCardManagementModel
            If Not found.Find(companyCode, cardType, contractCode) Then Return False
            model = found
            Return True
        End Function

        Public Function GetManagementModelLabel(ByVal companyCode As Object, ByVal cardType As GData.GDeclaration.ECardType, ByVal contractCode As String) As String
            Dim model As GCardManagementModel = Nothing
            If Not FindManagementModel(GBasic.GStore.ToText(companyCode), cardType, contractCode, model) Then Return ""
            Return model.GetLabel()
        End Function

        Public Function GetDebitParameterBeforePayment(ByVal model As GCardManagementModel, ByVal card As GCardCard, ByVal debitParameter As GDebitParameter) As Boolean
            Return model IsNot Nothing AndAlso model.GetDebitParameterBeforePayment(card, debitParameter)
        End Function

        Public Function GetCreditParameterFromTransaction(ByVal model As GCardManagementModel, ByVal card As GCardCard, ByVal creditParameter As GCreditParameter) As Boolean
            Return model IsNot Nothing AndAlso model.GetCreditParameter(card, creditParameter)
        End Function

        Public Function GetSaleParameter(ByVal model As GCardManagementModel, ByVal card As GCardCard, ByVal saleParameter As GSaleParameterCard) As Boolean
            Return model IsNot Nothing AndAlso model.GetSaleParameter(card, saleParameter)
        End Function

        ''' <summary>
        ''' The ticket that guarantees the client's current card while it is unpaid: the guarantee
        ''' ticket of the card's management model; Nothing when it has none.
        ''' </summary>
        Public Function GetGuaranteeTicket(ByVal client As GGCLient.GClient) As GData.GTicket
            Dim badge As Object = CObj(client).CurrentBadgeHisto
            If badge Is Nothing Then Return Nothing
            Dim model As GCardManagementModel = Nothing
            If Not FindManagementModel(badge.CompanyCode.Value, badge.CardType, badge.ContractCode.Value, model) OrElse model.GuaranteeTicketCode = "" Then Return Nothing
            Return Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(Nothing, GetType(GData.GDataProxy), "GetTicket",
                New Object() {New GBasic.GBString(model.CompanyCode), New GBasic.GBString(model.GuaranteeTicketCode), model.GuaranteeTicketUsage}, Nothing, Nothing, Nothing)
        End Function
    End Class

    ''' <summary>
    ''' The loyalty card of the sale and its management model.
    ''' </summary>
    Public Class GLoyaltyCard
        Public Property Card As GCardCard
        Public Property ManagementModel As GCardManagementModel

        Public Sub Init()
            Card = Nothing
            ManagementModel = Nothing
        End Sub

        ''' <summary>
        ''' Shows the card of a badge: found when a management model matches its company, card type
        ''' and contract. The price group the card gives goes to priceGroupCode.
        ''' </summary>
        Public Function ShowLoyaltyCard(ByVal badgeHisto As GGCLient.GBadgeHisto, ByRef priceGroupCode As GBasic.GBString) As Boolean
            Dim badge As Object = badgeHisto
            Dim model As New GCardManagementModel
            If badge Is Nothing OrElse Not model.Find(badge.CompanyCode.Value, badge.CardType, badge.ContractCode.Value) Then Return False
            Card = New GCardCard With {.CardNumber = badge.NumBadge.Value}
            ManagementModel = model
            If priceGroupCode Is Nothing Then priceGroupCode = New GBasic.GBString
            priceGroupCode.Value = model.PriceGroupCode
            Return True
        End Function
    End Class

End Namespace
