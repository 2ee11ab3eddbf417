' Manages a voucher attribute for transactions of B2B contract customers.
' GetTransactionAttributeTypes asks for a mandatory voucher string of 1 to 32 characters when the
' customer requires voucher numbers or order entry. AddTransactionAttribute writes the value onto
' the transaction's sale operations and rebuilds the transaction label. RemoveTransactionAttribute
' clears the voucher again, and GetTransactionAttributes reads it back from the sale operation.
' Each write calls Update with the negation of the cash desk service's BeginPersistenceWasCalled
' flag.
Imports Skidata.CashDeskServices
Imports Skidata.Services

Namespace B2BCustomerFeature
  Public Class GTransactionAdditionalDataService
    Inherits TransactionAdditionalDataService

    Private Const _cLocalizationDomain As Integer = 25

    Private Enum LocalizationEnum
      ErrorTransactionOperation
    End Enum


    '@ PRIVATE METHODS *********************************************************
    Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
      Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

    Private Sub New()

    End Sub

    '@ PUBLIC PROPERTIES *******************************************************

    Private Shared _myInstance As GTransactionAdditionalDataService
    ''' <summary>
    ''' The constructor is private, so the instance is created on first read of this property and
    ''' reused afterwards.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GTransactionAdditionalDataService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GTransactionAdditionalDataService
        End If
        Return _myInstance
      End Get

    End Property

    Public Overrides Function GetTransactionAttributeTypes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeTypeView()

      If (transaction Is Nothing) OrElse (String.IsNullOrEmpty(transaction.B2BCustomerId)) Then
        Return MyBase.GetTransactionAttributeTypes(login, shift, transaction)
      End If

      Dim gSOperation As New GSale.GSOperation
      ' When the last sale operation belongs to this transaction and is not a voucher operation,
      ' the voucher is not asked for again and the inherited attribute types are returned.
      If GGlobal.MyGSale.FindLastOperation(gSOperation) AndAlso gSOperation.TransactionCode.ToString() = transaction.Id AndAlso gSOperation.OperationType <> GSale.GDeclaration.EOperation.eotaa_Voucher Then
        Return MyBase.GetTransactionAttributeTypes(login, shift, transaction)

      End If

      Dim gContractCustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
      If (gContractCustomer Is Nothing) Then 'we are talking about a cash desk customer
        Return MyBase.GetTransactionAttributeTypes(login, shift, transaction)
      End If

      ' Either customer flag is enough to require the voucher; the inherited attribute types are
      ' then not merged in.
      If gContractCustomer.NumberOfVoucher.Value OrElse gContractCustomer.OrderEntry.Value Then
        Dim voucherType As New StringAttributeTypeView
        voucherType.Id = "Voucher"
        voucherType.StringRepresentation = HelperModule.VoucherTranslation
        voucherType.MinLength = 1
        voucherType.MaxLength = 32
        ' Mandatory is set only here; GetTransactionAttributeType returns the same shape without
        ' this restriction.
        voucherType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Mandatory
        Return New StringAttributeTypeView() {voucherType}
      End If

      ' if voucher are not necessary, continue with the default payment types
      Return MyBase.GetTransactionAttributeTypes(login, shift, transaction)

    End Function

    Public Overrides Function AddTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView

      ' A missing or empty value is left to the inherited service, so nothing is written for it.
      If (transaction Is Nothing) OrElse (transaction.Id Is Nothing) OrElse (attribute Is Nothing) OrElse (attribute.Value Is Nothing) OrElse (attribute.Value.ToString().Length = 0) Then
        Return MyBase.AddTransactionAttribute(login, shift, transaction, attribute)
      End If

      Dim gSOperation As New GSale.GSOperation
      Dim transactionCode As Integer = 0

      ' The transaction id must parse as an integer and match a sale operation; otherwise nothing
      ' is written, but success is still returned.
      If transaction IsNot Nothing AndAlso Integer.TryParse(transaction.Id, transactionCode) AndAlso GGlobal.MyGSale.FindSOperationTransaction(transactionCode, gSOperation) = True Then

        ' Specific B2BCustomer case
        Dim gContractCustomer As GData.GContractCustomer = HelperModule.GetGContractCustomer(transaction.B2BCustomerId)
        If (gContractCustomer IsNot Nothing) Then ' we are talking about B2BCustomer
          gSOperation.Voucher = New GBasic.GBString(attribute.Value.ToString())
          ' The label is rebuilt from the customer, the new voucher and the order that the
          ' operation references before Update, so both are stored together.
          HelperModule.MakeTransactionLabel(login, gContractCustomer, gSOperation.Voucher, HelperModule.GetGOrderForTransactionLabel(GBasic.GGBasic.FormatId(gSOperation.OrderCompanyCode, gSOperation.OrderCode)), Nothing, gSOperation)
          gSOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

          ' update all Sub Action like STicket, ServiceReservation, Order ...
          Dim gSOperationList As New List(Of GSale.GSOperation)
          ' All operations of the transaction are fetched so that the tickets, reservations and
          ' orders booked under it carry the same voucher; operations of voucher type keep their
          ' own value.
          GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(transactionCode, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.eAll, gSOperationList)

          For Each scopy In gSOperationList
            If scopy.OperationType <> GSale.GDeclaration.EOperation.eotaa_Voucher Then
              scopy.Voucher = New GBasic.GBString(attribute.Value.ToString())
              scopy.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
            End If
          Next
        End If
      End If

      ' Success is returned whether or not anything was written, including for customers that are
      ' not B2B.
      Return New ValidationView(True)

    End Function

    Public Overrides Function ValidateTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView

      If (transaction Is Nothing) OrElse (transaction.Id Is Nothing) OrElse (transaction.B2BCustomerId Is Nothing) OrElse (attribute Is Nothing) OrElse (attribute.Value Is Nothing) Then
        Return MyBase.ValidateTransactionAttribute(login, shift, transaction, attribute)
      End If

      ' Here the B2B id is only checked for Nothing, so an empty id is still validated, and only
      ' the value's length counts.
      Return New ValidationView(attribute.Value.ToString().Length > 0)

    End Function

    Public Overrides Function RemoveTransactionAttribute(login As LoginView, shift As ShiftView, transaction As TransactionView, attribute As AttributeView) As ValidationView

      If (transaction Is Nothing) OrElse (transaction.Id Is Nothing) Then
        Return MyBase.RemoveTransactionAttribute(login, shift, transaction, attribute)
      End If

      ' reseting client voucher
      Dim gSOperation As New GSale.GSOperation
      ' The voucher is cleared only when the last sale operation is the voucher operation of this
      ' very transaction; otherwise the call just reports success.
      If (GGlobal.MyGSale.FindLastOperation(gSOperation)) AndAlso
         (gSOperation.TransactionCode.ToString() = transaction.Id) AndAlso
         (gSOperation.OperationType = GSale.GDeclaration.EOperation.eotaa_Voucher) Then
        ' The operation is saved once with the empty voucher and again after the label has been
        ' rebuilt from that empty value.
        gSOperation.Voucher = New GBasic.GBString("")
        gSOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)

        HelperModule.MakeTransactionLabel(login, HelperModule.GetGContractCustomer(transaction.B2BCustomerId), gSOperation.Voucher, HelperModule.GetGOrderForTransactionLabel(GBasic.GGBasic.FormatId(gSOperation.OrderCompanyCode, gSOperation.OrderCode)), Nothing, gSOperation)
        gSOperation.Update(Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)
      End If

      Return New ValidationView(True)

    End Function

    ''' <summary>
    ''' Whatever id is requested, the same voucher-shaped type is returned under that id; login is
    ''' not used.
    ''' </summary>
    Public Overrides Function GetTransactionAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
      Dim voucherType As New StringAttributeTypeView
      voucherType.Id = attributeTypeId
      voucherType.StringRepresentation = HelperModule.VoucherTranslation
      voucherType.MinLength = 1
      voucherType.MaxLength = 32
      Return voucherType
    End Function

    Public Overrides Function GetTransactionAttributes(login As LoginView, shift As ShiftView, transaction As TransactionView) As AttributeView()

      If (transaction Is Nothing) OrElse (transaction.Id Is Nothing) Then
        Return MyBase.GetTransactionAttributes(login, shift, transaction)
      End If

      ' In transaction of customer voucher, we just display the value existing in SOperation
      ' because we don't change its value during the process of transaction. This value is
      ' changed at the beginning ( after the customer validation )
      Dim voucherAttribute As New AttributeView
      voucherAttribute.Id = "Voucher"
      voucherAttribute.StringRepresentation = HelperModule.VoucherTranslation
      ' The value is Nothing when no sale operation exists for the transaction.
      voucherAttribute.Value = GetVoucherNumberForTransaction(transaction.Id)
      voucherAttribute.AttributeTypeId = "Voucher"
      Return New AttributeView() {voucherAttribute}

    End Function
    Public Function GetVoucherNumberForTransaction(transactionId As String) As String
      Dim gSOperation As New GSale.GSOperation

      ' The id must be numeric; Integer.Parse raises an exception otherwise, unlike the TryParse
      ' used in AddTransactionAttribute.
      If GGlobal.MyGSale.FindSOperationTransaction(Integer.Parse(transactionId), gSOperation) Then
        Return gSOperation.Voucher.Value
      End If
      Return Nothing
    End Function


  End Class
End Namespace
