' Stand-in for the cash-desk host's service contracts, configurator part: the preferences another
' plug-in keeps for a company, sale profile or user, and the manager that hands them out.
Imports Skidata.Services

Namespace Skidata.ConfiguratorServices

    Public Class CompanyView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class SaleProfileView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    ''' <summary>
    ''' The cash-desk preferences. The Invoice* settings are those of the standard invoice, the
    ''' SInvoice* settings those of the reduced one.
    ''' </summary>
    Public Class PreferenceView
        Inherits BaseView

        Public Property CashDeskPadId As String
        Public Property FavoritePadId As String
        Public Property PaymentPadId As String
        Public Property ShiftHistoryPadId As String
        Public Property ProductId As String
        Public Property PriceCategoryId As String
        Public Property PaymentId As String
        Public Property B2bCustomerId As String
        Public Property QuantityValidation As Integer
        Public Property Depot As Boolean
        Public Property AutoRefundByCash As Boolean
        Public Property TurnoverDisplay As Boolean
        Public Property ImmediatIssuing As Boolean
        Public Property DuplicateTicket As Boolean
        Public Property CancellationPeriod As TimeSpan
        Public Property RideStartDate As Date
        Public Property StartDate As BeginningOfTransactionActionEnum
        Public Property DayChangePreference As DayChangePreferenceEnum
        Public Property DayChangeTime As Date
        Public Property AutomaticInvoice As Boolean
        Public Property InvoiceDeliveryMode As InvoiceDeliveryModeEnum
        Public Property InvoiceConfirmation As Boolean
        Public Property InvoiceQuantity As Integer
        Public Property InvoiceAddressee As Boolean
        Public Property InvoiceOverwriteAddress As Boolean
        Public Property InvoiceKeycardSerialOnEachLine As Boolean
        Public Property InvoiceCorporateName As Boolean
        Public Property InvoiceCompanyLogo As Boolean
        Public Property InvoiceCompanyAddress As Boolean
        Public Property InvoiceCompanySIRET As Boolean
        Public Property InvoiceTaxId As Boolean
        Public Property InvoiceShowOnCreditInformation As Boolean
        Public Property SAutomaticInvoice As Boolean
        Public Property SInvoiceDeliveryMode As InvoiceDeliveryModeEnum
        Public Property SInvoiceConfirmation As Boolean
        Public Property SInvoiceQuantity As Integer
        Public Property SInvoiceAddressee As Boolean
        Public Property SInvoiceOverwriteAddress As Boolean
        Public Property SInvoiceKeycardSerialOnEachLine As Boolean
        Public Property SInvoiceCorporateName As Boolean
        Public Property SInvoiceCompanyLogo As Boolean
        Public Property SInvoiceCompanyAddress As Boolean
        Public Property SInvoiceCompanySIRET As Boolean
        Public Property SInvoiceTaxId As Boolean
        Public Property SInvoiceShowOnCreditInformation As Boolean
    End Class

    <Flags>
    Public Enum InvoiceDeliveryModeEnum
        TICKET = 1
        PRINTER = 2
        Print = 2
        EMAIL = 4
        Portal = 8
    End Enum

    Public Enum BeginningOfTransactionActionEnum
        BeginOnCurrentDate
        BeginOnCurrentDayOfBeginningTransaction
    End Enum

    Public Enum DayChangePreferenceEnum
        BeginNextDayAfter
        BeginCurrentDayAfter
    End Enum

    ''' <summary>Base of the services that keep preferences.</summary>
    Public MustInherit Class PreferenceService
        Inherits ObjectPadService

        ''' <summary>The preferences that apply to the login (Nothing: to the cash desk).</summary>
        Public Overridable Function GetCurrentPreference(login As LoginView) As PreferenceView
            Return Nothing
        End Function
    End Class

    Public Class PreferenceServiceManager
        Inherits ObjectPadServiceManager

        Private Sub New()
        End Sub

        Public Shared Shadows ReadOnly Property MyInstance As New PreferenceServiceManager

        Public Function GetCurrentPreference(login As LoginView) As PreferenceView
            Return First(Function(s) TryCast(s, PreferenceService)?.GetCurrentPreference(login))
        End Function
    End Class

End Namespace
