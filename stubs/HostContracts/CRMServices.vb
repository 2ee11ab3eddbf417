' Stand-in for the cash-desk host's service contracts, CRM part: the customers, families, orders
' and order payments another plug-in keeps, and the managers that hand them out.
Imports CrystalDecisions.CrystalReports.Engine
Imports Skidata.Services

Namespace Skidata.CRMServices

    Public Class B2CCustomerView
        Inherits BaseView

        Public Property InternalReference As String
        Public Property B2BCustomerId As String
        Public Property FamilyId As String
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property Address3 As String
        Public Property ZipCode As String
        Public Property Town As String
    End Class

    Public Class FamilyView
        Inherits BaseView

        Public Property Name As String
    End Class

    Public Class OrderView
        Inherits BaseView

        Public Property B2CCustomerId As String
    End Class

    Public Class OrderPaymentView
        Inherits BaseView

        Public Property Status As OrderStatusEnum
        Public Property B2CCustomerId As String
    End Class

    Public Enum OrderStatusEnum
        Pending
        Produced
    End Enum

    Public Enum OrderFunctionEnum
        Read
    End Enum

    Public Enum OrderPaymentFunctionEnum
        Read
    End Enum

    ''' <summary>Base of the CRM services: their objects' views, rights and reports.</summary>
    Public MustInherit Class CRMService
        Inherits ObjectPadService

        Public Overridable Function GetReportSheet(login As LoginView, b2CCustomerId As String) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetRideHistoryReport(login As LoginView, b2CCustomer As ShortView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetMilesHistoryReport(login As LoginView, b2CCustomer As ShortView) As ReportDocument
            Return Nothing
        End Function

        Public Overridable Function GetOrderRight(login As LoginView, order As OrderView, [function] As OrderFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetOrderPaymentRight(login As LoginView, orderPayment As OrderPaymentView, [function] As OrderPaymentFunctionEnum) As ValidationView
            Return Nothing
        End Function
    End Class

    Public Class B2CCustomerServiceManager
        Inherits ObjectPadServiceManager

        Private Sub New()
        End Sub

        Public Shared Shadows ReadOnly Property MyInstance As New B2CCustomerServiceManager

        Public Function GetReportSheet(login As LoginView, b2CCustomerId As String) As ReportDocument
            Return First(Function(s) TryCast(s, CRMService)?.GetReportSheet(login, b2CCustomerId))
        End Function

        Public Function GetRideHistoryReport(login As LoginView, b2CCustomer As ShortView) As ReportDocument
            Return First(Function(s) TryCast(s, CRMService)?.GetRideHistoryReport(login, b2CCustomer))
        End Function

        Public Function GetMilesHistoryReport(login As LoginView, b2CCustomer As ShortView) As ReportDocument
            Return First(Function(s) TryCast(s, CRMService)?.GetMilesHistoryReport(login, b2CCustomer))
        End Function
    End Class

    Public Class FamilyServiceManager
        Inherits ObjectPadServiceManager

        Private Sub New()
        End Sub

        Public Shared Shadows ReadOnly Property MyInstance As New FamilyServiceManager
    End Class

    Public Class OrderServiceManager
        Inherits ObjectPadServiceManager

        Private Sub New()
        End Sub

        Public Shared Shadows ReadOnly Property MyInstance As New OrderServiceManager

        Public Function GetOrderRight(login As LoginView, order As OrderView, [function] As OrderFunctionEnum) As ValidationView
            Return Validate(Function(s) TryCast(s, CRMService)?.GetOrderRight(login, order, [function]))
        End Function

        Public Function GetOrderPaymentRight(login As LoginView, orderPayment As OrderPaymentView, [function] As OrderPaymentFunctionEnum) As ValidationView
            Return Validate(Function(s) TryCast(s, CRMService)?.GetOrderPaymentRight(login, orderPayment, [function]))
        End Function
    End Class

End Namespace
