' Stand-in for the maker's GData library: currencies, with their formatting, conversion and
' rounding computed from the currency's columns: CurrencyPrecision (decimals), CashPrecision (the
' smallest coin, e.g. 0.05; 0 for none), Rate (the value of one unit in the company's reference
' unit: the main currency has 1), CodeAlpha (the symbol), SymbolFirst, WithBlank and CFormat (a
' .NET number format that replaces the default one).
Imports System.Globalization
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GCurrency
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public CodeIso As New GBString
        Public CodeAlpha As New GBString
        Public CurrencyPrecision As New GBInteger
        Public CashPrecision As Decimal
        Public Rate As Decimal = 1D
        Public SymbolFirst As New GBBoolean
        Public WithBlank As New GBBoolean
        Public CFormat As New GBString
        Public Sale As New GBBoolean

        Public Function Find(ByVal companyCode As Object, ByVal code As Object) As Boolean
            Return FindBy("CompanyCode", companyCode, "Code", code)
        End Function

        ''' <summary>
        ''' The amount with the currency's decimals and symbol: "12.50 EUR", "$ 3.00".
        ''' </summary>
        Public Function FormatCurr(ByVal amount As Decimal) As String
            Dim number As String
            If CFormat.Value <> "" Then
                number = amount.ToString(CFormat.Value, CultureInfo.CurrentCulture)
            Else
                number = RoundCurrencyPrecision(amount).ToString("N" & Math.Max(0, CInt(CurrencyPrecision.Value)), CultureInfo.CurrentCulture)
            End If
            If CodeAlpha.Value = "" Then Return number
            Dim blank = If(WithBlank.Value, " ", "")
            If SymbolFirst.Value Then Return CodeAlpha.Value & blank & number
            Return number & blank & CodeAlpha.Value
        End Function

        ''' <summary>
        ''' The amount in another currency: through the rates of both. False, with the error set,
        ''' when a rate is 0.
        ''' </summary>
        Public Function Convert(ByVal amount As Decimal, ByVal target As GCurrency, ByRef result As Double) As Boolean
            If target Is Nothing OrElse Rate = 0D OrElse target.Rate = 0D Then
                GGData.GB.Error.InitWithString("No rate to convert " & Code.Value, GBasic.GDeclaration.EErrorLevel.error, "GCurrency", "Convert", If(target Is Nothing, "", target.Code.Value))
                Return False
            End If
            result = CDbl(amount * Rate / target.Rate)
            Return True
        End Function

        Public Function RoundCurrencyPrecision(ByVal amount As Decimal) As Decimal
            Return Round(amount, 1D / Pow10(CurrencyPrecision.Value), ERoundMode.CurrentPrecision)
        End Function

        ''' <summary>
        ''' The amount rounded to the currency's precision in the given mode.
        ''' </summary>
        Public Function CalculateBusinessAmount(ByVal amount As Decimal, Optional ByVal mode As ERoundMode = ERoundMode.CurrentPrecision) As Decimal
            Return Round(amount, 1D / Pow10(CurrencyPrecision.Value), mode)
        End Function

        ''' <summary>
        ''' The amount rounded to the smallest coin; to the currency's precision when there is none.
        ''' </summary>
        Public Function RoundCashPrecision(ByVal amount As Decimal, Optional ByVal mode As ERoundMode = ERoundMode.CurrentPrecision) As Decimal
            If CashPrecision <= 0D Then Return CalculateBusinessAmount(amount, mode)
            Return Round(amount, CashPrecision, mode)
        End Function

        ''' <summary>
        ''' True when the amount rounds to 0 at the currency's precision.
        ''' </summary>
        Public Function IsZero(ByVal amount As Decimal) As Boolean
            Return RoundCurrencyPrecision(amount) = 0D
        End Function

        Private Shared Function Pow10(ByVal decimals As Short) As Decimal
            Dim result = 1D
            For i = 1 To Math.Max(0, CInt(decimals))
                result *= 10D
            Next
            Return result
        End Function

        ''' <summary>
        ''' Rounds to a multiple of step: half away from zero, or every fraction away from zero.
        ''' </summary>
        Private Shared Function Round(ByVal amount As Decimal, ByVal [step] As Decimal, ByVal mode As ERoundMode) As Decimal
            Dim units = amount / [step]
            If mode = ERoundMode.AwayFromZero Then
                units = If(units < 0D, Math.Floor(units), Math.Ceiling(units))
            Else
                units = Math.Round(units, MidpointRounding.AwayFromZero)
            End If
            Return units * [step]
        End Function
    End Class

    Partial Public Class GGData

        Public Function FindCurrency(ByVal companyCode As Object, ByVal code As Object, ByRef currency As GCurrency) As Boolean
            If currency Is Nothing Then currency = New GCurrency
            Return currency.Find(companyCode, code)
        End Function

        ''' <summary>
        ''' The first currency of a company (of those to sale when sale is True).
        ''' </summary>
        Public Function FindFirstCurrency(ByVal companyCode As Object, ByVal sale As Boolean, ByRef currency As GCurrency) As Boolean
            If currency Is Nothing Then currency = New GCurrency
            If sale Then Return currency.FindFirstBy("CompanyCode", companyCode, "Sale", True)
            Return currency.FindFirstBy("CompanyCode", companyCode)
        End Function

        Public Function FindNextCurrency(ByRef currency As GCurrency) As Boolean
            Return currency IsNot Nothing AndAlso currency.FindNextBy()
        End Function

    End Class

End Namespace
