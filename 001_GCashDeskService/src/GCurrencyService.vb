' Exposes local G currency data through the CurrencyService base as one shared instance. Views
' carry an id formatted from company code and code and a label from GGlobal.MyGData. Incoming ids
' are resolved back through GetGCurrency for lookup and conversion.
Imports GBasic
Imports Skidata.CashDeskServices
Imports Skidata.Services

Public Class GCurrencyService
      Inherits CurrencyService

#Region "Constructors & Singleton"

      Private Sub New()
          MyBase.New
      End Sub

      Private Shared _myInstance As GCurrencyService

      ''' <summary>
      ''' Creates the instance on first read and returns that same object afterwards.
      ''' </summary>
      Public Shared ReadOnly Property MyInstance() As GCurrencyService
          Get
              If _myInstance Is Nothing Then
                  _myInstance = New GCurrencyService
              End If
              Return _myInstance
          End Get
      End Property

#End Region

#Region "Overrides - Public"

      ''' <summary>
      ''' Always describes the data's main currency; the login is not consulted.
      ''' </summary>
      Public Overrides Function GetMainCurrency(login As Skidata.CashDeskServices.LoginView) As CurrencyView
          Dim myCurrencyView As New CurrencyView
          myCurrencyView.Id = FormatId(GGlobal.MyGData.MainCurrency.CompanyCode, GGlobal.MyGData.MainCurrency.Code)
          myCurrencyView.StringRepresentation = GGlobal.MyGData.GetLabel(GGlobal.MyGData.MainCurrency)
          Return myCurrencyView
      End Function

      ''' <summary>
      ''' Returns Nothing when the id does not resolve to a currency.
      ''' </summary>
      Public Overrides Function GetCurrency(login As Skidata.CashDeskServices.LoginView, currencyId As String) As CurrencyView
          Dim gCurrency As GData.GCurrency = GetGCurrency(currencyId)
          If Not gCurrency Is Nothing Then
              Return New CurrencyView(FormatId(gCurrency.CompanyCode, gCurrency.Code), GGlobal.MyGData.GetLabel(gCurrency))
          End If
          Return Nothing
      End Function

      ''' <summary>
      ''' With a currency, the amount is passed as Double to FormatCurrency with that currency's id.
      ''' Without one, the current culture's standard currency format is used.
      ''' </summary>
      Public Overrides Function Format(amount As Decimal, currency As CurrencyView) As String
          If Not currency Is Nothing Then
              Return FormatCurrency(System.Convert.ToDouble(amount), currency.Id)
          Else
              Return amount.ToString("c")
          End If
      End Function

      ''' <summary>
      ''' Missing or unresolvable currencies return the amount unconverted. A failed conversion
      ''' between two resolved currencies returns 0. The conversion runs on Double and the result is
      ''' converted back to Decimal.
      ''' </summary>
      Public Overrides Function Convert(amount As Decimal, currencyFrom As CurrencyView, currencyTo As CurrencyView) As Decimal
          If currencyFrom Is Nothing OrElse String.IsNullOrEmpty(currencyFrom.Id) OrElse currencyTo Is Nothing OrElse String.IsNullOrEmpty(currencyTo.Id) Then Return amount
          Dim gCurrencyFrom As GData.GCurrency = GetGCurrency(currencyFrom.Id)
          If gCurrencyFrom Is Nothing Then Return amount
          Dim gCurrencyTo As GData.GCurrency = GetGCurrency(currencyTo.Id)
          If gCurrencyTo Is Nothing Then Return amount
          Dim myResult As Double
          If Not gCurrencyFrom.Convert(System.Convert.ToDouble(amount), gCurrencyTo, myResult) Then Return 0
          Return CDec(myResult)
      End Function

#End Region

  End Class
