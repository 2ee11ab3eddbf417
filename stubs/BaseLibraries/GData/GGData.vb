' Stand-in for the maker's GData library: GGData, the reference data of the cash desk (one
' process-wide instance handed out by GDGlobal), with its finders over the store "GData", the
' season settings (GDConfig), the main and second currency, the labels and languages, and the
' print context (the *ToEdit fields the issuing code fills before a ticket is printed).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports GBasic
Imports GData.GDeclaration

Namespace GData

    Public Class GDGlobal
        Private Shared ReadOnly _gd As New GGData

        ''' <summary>
        ''' One GGData for the whole process: every holder hands out the same one.
        ''' </summary>
        Public ReadOnly Property GD As GGData
            Get
                Return _gd
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The season and the payment settings of a company: one row a company.
    ''' </summary>
    Public Class GDConfig
        Inherits GDataRecord
        Public CompanyCode As New GBString
        Public StartDate As New GBDate
        Public EndDate As New GBDate
        Public TermPayment_CompanyCode As New GBString
        Public TermPayment_Code As New GBString
        Public CashPayment_CompanyCode As New GBString
        Public CashPayment_Code As New GBString
        Public BlockingReason_CompanyCode As New GBString
        Public BlockingReason_Code As New GBString
        Public UseControlTicketNumber As New GBBoolean
        Public FrenchFiscalRule As Boolean
        Public MainCurrency_Code As New GBString
        Public SecondCurrency_Code As New GBString
        Public ReservedPriceGroup_Code As New GBString

        Public Function Find(ByVal companyCode As Object) As Boolean
            Return StoreFind("CompanyCode", companyCode)
        End Function
    End Class

    ''' <summary>
    ''' The main ticket of the ticket being printed.
    ''' </summary>
    Public Class GTicketToEdit
        Public Code As New GBString
        Public Label As New GBString
        Public MinUnit As Integer
    End Class

    ''' <summary>
    ''' A linked ticket printed with the main ticket.
    ''' </summary>
    Public Class LinkTicketInfo
        Public CompanyCode As String = ""
        Public Code As String = ""
        Public Label As String = ""
        Public MinUnit As Short
        Public Usage As Short
        Public Quantity As Integer
        Public UnitPrice As Double
        Public TaxRate As Double
    End Class

    Partial Public Class GGData
        Private _mMessage As GMMessage

        ''' <summary>
        ''' The company the cash desk works for: [Settings] CompanyCode, or the first company.
        ''' </summary>
        Public CompanyCode As New GBString
        Public MainCurrency As GCurrency
        ''' <summary>
        ''' Nothing when the company has no second currency.
        ''' </summary>
        Public SecondCurrency As GCurrency
        Public GDConfig As New GDConfig
        Public ReservedPriceGroup As New GBString

        ' The print context: plain state the issuing code sets and the printing formats read.
        Public TicketToEdit As GTicket
        Public MainTicketToEdit As New GTicketToEdit
        Public LinkTicketCodesToEdit As New List(Of LinkTicketInfo)
        Public NumLinkTicketCodeToEdit As Integer
        Public NumLinkTicketLabelToEdit As Integer
        Public NumTicketToEdit As Integer
        Public NumControlTicketToEdit As Integer
        Public NumMainControlTicketToEdit As Integer
        Public PriceToEdit As Double
        Public PriceEUROToEdit As String = ""
        Public UnitPrice As Double
        Public TaxRate As Double
        Public DiscountRateToEdit As Double
        Public QuantitySaleToEdit As Integer
        Public UseTicketToEdit As String = ""
        Public OrderNumberToEdit As String = ""
        Public OperationDateToEdit As Date
        Public CompanyToEdit As New GBString
        Public UserToEdit As New GBString
        Public CashDeskToEdit As New GBString
        Public CashDeskModelToEdit As New GBString
        Public ContractCustomerToEdit As New GBString
        Public PriceGroupToEdit As New GBString
        Public VoucherToEdit As New GBString
        Public CardNumberToEdit As New GBString
        Public AccountingDateToEdit As New GBDate
        Public StartValidityDateToEdit As New GBDate
        Public StopValidityDateToEdit As New GBDate
        Public LoyaltyCardCreationToEdit As New GBDate
        Public LoyaltyCardDeliveryToEdit As New GBDate
        Public LoyaltyCardExpirationToEdit As New GBDate
        Public LoyaltyContractCodeToEdit As New GBString
        Public LoyaltyContractLabelToEdit As New GBString

        Friend Shared ReadOnly Property GB As GGBasic
            Get
                Return New GBGlobal().GB
            End Get
        End Property

        Public ReadOnly Property [Error] As GError
            Get
                Return GB.Error
            End Get
        End Property

        Public ReadOnly Property GSharedPath As String
            Get
                Return GB.GSharedPath
            End Get
        End Property

        ''' <summary>
        ''' The SQL dialect of the data (0: the stand-in's own store).
        ''' </summary>
        Public ReadOnly Property BaseType As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' GData's texts (the language names): Message\GMGData.txt under G7Path, beside the texts of the parts.
        ''' </summary>
        Public ReadOnly Property MMessage As GMMessage
            Get
                If _mMessage Is Nothing Then
                    _mMessage = New GMMessage
                    _mMessage.Init(Path.Combine(Path.Combine(GB.G7Path, "Message"), "GMGData.mdb"))
                End If
                Return _mMessage
            End Get
        End Property

        ''' <summary>
        ''' Reads the store, then the company ([Settings] CompanyCode, else the first company), its
        ''' season settings and its currencies. False, with the error set, when a part is missing.
        ''' </summary>
        Public Function Init() As Boolean
            Try
                GStore.Open("GData")
                Dim company As New GCompany
                Dim code = GB.Setting("Settings", "CompanyCode", "")
                If code = "" Then
                    If Not FindFirstCompany(company) Then Return False
                ElseIf Not FindCompany(code, company) Then
                    Return False
                End If
                CompanyCode = New GBString(company.Code.Value)
                GDConfig = New GDConfig
                If Not GDConfig.Find(CompanyCode) Then Return False
                ReservedPriceGroup = New GBString(GDConfig.ReservedPriceGroup_Code.Value)
                MainCurrency = New GCurrency
                If Not FindCurrency(CompanyCode, GDConfig.MainCurrency_Code, MainCurrency) Then
                    MainCurrency = Nothing
                    Return False
                End If
                SecondCurrency = New GCurrency
                If GDConfig.SecondCurrency_Code.Value = "" OrElse Not FindCurrency(CompanyCode, GDConfig.SecondCurrency_Code, SecondCurrency) Then
                    SecondCurrency = Nothing
                End If
                Return True
            Catch ex As Exception
                GB.Error.InitWithException(ex, "GGData", "Init")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears the customer part of the print context.
        ''' </summary>
        Public Sub ResetAllClientValues()
            CardNumberToEdit = New GBString
            LoyaltyCardCreationToEdit = New GBDate
            LoyaltyCardDeliveryToEdit = New GBDate
            LoyaltyCardExpirationToEdit = New GBDate
            LoyaltyContractCodeToEdit = New GBString
            LoyaltyContractLabelToEdit = New GBString
        End Sub

        ''' <summary>
        ''' The file name of a control photo: company, cash desk, ticket number and end of validity
        ''' of the ticket being printed.
        ''' </summary>
        Public Function PhotoFileName(ByVal request As GDevice.GRequest, ByVal endDate As Date) As String
            Return String.Format(CultureInfo.InvariantCulture, "{0}_{1}_{2}_{3:yyyyMMdd}.jpg", CompanyToEdit.Value, CashDeskToEdit.Value, NumTicketToEdit, endDate)
        End Function

#Region "Languages"

        Private Shared ReadOnly _cultures As String() = {"", "en-GB", "fr-FR", "de-DE", "it-IT", "es-ES", "nl-NL"}

        ''' <summary>
        ''' The language of the settings ([Settings] Language).
        ''' </summary>
        Public ReadOnly Property DefaultLanguage As EListLanguage
            Get
                Return GetLanguageFromString(GB.Language)
            End Get
        End Property

        ''' <summary>
        ''' A language from its code ("FR", "fr-CH", "de" ...); English when the code is unknown.
        ''' </summary>
        Public Function GetLanguageFromString(ByVal text As String) As EListLanguage
            Dim code = If(text, "").Trim()
            If code.Length > 2 Then code = code.Substring(0, 2)
            Dim language As EListLanguage
            If code <> "" AndAlso Not IsNumeric(code) AndAlso [Enum].TryParse(code, True, language) Then Return language
            Return EListLanguage.en
        End Function

        Public Function GetLanguageString(ByVal language As EListLanguage) As String
            Return language.ToString()
        End Function

        Public Function GetCultureInfoFromLanguage(ByVal language As EListLanguage) As CultureInfo
            Dim index = CInt(language)
            If index < 1 OrElse index >= _cultures.Length Then index = 1
            Return New CultureInfo(_cultures(index))
        End Function

#End Region

#Region "Labels"

        ''' <summary>
        ''' The label of a record in the default language: its GLabel row for that language, else
        ''' its Label (or Name) field, else its code. With a validity unit (a ticket or a unit) the
        ''' number of units is added; with a currency (a payment type) the currency's label.
        ''' </summary>
        Public Function GetLabel(ByVal record As Object, ByVal ParamArray args() As Object) As String
            If record Is Nothing Then Return ""
            If args IsNot Nothing AndAlso args.Length = 1 AndAlso TypeOf args(0) Is Object() Then args = DirectCast(args(0), Object())
            Dim label = GLabel.Translate(record, DefaultLanguage)
            If label Is Nothing Then label = BaseLabel(record)
            If args IsNot Nothing Then
                For Each arg In args
                    If arg Is Nothing Then Continue For
                    If TypeOf arg Is GCurrency Then
                        label &= " (" & GetLabel(arg) & ")"
                    ElseIf IsNumeric(arg) AndAlso TypeOf record Is GUnit Then
                        label = DirectCast(record, GUnit).LabelFor(CInt(arg), label)
                    ElseIf IsNumeric(arg) AndAlso TypeOf record Is GTicket Then
                        If CInt(arg) <> DirectCast(record, GTicket).MinUnit OrElse DirectCast(record, GTicket).MaxUnit > DirectCast(record, GTicket).MinUnit Then
                            label &= " - " & CInt(arg).ToString(CultureInfo.InvariantCulture)
                        End If
                    End If
                Next
            End If
            Return label
        End Function

        ''' <summary>
        ''' The record's own label: a Label field, else a Name (or FirstName and Name), else its code.
        ''' </summary>
        Friend Shared Function BaseLabel(ByVal record As Object) As String
            For Each name In New String() {"Label", "Name", "LastName", "Code"}
                Dim text = MemberText(record, name)
                If Not String.IsNullOrEmpty(text) Then
                    If name = "Name" OrElse name = "LastName" Then
                        Dim first = MemberText(record, "FirstName")
                        If Not String.IsNullOrEmpty(first) Then text = first & " " & text
                    End If
                    Return text
                End If
            Next
            Return ""
        End Function

        Friend Shared Function MemberText(ByVal record As Object, ByVal name As String) As String
            Dim type = record.GetType()
            Dim value As Object = Nothing
            Dim field = type.GetField(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If field IsNot Nothing Then
                value = field.GetValue(record)
            Else
                Dim prop = type.GetProperty(name, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If prop Is Nothing OrElse prop.GetIndexParameters().Length > 0 Then Return Nothing
                value = prop.GetValue(record, Nothing)
            End If
            Return GStore.ToText(value)
        End Function

        ''' <summary>
        ''' The sort order of a validity unit for a number of units: the unit's SortOrder times 1000
        ''' plus the number; 0 (sorted by label) when the unit has none.
        ''' </summary>
        Public Function GetSortOrder(ByVal unit As GUnit, ByVal usage As Short) As Long
            If unit Is Nothing OrElse unit.SortOrder = 0 Then Return 0
            Return CLng(unit.SortOrder) * 1000 + usage
        End Function

#End Region

    End Class

End Namespace
