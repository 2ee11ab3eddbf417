' Restricts ticket issuing for order-based transactions by overriding the base issuing service.
' When the order mode is Capture, Print or BasketFiller, it sets an Indefinite automatic-issuing
' preference, denies the Indefinite and Next issuing functions, and rejects receipt and duplicate
' ticket issuing with localized messages. For every other mode each override returns Nothing.
' Messages come from localization domain 30, and one shared instance is served through MyInstance.
Imports Skidata.Services
Imports Skidata.Globals
Imports Skidata.ValueObjects
Imports Skidata.CashDeskServices

Namespace OrderFeature
    Public Class GIssuingService
        Inherits Skidata.CashDeskServices.IssuingService

#Region "Const"
        'Order Domain
        Private Const _cLocalizationDomain As Int32 = 30

        'Localization numbers of messages used by GIssuingService
        Private Enum LocalizationEnum As Integer
            ''' <summary>
            ''' The members take the implicit values 0, 1 and 2 in declaration order, and these
            ''' values are the message numbers looked up in domain 30, so reordering or inserting
            ''' members changes the texts shown.
            ''' </summary>
            FunctionNotAllowed
            ReceiptIssuingNotAllowed
            DuplicateIssuingNotAllowed
        End Enum

#End Region 'Const


#Region "Methods to use Gx Messages"
        ''' <summary>
        ''' Fetches the localized text for the fixed domain 30 and the numeric value of the member.
        ''' </summary>
        Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
            Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
        End Function

#End Region 'Methods to use Gx Messages


#Region "Variables"

#End Region 'Variables


#Region "Properties"
        ''' <summary>
        ''' Created on first access to MyInstance and reused afterwards, while the private
        ''' constructor blocks other instances.
        ''' </summary>
        Private Shared _myInstance As GIssuingService
        Public Shared ReadOnly Property MyInstance() As GIssuingService
            Get
                If _myInstance Is Nothing Then
                    _myInstance = New GIssuingService()
                End If
                Return _myInstance
            End Get
        End Property
#End Region 'Properties


#Region "Service functions"
        Private Sub New()
        End Sub

#Region "Manage Ticket Issuing"

        ''' <summary>
        ''' Returns an Indefinite automatic-issuing preference for the three order modes and Nothing
        ''' for any other mode.
        ''' </summary>
        Public Overrides Function GetIssuingPreference(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView) As IssuingPreferenceView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)

            'Capture, Print & BasketFiller orders
            If aMode = HelperModule.OrderModeEnum.Capture OrElse
                aMode = HelperModule.OrderModeEnum.Print OrElse
                aMode = HelperModule.OrderModeEnum.BasketFiller Then
                Return New IssuingPreferenceView(IssuingAutomaticModeEnum.Indefinite)
            Else
                Return Nothing
            End If
        End Function


        Public Overrides Function GetIssuingRight(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal [function] As IssuingFunctionEnum) As Skidata.Services.ValidationView

            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)

            'Capture, Print & BasketFiller orders
            If aMode = HelperModule.OrderModeEnum.Capture OrElse
                aMode = HelperModule.OrderModeEnum.Print OrElse
                aMode = HelperModule.OrderModeEnum.BasketFiller Then
                ' Only Indefinite and Next are denied, with the message followed by the function
                ' name, so a denied Next ends in " Next". Any other function falls through to
                ' Nothing, as do all functions in other order modes.
                Select Case [function]
                    Case IssuingFunctionEnum.Indefinite, IssuingFunctionEnum.Next
                        Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.FunctionNotAllowed) & " " & [function].ToString())

                End Select
            End If

            Return Nothing
        End Function

        'Service method executed before asking the user wether or not to issue
        Public Overrides Function ValidateReceiptIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView) As Skidata.Services.ValidationView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
            'Capture, Print & BasketFiller orders
            If aMode = HelperModule.OrderModeEnum.Capture OrElse
                aMode = HelperModule.OrderModeEnum.Print OrElse
                aMode = HelperModule.OrderModeEnum.BasketFiller Then
                ' Receipt issuing is rejected for these order modes regardless of the login or
                ' shift passed in.
                Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.ReceiptIssuingNotAllowed))

            End If
            Return Nothing

        End Function
        Public Overrides Function ValidateDuplicateTicketIssuing(login As LoginView, shift As ShiftView, transaction As TransactionView, productOperation As ProductOperationView) As Skidata.Services.ValidationView
            Dim aMode As HelperModule.OrderModeEnum = HelperModule.GetTransactionOrderMode(transaction)
            'Capture, Print & BasketFiller orders
            If aMode = HelperModule.OrderModeEnum.Capture OrElse
                aMode = HelperModule.OrderModeEnum.Print OrElse
                aMode = HelperModule.OrderModeEnum.BasketFiller Then
                ' Duplicate ticket issuing is likewise refused for the three order modes, whatever
                ' product operation is passed in.
                Return New Skidata.Services.ValidationView(False, FindMessage(LocalizationEnum.DuplicateIssuingNotAllowed))

            End If
            Return Nothing

        End Function

#End Region 'Manage Ticket Issuing

#End Region
    End Class
End Namespace
