' Adapts three cash-desk services so that loyalty miles and customers read from a data carrier
' change how transactions and customer lists are handled. GTransactionService shows a logo on
' miles transactions, passes discount lookups to GDataCarrierService, and when a transaction
' closes it writes that transaction's miles history records inside one GGlobal.MyGClient
' transaction. GB2CCustomerService and GB2BCustomerService each keep a data carrier and the
' customer read from it. Callers must set these through the properties before asking for
' customers. When a product operation belongs to that carrier, the stored customer replaces the
' base service's list; otherwise the base service answers. Each class is a lazily created shared
' instance reached through MyInstance.
Imports System.Drawing
Imports GGCLient
Imports SkiData
Imports SkiData.CashDeskServices

Namespace DataCarrierFeature

  Public Class GTransactionService
    Inherits TransactionService


#Region " Variables "

    ''' <summary>
    ''' Holds the single instance; it is created on the first read of MyInstance.
    ''' </summary>
    Private Shared _myInstance As GTransactionService
    ''' <summary>
    ''' Loaded once for the type as a 32 by 32 bitmap and returned unchanged for every miles
    ''' transaction.
    ''' </summary>
    Private Shared ReadOnly _imageTransactionLogo As Bitmap = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetBitmap( _
                                                                "SkiData.Resources.CashDeskServices.Objects.Loyalty", 32, 32)

#End Region


    ''' <summary>
    ''' Private, so the only instance is the one MyInstance creates.
    ''' </summary>
    Private Sub New()
    End Sub


#Region " Properties "

    Public Shared ReadOnly Property MyInstance() As GTransactionService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GTransactionService
        End If

        Return _myInstance
      End Get
    End Property

#End Region


#Region " TransactionService overrides "

    '-------------------------------------------------------------------------------------------
    ' <summary>
    ' Gets the transaction logo
    ' </summary>
    ' <param name="login">The login</param>
    ' <param name="shift">The shift</param>
    ' <param name="transaction">The transaction</param>
    '-----------------------------------------------------------------------------------------
    Public Overrides Function GetTransactionLogo( _
                ByVal login As LoginView, _
                ByVal shift As ShiftView, _
                ByVal transaction As TransactionView) As Image


      ' GDataCarrierService decides whether this is a miles transaction. Any other transaction
      ' gets Nothing, meaning no logo.
      If GDataCarrierService.MyInstance.IsCurrentMilesTransaction(transaction) Then Return _imageTransactionLogo

      Return Nothing
    End Function

    '-------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the transaction allowed discount product operation
    ''' </summary>
    ''' <param name="login">The login</param>
    ''' <param name="shift">The shift</param>
    ''' <param name="transaction">The transaction</param>
    ''' <param name="productOperation">A product operation (not included in transaction cause did payment not be reallized)</param>
    '''-----------------------------------------------------------------------------------------
    Public Overrides Function GetTransactionDiscountProductOperation( _
                ByVal login As LoginView, _
                ByVal shift As ShiftView, _
                ByVal transaction As TransactionView, _
                ByVal productOperation As ProductOperationView) As ProductOperationView
      ' No rule of its own: the allowed miles discount operation comes entirely from
      ' GDataCarrierService, including the product operation that is not yet in the transaction.
      Return GDataCarrierService.MyInstance.GetAllowedMilesDiscountOperationFromCurrentTransaction( _
                          login, shift, transaction, productOperation)
    End Function

    '----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Precondition : The transaction is committed
    ''' Postcondition : Validate the transaction process
    ''' </summary>
    ''' <param name="login">The login</param>
    ''' <param name="shift">The shift</param>
    ''' <param name="transaction">The transaction</param>
    '''----------------------------------------------------------------------------------------------
    Public Overrides Function CloseTransaction( _
                ByVal login As LoginView, _
                ByVal shift As ShiftView, _
                ByVal transaction As TransactionView) As Services.ValidationView

      ' CancelOnly logins write no miles history and fall through to return Nothing.
      If login.LoginMode <> LoginModeEnum.CancelOnly Then
        Dim milesHistoList As List(Of GMileHisto) = _
                  GDataCarrierService.MyInstance.GetMilesHistoFromCurrentTransaction( _
                    login, shift, transaction)

        ' A null or empty list means nothing to record, so no client transaction is opened.
        If Not milesHistoList Is Nothing AndAlso _
           milesHistoList.Count > 0 Then

          ' The records are written between BeginTransaction and EndTransaction so they are
          ' handled together.
          Dim transactionResult As Boolean = GGlobal.MyGClient.BeginTransaction()

          For Each histo As GMileHisto In milesHistoList

            ' Each Add is called with False and its result becomes the running outcome. Example:
            ' with three records, if the second Add fails the loop stops and the third is never
            ' added.
            transactionResult = histo.Add(False)
            If Not transactionResult Then Exit For
          Next

          ' Receives the outcome of the last Add attempted: False after an early exit, otherwise
          ' the result of the final record.
          GGlobal.MyGClient.EndTransaction(transactionResult)

          Return New Services.ValidationView(True)
        End If
      End If

      ' Reached for CancelOnly logins and for transactions with no miles history.
      Return Nothing
    End Function

#End Region

  End Class

  Public Class GB2CCustomerService
    Inherits SkiData.CashDeskServices.B2CCustomerService

    ''' <summary>
    ''' Domain number passed with each LocalizationEnum value to GGlobal.MyGMessage.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 23

    Private Enum LocalizationEnum
      NullB2CCustomer = 0
      WrongB2CCustomer
    End Enum

    ''' <summary>
    ''' Looks up text by this class's domain and the enum's integer value (0 or 1).
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, CType(localizationNumber, Integer))
    End Function


#Region " Variables "

    Private Shared _myInstance As GB2CCustomerService
    ''' <summary>
    ''' Carrier used to filter product operations in GetB2CCustomers; stays Nothing until a caller
    ''' sets it.
    ''' </summary>
    Private _dataCarrier As DataCarrierView = Nothing
    ''' <summary>
    ''' Customer read from the carrier; GetB2CCustomers copies it into its result.
    ''' </summary>
    Private _b2cCustomerFromDataCarrier As B2CCustomerView = Nothing


#End Region

    Private Sub New()
    End Sub


#Region " Properties "

    Public Shared ReadOnly Property MyInstance() As GB2CCustomerService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GB2CCustomerService
        End If

        Return _myInstance
      End Get
    End Property

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets or sets the filter data carrier
    '' </summary>
    ''-----------------------------------------------------------------------------------------
    Public Property DataCarrier() As DataCarrierView
      Get
        Return _dataCarrier
      End Get
      Set(ByVal value As DataCarrierView)
        _dataCarrier = value
      End Set
    End Property

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets or sets the b2c customer datacarrier
    '' </summary>
    ''-----------------------------------------------------------------------------------------
    Public Property B2CCustomerFromDataCarrier() As B2CCustomerView
      Get
        Return _b2cCustomerFromDataCarrier
      End Get
      Set(ByVal value As B2CCustomerView)
        _b2cCustomerFromDataCarrier = value
      End Set
    End Property

#End Region


#Region " B2CCustomerService overrides "

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets a list of the available b2c customers
    '' </summary>
    '' <paramname="login">The login</param>
    '' <paramname="shift">The shift</param>
    '' <paramname="transaction">The transaction</param>
    '' <paramname="productOperation">The product operation</param>
    ''-----------------------------------------------------------------------------------------
    Public Overrides Function GetB2CCustomers( _
                          ByVal login As LoginView, _
                          ByVal shift As ShiftView, _
                          ByVal transaction As TransactionView, _
                          ByVal productOperation As ProductOperationView) As B2CCustomerView()

      ' Every condition must hold. The carrier and the operation must share the same non-empty Id.
      ' The operation must have no SourceId, and a carrier customer must be stored. Example:
      ' carrier Id "A", operation DataCarrierId "A", empty SourceId and a stored customer give the
      ' one-customer answer. A SourceId or a different Id goes to the base service.
      If Not productOperation Is Nothing AndAlso _
         Not DataCarrier Is Nothing AndAlso _
         Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso _
         Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso _
         productOperation.DataCarrierId = DataCarrier.Id AndAlso _
         String.IsNullOrEmpty(productOperation.SourceId) AndAlso _
         Not B2CCustomerFromDataCarrier Is Nothing Then

        ' A new view built from the stored customer's four values, so callers get their own object
        ' rather than the stored one.
        Dim result As New B2CCustomerView(B2CCustomerFromDataCarrier.Id, _
                             B2CCustomerFromDataCarrier.StringRepresentation, _
                             B2CCustomerFromDataCarrier.B2BCustomerId, _
                             B2CCustomerFromDataCarrier.FamilyId)

        Return New B2CCustomerView() {result}
      End If

      ' Default B2C lookup when the operation is not tied to the current carrier.
      Return MyBase.GetB2CCustomers( _
                            login, shift, transaction, productOperation)
    End Function

#End Region

  End Class

  Public Class GB2BCustomerService
    Inherits SkiData.CashDeskServices.B2BCustomerService

    ''' <summary>
    ''' Domain number passed with each LocalizationEnum value to GGlobal.MyGMessage.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 18

    Private Enum LocalizationEnum
      NullB2BCustomer = 0
      WrongB2BCustomer
    End Enum

    ''' <summary>
    ''' Looks up text by this class's domain and the enum's integer value (0 or 1).
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
      Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, CType(localizationNumber, Integer))
    End Function

#Region " Variables "

    Private Shared _myInstance As GB2BCustomerService
    ''' <summary>
    ''' Carrier used to filter product operations in GetB2BCustomers; stays Nothing until a caller
    ''' sets it.
    ''' </summary>
    Private _dataCarrier As DataCarrierView = Nothing
    ''' <summary>
    ''' B2B customer read from the carrier; when set, it is returned as it is, without a copy.
    ''' </summary>
    Private _b2bCustomerFromDataCarrier As B2BCustomerView = Nothing

#End Region

    Private Sub New()
    End Sub

#Region " Properties "

    Public Shared ReadOnly Property MyInstance() As GB2BCustomerService
      Get
        If _myInstance Is Nothing Then
          _myInstance = New GB2BCustomerService
        End If

        Return _myInstance
      End Get
    End Property

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets or sets the filter data carrier
    '' </summary>
    ''-----------------------------------------------------------------------------------------
    Public Property DataCarrier() As DataCarrierView
      Get
        Return _dataCarrier
      End Get
      Set(ByVal value As DataCarrierView)
        _dataCarrier = value
      End Set
    End Property

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets or sets the B2B customer datacarrier
    '' </summary>
    ''-----------------------------------------------------------------------------------------
    Public Property B2BCustomerFromDataCarrier() As B2BCustomerView
      Get
        Return _b2bCustomerFromDataCarrier
      End Get
      Set(ByVal value As B2BCustomerView)
        _b2bCustomerFromDataCarrier = value
      End Set
    End Property

#End Region

#Region "B2BCustomerService overrides"

    ''-------------------------------------------------------------------------------------------
    '' <summary>
    '' Gets a list of the available b2b customers
    '' </summary>
    '' <paramname="login">The login</param>
    '' <paramname="shift">The shift</param>
    '' <paramname="transaction">The transaction</param>
    '' <paramname="productOperation">The product operation</param>
    ''-----------------------------------------------------------------------------------------
    Public Overrides Function GetB2BCustomers( _
                          ByVal login As LoginView, _
                          ByVal shift As ShiftView, _
                          ByVal transaction As TransactionView, _
                          ByVal productOperation As ProductOperationView) As B2BCustomerView()

      ' Checked first: the operation must belong to the current carrier, with both Ids non-empty
      ' and equal. Anything else goes straight to the base service.
      If Not productOperation Is Nothing AndAlso _
         Not DataCarrier Is Nothing AndAlso _
         Not String.IsNullOrEmpty(DataCarrier.Id) AndAlso _
         Not String.IsNullOrEmpty(productOperation.DataCarrierId) AndAlso _
         productOperation.DataCarrierId = DataCarrier.Id Then

        ' Only the four card-based sources and an empty SourceId get carrier handling. Any other
        ' SourceId on a matching carrier still falls through to the base service.
        If productOperation.SourceId = "CancellationByCard" OrElse _
           productOperation.SourceId = "ReloadingByCard" OrElse _
           productOperation.SourceId = "RefundByCard" OrElse _
           productOperation.SourceId = "PaylaterByCard" OrElse _
           String.IsNullOrEmpty(productOperation.SourceId) Then

          If Not B2BCustomerFromDataCarrier Is Nothing Then

            ' The stored instance itself is the single entry.
            Return New B2BCustomerView() {B2BCustomerFromDataCarrier}
          Else

            ' A card-based source with no stored customer yields an empty list rather than the
            ' base list.
            If Not String.IsNullOrEmpty(productOperation.SourceId) Then
              Return New B2BCustomerView() {}
            Else

              ' With an empty SourceId, the customer comes from the transaction's B2BCustomerId
              ' through B2BCustomerServiceManager.
              Dim b2bCustomer As B2BCustomerView = B2BCustomerServiceManager.MyInstance.GetB2BCustomer( _
                  login, transaction.B2BCustomerId)

              ' An unknown B2BCustomerId gives an empty array, not Nothing, so callers can always
              ' enumerate the result.
              If b2bCustomer Is Nothing Then Return New B2BCustomerView() {}

              Return New B2BCustomerView() {b2bCustomer}
            End If
          End If
        End If
      End If

      ' Default B2B lookup when the operation is not tied to the current carrier or has a source
      ' outside the handled list.
      Return MyBase.GetB2BCustomers( _
                   login, shift, transaction, productOperation)
    End Function

#End Region

  End Class
End Namespace
