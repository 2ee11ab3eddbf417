' Stand-in for the cash-desk host's service contracts: the views of the cash-desk services (plain
' classes the host and the services fill and read).
Imports System.Drawing
Imports Skidata.Services

Namespace Skidata.CashDeskServices

    ''' <summary>Who is logged in at the cash desk, and how.</summary>
    Public Class LoginView
        Public Property Id As String
        Public Property LoginMode As LoginModeEnum
        Public Property CompanyId As String
        Public Property SaleProfileId As String
        Public Property SaleProfilePassword As String
        Public Property UserId As String
        Public Property UserPassword As String
        Public Property CultureId As String

        ''' <summary>The same login as the services of every application see it.</summary>
        Public Function GetServicesLogin() As Services.LoginView
            Return New Services.LoginView With {.CompanyId = CompanyId, .UserId = UserId, .CultureId = CultureId}
        End Function
    End Class

    Public Class LoginValidationView
        Inherits ValidationView

        Public Sub New(validationValue As LoginValidationValueEnum)
            Me.New(validationValue, String.Empty)
        End Sub

        Public Sub New(validationValue As LoginValidationValueEnum, message As String)
            MyBase.New(validationValue = LoginValidationValueEnum.Accepted, message)
            Me.ValidationValue = validationValue
        End Sub

        Public ReadOnly Property ValidationValue As LoginValidationValueEnum
    End Class

    Public Class ShiftView
        Inherits BaseView

        Public Property AccountingDate As Date
        Public Property IsAdjustable As Boolean
        Public Property IsAdjusted As Boolean
    End Class

    Public Class TransactionView
        Inherits BaseView

        Public Property TransactionDate As Date
        Public Property Amount As Decimal
        Public Property B2BCustomerId As String
        Public Property DataCarrierId As String
        Public Property OrderId As String
    End Class

    ''' <summary>One line of a transaction: a product sold, cancelled, reloaded or refunded.</summary>
    Public Class ProductOperationView
        Inherits BaseView

        Public Property Type As ProductOperationTypeEnum
        Public Property MainProductOperationId As String
        Public Property QuantityPerMainProduct As Integer
        Public Property SourceId As String
        Public Property SourceParameterIds As String()
        Public Property PrimaryShortStringRepresentation As String
        Public Property SecondaryShortStringRepresentation As String
        Public Property ProductId As String
        Public Property ProductCategoryId As String
        Public Property ConsumerCategoryId As String
        Public Property PriceCategoryId As String
        Public Property ValidityCategoryId As String
        Public Property ValidityStartDate As Date
        Public Property ValidityEndDate As Date
        Public Property NoValidityEndDate As Boolean
        Public Property Quantity As Integer
        Public Property UnitPrice As Decimal
        Public Property NoUnitPrice As Boolean
        Public Property VariableValue As Decimal
        Public Property Amount As Decimal
        Public Property CurrencyId As String
        Public Property Deposit As Boolean
        Public Property OrderVoucher As Boolean
        Public Property DataCarrierId As String
        Public Property ApplicationId As String
        Public Property B2CCustomerId As String
    End Class

    Public Class PaymentOperationView
        Inherits Services.PaymentOperationView

        Public Property StringRepresentation As String
        Public Property PaymentTypeId As String
        Public Property Amount As Decimal
        Public Property AmountInMainCurrency As Decimal
        Public Property AmountDifferenceInMainCurrency As Decimal
        Public Property MandatoryPayment As Boolean
        Public Property B2CCustomerId As String
    End Class

    Public Class ProductView
        Inherits BaseView

        Public Property ProductCategoryId As String
        Public Property ConsumerCategoryId As String
        Public Property ValidityCategoryId As String
    End Class

    Public Class ProductCategoryView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class ConsumerCategoryView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class PriceCategoryView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            Me.New(id, stringRepresentation, True)
        End Sub

        Public Sub New(id As String, stringRepresentation As String, enabled As Boolean)
            MyBase.New(id, stringRepresentation)
            Me.Enabled = enabled
        End Sub

        Public Property Enabled As Boolean
    End Class

    Public Class ValidityCategoryView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String, sortOrder As Long)
            MyBase.New(id, stringRepresentation)
            Me.SortOrder = sortOrder
        End Sub

        Public Property SortOrder As Long
    End Class

    Public Class PaymentTypeView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String, currencyId As String, useCashDrawer As Boolean)
            MyBase.New(id, stringRepresentation)
            Me.CurrencyId = currencyId
            Me.UseCashDrawer = useCashDrawer
        End Sub

        Public Property CurrencyId As String
        Public Property UseCashDrawer As Boolean
    End Class

    Public Class CurrencyView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class B2BCustomerView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String, mustUseOrderVoucher As Boolean)
            MyBase.New(id, stringRepresentation)
            Me.MustUseOrderVoucher = mustUseOrderVoucher
        End Sub

        Public Property MustUseOrderVoucher As Boolean
    End Class

    ''' <summary>
    ''' The names the CRM namespace also declares. The module keeps them reachable as
    ''' CashDeskServices.B2CCustomerView while an unqualified name, in a file that imports both
    ''' namespaces, means the CRM type.
    ''' </summary>
    <HideModuleName>
    Public Module CashDeskB2CCustomerViews
        Public Class B2CCustomerView
            Inherits BaseView

            Public Sub New(id As String, stringRepresentation As String, b2bCustomerId As String, familyId As String)
                MyBase.New(id, stringRepresentation)
                Me.B2BCustomerId = b2bCustomerId
                Me.FamilyId = familyId
            End Sub

            Public Property B2BCustomerId As String
            Public Property FamilyId As String
        End Class
    End Module

    Public Class FamilyView
        Inherits BaseView

        Public Sub New(id As String, name As String)
            MyBase.New(id, name)
        End Sub
    End Class

    Public Class OrderView
        Inherits BaseView

        Public Sub New(id As String, status As String, b2CCustomerId As String, b2BCustomerId As String)
            MyBase.New(id, id)
            Me.Status = status
            Me.B2CCustomerId = b2CCustomerId
            Me.B2BCustomerId = b2BCustomerId
        End Sub

        Public Property Status As String
        Public Property B2BCustomerId As String
        Public Property B2CCustomerId As String
    End Class

    Public Class OrderPaymentView
        Inherits BaseView

        Public Sub New(id As String, status As String, b2CCustomerId As String, b2BCustomerId As String)
            MyBase.New(id, id)
            Me.Status = status
            Me.B2CCustomerId = b2CCustomerId
            Me.B2BCustomerId = b2BCustomerId
        End Sub

        Public Property Status As String
        Public Property B2BCustomerId As String
        Public Property B2CCustomerId As String
    End Class

    Public Class DataCarrierView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class DataCarrierApplicationView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class DataCarrierPermissionView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    Public Class DataCarrierActionView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            Me.New(id, stringRepresentation, DataCarrierActionTypeEnum.Normal)
        End Sub

        Public Sub New(id As String, stringRepresentation As String, actionType As DataCarrierActionTypeEnum)
            MyBase.New(id, stringRepresentation)
            Me.ActionType = actionType
        End Sub

        Public Property ActionType As DataCarrierActionTypeEnum
        Public Property Image As Image
        Public Property ImagePlacement As ImagePlacementEnum
    End Class

    ''' <summary>What reading a data carrier gave: the carrier, or why it could not be read.</summary>
    Public Class ReadDataCarrierExView
        Public Sub New(dataCarrier As DataCarrierView)
            Me.DataCarrier = dataCarrier
        End Sub

        Public Shared Function MakeUnsuccessfulReadWithErrorMessage(errorMessage As String, retry As Boolean) As ReadDataCarrierExView
            Return New ReadDataCarrierExView(Nothing) With {.ErrorMessage = errorMessage, .Retry = retry}
        End Function

        Public ReadOnly Property DataCarrier As DataCarrierView
        Public Property ErrorMessage As String
        Public Property Retry As Boolean

        Public ReadOnly Property Successful As Boolean
            Get
                Return DataCarrier IsNot Nothing
            End Get
        End Property
    End Class

    ''' <summary>The property sheet a data-carrier service may show for a permission action.</summary>
    Public Class PropertySheetView
    End Class

    Public Class IssuingView
        Public Property ProductOperationId As String
        Public Property Status As IssuingStatusEnum
        Public Property IssuingQuantity As Integer
        Public Property IssuingDuplicateTicketQuantity As Integer
        Public Property IsPausedIssuing As Boolean
        Public Property MessageManagementMode As IssuingStatusManagementModeEnum
        Public Property MessageId As String
        Public Property MessageName As String
        Public Property MessageSource As String
        Public Property InformationMessage As String
        Public Property WarningMessage As String
    End Class

    Public Class ProductOperationIssuingStatusView
        Public Property ProductOperationId As String
        Public Property Status As IssuingStatusEnum
        Public Property IssuingQuantity As Integer
        Public Property IssuingDuplicateTicketQuantity As Integer
    End Class

    Public Class IssuingPreferenceView
        Public Sub New(automaticMode As IssuingAutomaticModeEnum)
            Me.AutomaticMode = automaticMode
        End Sub

        Public ReadOnly Property AutomaticMode As IssuingAutomaticModeEnum
    End Class

    Public Class InvoiceReportView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub

        Public Property ProductionMode As InvoiceProductionModeEnum
        Public Property WithConfirmation As Boolean
        Public Property KeycardSerialNumberDisplay As Boolean
        Public Property AddresseeCapture As Boolean
        Public Property CopiesQuantity As Integer
    End Class

    Public Class ShiftPreferenceView
        Public Sub New(turnoverDisplay As Boolean)
            Me.TurnoverDisplay = turnoverDisplay
        End Sub

        Public ReadOnly Property TurnoverDisplay As Boolean
    End Class

    Public Class RefundPreferenceView
        Public Sub New(autoRefundByCash As Boolean, paymentType As PaymentTypeView)
            Me.AutoRefundByCash = autoRefundByCash
            Me.PaymentType = paymentType
        End Sub

        Public ReadOnly Property AutoRefundByCash As Boolean
        Public ReadOnly Property PaymentType As PaymentTypeView
    End Class

    Public Class ValidityStartDatePreferenceView
        Public Sub New(deposit As Boolean, beginOnCurrentDate As Boolean, dayChangeTime As Date)
            Me.Deposit = deposit
            Me.BeginOnCurrentDate = beginOnCurrentDate
            Me.DayChangeTime = dayChangeTime
        End Sub

        Public ReadOnly Property Deposit As Boolean
        Public ReadOnly Property BeginOnCurrentDate As Boolean
        Public ReadOnly Property DayChangeTime As Date
    End Class

    Public Class ElectronicPaymentView
        Public Sub New(status As ElectronicPaymentStatusEnum)
            Me.New(status, String.Empty)
        End Sub

        Public Sub New(status As ElectronicPaymentStatusEnum, message As String)
            Me.Status = status
            Me.Message = message
        End Sub

        Public ReadOnly Property Status As ElectronicPaymentStatusEnum
        Public ReadOnly Property Message As String
    End Class

    Public Class FilterView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub

        Public Sub New(id As String, stringRepresentation As String, image As Image)
            MyBase.New(id, stringRepresentation)
            Me.Image = image
        End Sub

        Public Property Image As Image
    End Class

    ''' <summary>A counter or server and how available it is.</summary>
    Public Class OnLineServiceShortView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String, availabilityString As String, availabilityImage As Image)
            MyBase.New(id, stringRepresentation)
            Me.AvailabilityString = availabilityString
            Me.AvailabilityImage = availabilityImage
        End Sub

        Public Property AvailabilityString As String
        Public Property AvailabilityImage As Image
    End Class

    Public Class ActionPadView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String, xmlMedium As XmlMediumEnum, value As Object)
            MyBase.New(id, stringRepresentation)
            Me.XmlMedium = xmlMedium
            Me.Value = value
        End Sub

        Public Property XmlMedium As XmlMediumEnum
        ''' <summary>The pad's description, in the format XmlMedium names.</summary>
        Public Property Value As Object
    End Class

    Public Class ActionInfoView
        Public Property Action As ActionPadActionEnum
        Public Property StringRepresentation As String
        Public Property ReferenceIds As String()
    End Class

End Namespace
