' Supplies a one-time voucher transaction attribute. When a voucher string is stored in
' VoucherFromDataCarrier on the shared instance, the next GetTransactionAttributeTypes call
' returns only a string attribute "Voucher" prefilled with that value, then clears it. Later calls
' go back to the base implementation, so the voucher must be set before attribute types are
' requested and is consumed by the first request.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace DataCarrierFeature

    Public Class GTransactionAdditionalDataService
        Inherits TransactionAdditionalDataService

        Private Sub New()
        End Sub

        Private Shared _myInstance As GTransactionAdditionalDataService
        ''' <summary>
        ''' Created on first read and reused, so a voucher set by one caller is seen by the next
        ''' attribute request from any caller.
        ''' </summary>
        Public Shared ReadOnly Property MyInstance() As GTransactionAdditionalDataService
            Get
                If (_myInstance Is Nothing) Then
                    _myInstance = New GTransactionAdditionalDataService
                End If
                Return _myInstance
            End Get
        End Property

        Private _dataCarrier As DataCarrierView = Nothing
        Public Property DataCarrier() As DataCarrierView
            Get
                Return _dataCarrier
            End Get
            Set(ByVal value As DataCarrierView)
                _dataCarrier = value
            End Set
        End Property

        Private _voucherFromDataCarrier As String = Nothing
        Public Property VoucherFromDataCarrier() As String
            Get
                Return _voucherFromDataCarrier
            End Get
            Set(ByVal value As String)
                _voucherFromDataCarrier = value
            End Set
        End Property

        Public Overrides Function GetTransactionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeTypeView()
            If Not String.IsNullOrEmpty(VoucherFromDataCarrier) Then
                Dim attributeType As New StringAttributeTypeView With {
                        .Id = "Voucher",
                        .StringRepresentation = HelperModule.VoucherTranslation,
                        .AttributeValueRestrictions = AttributeValueRestrictionsEnum.DefaultValue,
                        .DefaultValue = VoucherFromDataCarrier
                    }
                ' The voucher value must be 1 to 32 characters long.
                attributeType.MinLength = 1
                attributeType.MaxLength = 32
                ' Cleared before returning, so setting "A1" yields one Voucher attribute
                ' defaulting to "A1", and the next call returns the base types.
                VoucherFromDataCarrier = Nothing
                Return {attributeType}
            End If
            Return MyBase.GetTransactionAttributeTypes(login, shift, transaction)
        End Function

    End Class

End Namespace
