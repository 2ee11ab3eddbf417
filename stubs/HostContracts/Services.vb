' Stand-in for the cash-desk host's service contracts, common part: the managers' base, the views,
' enums and services every plug-in shares.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace Skidata.Services

    ''' <summary>
    ''' Base of the managers: the services registered with a manager, in registration order, and the
    ''' ways a call is handed to them. A service answers Nothing where a call is not its business.
    ''' A service that calls its own manager for the member it is answering (to get the answer of
    ''' the others) is not asked again while it answers.
    ''' </summary>
    Public MustInherit Class ServiceManager(Of T As Class)
        Private ReadOnly _busy As New List(Of KeyValuePair(Of String, T))

        Protected Sub New()
        End Sub

        Public ReadOnly Property RegisteredServices As New List(Of T)

        Private Iterator Function Answers(Of R)(member As String, ask As Func(Of T, R)) As IEnumerable(Of R)
            For Each service In RegisteredServices.ToArray()
                Dim key As New KeyValuePair(Of String, T)(member, service)
                If _busy.Contains(key) Then Continue For
                _busy.Add(key)
                Dim answer As R
                Try
                    answer = ask(service)
                Finally
                    _busy.Remove(key)
                End Try
                Yield answer
            Next
        End Function

        ''' <summary>
        ''' The first answer other than Nothing (0 for numbers): a service that answers decides, the
        ''' later ones are not asked.
        ''' </summary>
        Protected Function First(Of R)(ask As Func(Of T, R), <CallerMemberName> Optional member As String = Nothing) As R
            Dim none As R = Nothing
            For Each answer In Answers(member, ask)
                If Not Object.Equals(answer, none) Then Return answer
            Next
            Return none
        End Function

        ''' <summary>
        ''' Every service is asked in turn: the first refusal (Value False) ends the call and is the
        ''' answer; otherwise the first acceptance, or Nothing when no service had an opinion.
        ''' </summary>
        Protected Function Validate(Of R As ValidationView)(ask As Func(Of T, R), <CallerMemberName> Optional member As String = Nothing) As R
            Dim accepted As R = Nothing
            For Each answer In Answers(member, ask)
                If answer Is Nothing Then Continue For
                If Not answer.Value Then Return answer
                If accepted Is Nothing Then accepted = answer
            Next
            Return accepted
        End Function

        ''' <summary>
        ''' Every service is asked; the items of all answers in registration order, or Nothing when
        ''' no service answered.
        ''' </summary>
        Protected Function Join(Of R)(ask As Func(Of T, R()), <CallerMemberName> Optional member As String = Nothing) As R()
            Dim items As List(Of R) = Nothing
            For Each answer In Answers(member, ask)
                If answer Is Nothing Then Continue For
                If items Is Nothing Then items = New List(Of R)
                items.AddRange(answer)
            Next
            Return items?.ToArray()
        End Function

        ''' <summary>Every service is told in turn.</summary>
        Protected Sub ForAll(tell As Action(Of T), <CallerMemberName> Optional member As String = Nothing)
            For Each done In Answers(member, Function(service)
                                                 tell(service)
                                                 Return True
                                             End Function)
            Next
        End Sub
    End Class

    Public Class BaseView
        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String)
            Me.Id = id
            Me.StringRepresentation = stringRepresentation
        End Sub

        Public Property Id As String
        Public Property StringRepresentation As String

        Public Overrides Function ToString() As String
            Return StringRepresentation
        End Function
    End Class

    ''' <summary>The answer to a check or an action: Value False is a refusal, Message says why.</summary>
    Public Class ValidationView
        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(value As Boolean)
            Me.New(value, String.Empty)
        End Sub

        Public Sub New(value As Boolean, message As String)
            Me.Value = value
            Me.Message = message
        End Sub

        Public Property Value As Boolean
        Public Property Message As String
    End Class

    Public Class ShortView
        Inherits BaseView

        Public Sub New(id As String, code As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
            Me.Code = code
        End Sub

        Public Property Code As String
    End Class

    Public Class UserView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String, code As String)
            MyBase.New(id, stringRepresentation)
            Me.Code = code
        End Sub

        Public Property Code As String
    End Class

    Public Class CultureView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String, ietfLanguageTag As String)
            MyBase.New(id, stringRepresentation)
            Me.IetfLanguageTag = ietfLanguageTag
        End Sub

        Public Property IetfLanguageTag As String
    End Class

    Public Class ListItemView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub
    End Class

    ''' <summary>A value entered for an attribute type (AttributeTypeId).</summary>
    Public Class AttributeView
        Inherits BaseView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String, attributeTypeId As String, value As Object, source As AttributeViewSource)
            MyBase.New(id, stringRepresentation)
            Me.AttributeTypeId = attributeTypeId
            Me.Value = value
            Me.Source = source
        End Sub

        Public Property AttributeTypeId As String
        Public Property Value As Object
        Public Property Source As AttributeViewSource
    End Class

    ''' <summary>What the host asks the cashier to enter, and how.</summary>
    Public Class AttributeTypeView
        Inherits BaseView

        Public Property DefaultValue As Object
        Public Property AttributeValueRestrictions As AttributeValueRestrictionsEnum
    End Class

    Public Class StringAttributeTypeView
        Inherits AttributeTypeView

        Public Property MinLength As Integer
        Public Property MaxLength As Integer
        Public Property CharacterCasing As CharacterCasingEnum
    End Class

    Public Class MultilineStringAttributeTypeView
        Inherits StringAttributeTypeView
    End Class

    Public Class FormatedStringAttributeTypeView
        Inherits StringAttributeTypeView

        ''' <summary>The input mask of the value.</summary>
        Public Property Format As String
    End Class

    Public Class RegularStringAttributeTypeView
        Inherits StringAttributeTypeView

        ''' <summary>What a valid value looks like.</summary>
        Public Property Expression As Regex
    End Class

    Public Class EMailAttributeTypeView
        Inherits RegularStringAttributeTypeView

        Public Sub New()
            Expression = New Regex("^[^@\s;]+@[^@\s;]+\.[^@\s;]+$")
        End Sub
    End Class

    Public Class NumericAttributeTypeView
        Inherits AttributeTypeView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String, defaultValue As Decimal, restrictions As AttributeValueRestrictionsEnum, minValue As Decimal, maxValue As Decimal, numericType As NumericAttributeTypeEnum)
            MyBase.New()
            Me.Id = id
            Me.StringRepresentation = stringRepresentation
            Me.DefaultValue = defaultValue
            AttributeValueRestrictions = restrictions
            Me.MinValue = minValue
            Me.MaxValue = maxValue
            Me.NumericType = numericType
        End Sub

        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
        Public Property NumericType As NumericAttributeTypeEnum
    End Class

    Public Class DateAttributeTypeView
        Inherits AttributeTypeView

        Public Property MinValue As Date
        Public Property MaxValue As Date
        Public Property DateType As DateAttributeTypeEnum
    End Class

    Public Class BooleanAttributeTypeView
        Inherits AttributeTypeView
    End Class

    Public Class ListAttributeTypeView
        Inherits AttributeTypeView

        Public Sub New()
        End Sub

        Public Sub New(id As String, stringRepresentation As String, defaultValue As ListItemView, restrictions As AttributeValueRestrictionsEnum, list As ListItemView(), valueOutsideListAuthorized As Boolean, valueOutsideList As StringAttributeTypeView)
            Me.Id = id
            Me.StringRepresentation = stringRepresentation
            Me.DefaultValue = defaultValue
            AttributeValueRestrictions = restrictions
            Me.List = list
            Me.ValueOutsideListAuthorized = valueOutsideListAuthorized
            Me.ValueOutsideList = valueOutsideList
        End Sub

        Public Property List As ListItemView()
        Public Property MultiSelectionAuthorized As Boolean
        Public Property ValueOutsideListAuthorized As Boolean
        ''' <summary>How a value outside the list is entered.</summary>
        Public Property ValueOutsideList As StringAttributeTypeView
    End Class

    Public Class PerformanceAttributeTypeView
        Inherits AttributeTypeView

        Public Property List As ListItemView()
    End Class

    Public Class PictureAttributeTypeView
        Inherits AttributeTypeView

        Public Property PicturePath As String
    End Class

    ''' <summary>An attribute chosen on an object pad of the host (e.g. a B2C customer).</summary>
    Public Class ObjectPadAttributeTypeView
        Inherits AttributeTypeView

        Public Sub New(id As String, stringRepresentation As String, defaultValue As ListItemView, restrictions As AttributeValueRestrictionsEnum, objectPadType As ObjectPadAttributeTypeEnum)
            MyBase.New()
            Me.Id = id
            Me.StringRepresentation = stringRepresentation
            Me.DefaultValue = defaultValue
            AttributeValueRestrictions = restrictions
            Me.ObjectPadType = objectPadType
        End Sub

        Public Property ObjectPadType As ObjectPadAttributeTypeEnum
    End Class

    Public Class ReportView
        Inherits BaseView

        Public Sub New(id As String, stringRepresentation As String)
            MyBase.New(id, stringRepresentation)
        End Sub

        Public Property Image As Image
        Public Property ImagePlacement As ImagePlacementEnum
    End Class

    Public Class EMailView
        Public Property AddressFrom As String
        Public Property DisplayNameFrom As String
        ''' <summary>Addresses separated by ';', as are AddressCC and AddressBCC.</summary>
        Public Property AddressTo As String
        Public Property AddressCC As String
        Public Property AddressBCC As String
        Public Property Subject As String
        Public Property Body As String
        Public Property IsBodyHtml As Boolean
        ''' <summary>Paths of the files to attach.</summary>
        Public Property Attachments As String()
    End Class

    Public Class EMailConfigurationView
        Public Sub New(settingsLevel As SettingsLevelEnum)
            Me.SettingsLevel = settingsLevel
        End Sub

        Public ReadOnly Property SettingsLevel As SettingsLevelEnum
        Public Property SMTPServerAddress As String
        Public Property SMTPPortNumber As Integer
        Public Property UseSSLEncryption As Boolean
        Public Property Login As String
        Public Property Password As String
        Public Property ShipperAddress As String
    End Class

    Public Class EMailConfigurationValidationView
        Public Sub New(value As EMailConfigurationValidationValueEnum)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As EMailConfigurationValidationValueEnum
    End Class

    ''' <summary>
    ''' The names the cash-desk namespace also declares. The module keeps them reachable as
    ''' Services.LoginView and Services.PaymentOperationView while an unqualified name, in a file
    ''' that imports both namespaces, means the cash-desk type.
    ''' </summary>
    <HideModuleName>
    Public Module ServicesViews
        ''' <summary>The login as the services of every application see it.</summary>
        Public Class LoginView
            Public Property CompanyId As String
            Public Property UserId As String
            Public Property CultureId As String
        End Class

        Public Class PaymentOperationView
            Public Property Id As String
        End Class
    End Module

    <Flags>
    Public Enum AttributeValueRestrictionsEnum
        NORESTRICTIONS = 0
        cNotConstrained = 0
        Variable = 0
        Mandatory = 1
        IsMandatory = 1
        cNotNull = 1
        [ReadOnly] = 2
        IsReadOnly = 2
        READ_ONLY = 2
        Constant = 2
        Fixed = 2
        OutOfList = 4
        DefaultValue = 8
        LowerBound = 16
        UpperBound = 32
        Disabled = 64
        IsByPassView = 128
        Value_SingleChoice = 256
        CASHIER_ACCESS_ONLY = 512
        FROM_CONTINGENT = 1024
        YELLOW_RESTRICTION = 2048
        EMPTY = 4096
    End Enum

    Public Enum NumericAttributeTypeEnum
        [Integer] = 0
        IntegerType = 0
        [Decimal] = 1
        REAL = 1
        Currency = 2
        Money = 2
        Discount = 3
    End Enum

    Public Enum DateAttributeTypeEnum
        [Date] = 0
        DateType = 0
        SHORT_DATE = 0
        DateAndTime = 1
        DateTimeType = 1
        DATETIME = 1
        Full = 1
    End Enum

    Public Enum CharacterCasingEnum
        UpperCase = 1
    End Enum

    Public Enum AttributeViewSource
        DeclarationValue
        TemplateValue
    End Enum

    Public Enum AttributeEditionModeEnum
        ProductAttributeModification
    End Enum

    Public Enum ImagePlacementEnum
        Left
        Bottom
        eIPCenter
        OnLeftTopBorders
        SplashScreen
        Identifiers
    End Enum

    Public Enum ObjectPadAttributeTypeEnum
        NONE = 0
        B2CCustomerObjectPad = 1
        B2CUSER = 1
        B2CCustomer = 2
    End Enum

    Public Enum ObjectPadFunctionEnum
        GroupB2CCustomer
        SaleOnB2CCard
    End Enum

    Public Enum ObjectFunctionEnum
        ListObjects
        Read
    End Enum

    Public Enum ApplicationFunctionEnum
        Configurator
        Administration
    End Enum

    Public Enum ReportTypeEnum
        A3Report
        A4Report
    End Enum

    Public Enum SettingsLevelEnum
        Application
    End Enum

    Public Enum EMailConfigurationValidationValueEnum
        Success
        Error_NoSMTPServerConfigured
    End Enum

    ''' <summary>
    ''' Base of the services of other plug-ins that show their objects (customers, orders,
    ''' families, preferences) on the host's object pads.
    ''' </summary>
    Public MustInherit Class ObjectPadService
        Protected Sub New()
        End Sub

        Public Overridable Function GetFullView(login As LoginView, id As String) As BaseView
            Return Nothing
        End Function

        Public Overridable Function GetShortView(login As LoginView, id As String) As ShortView
            Return Nothing
        End Function

        Public Overridable Function GetObjectRight(login As LoginView, [object] As ShortView, [function] As ObjectFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetObjectPadRight(login As LoginView, [function] As ObjectPadFunctionEnum) As ValidationView
            Return Nothing
        End Function
    End Class

    Public Class ObjectPadServiceManager
        Inherits ServiceManager(Of ObjectPadService)

        Protected Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ObjectPadServiceManager

        Public Function GetFullView(login As LoginView, id As String) As BaseView
            Return First(Function(s) s.GetFullView(login, id))
        End Function

        Public Function GetShortView(login As LoginView, id As String) As ShortView
            Return First(Function(s) s.GetShortView(login, id))
        End Function

        Public Function GetObjectRight(login As LoginView, [object] As ShortView, [function] As ObjectFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetObjectRight(login, [object], [function]))
        End Function

        Public Function GetObjectPadRight(login As LoginView, [function] As ObjectPadFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetObjectPadRight(login, [function]))
        End Function
    End Class

    Public MustInherit Class ApplicationService
        Protected Sub New()
        End Sub

        Public Overridable Function GetApplicationCopyright() As String
            Return Nothing
        End Function

        Public Overridable Function GetApplicationIcon() As Icon
            Return Nothing
        End Function

        Public Overridable Function GetApplicationLogoBig() As Image
            Return Nothing
        End Function

        Public Overridable Function GetApplicationLogoSmall() As Image
            Return Nothing
        End Function

        Public Overridable Function GetApplicationName() As String
            Return Nothing
        End Function

        Public Overridable Function GetApplicationRight([function] As ApplicationFunctionEnum) As ValidationView
            Return Nothing
        End Function

        Public Overridable Function GetApplicationTitle() As String
            Return Nothing
        End Function

        Public Overridable Function GetApplicationVersion() As String
            Return Nothing
        End Function

        Public Overridable Function GetCopyrightText() As String
            Return Nothing
        End Function
    End Class

    Public MustInherit Class EMailService
        Protected Sub New()
        End Sub

        Public Overridable Function GetEMailConfiguration() As EMailConfigurationView
            Return Nothing
        End Function

        Public Overridable Function SendEMail(eMailConfiguration As EMailConfigurationView, eMail As EMailView) As ValidationView
            If eMailConfiguration Is Nothing Then Return New ValidationView(False, "No e-mail configuration.")
            If eMail Is Nothing Then Return New ValidationView(False, "No e-mail to send.")
            Return Nothing
        End Function

        Public Overridable Function ValidateEMailConfiguration(eMailConfiguration As EMailConfigurationView) As EMailConfigurationValidationView
            If eMailConfiguration Is Nothing OrElse String.IsNullOrEmpty(eMailConfiguration.SMTPServerAddress) Then
                Return New EMailConfigurationValidationView(EMailConfigurationValidationValueEnum.Error_NoSMTPServerConfigured)
            End If
            Return New EMailConfigurationValidationView(EMailConfigurationValidationValueEnum.Success)
        End Function
    End Class

    Public MustInherit Class TouchScreenService
        Protected Sub New()
        End Sub

        Public Overridable Function GetTouchScreenRight() As ValidationView
            Return Nothing
        End Function
    End Class

    Public Class ApplicationServiceManager
        Inherits ServiceManager(Of ApplicationService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New ApplicationServiceManager

        Public Function GetApplicationCopyright() As String
            Return First(Function(s) s.GetApplicationCopyright())
        End Function

        Public Function GetApplicationIcon() As Icon
            Return First(Function(s) s.GetApplicationIcon())
        End Function

        Public Function GetApplicationLogoBig() As Image
            Return First(Function(s) s.GetApplicationLogoBig())
        End Function

        Public Function GetApplicationLogoSmall() As Image
            Return First(Function(s) s.GetApplicationLogoSmall())
        End Function

        Public Function GetApplicationName() As String
            Return First(Function(s) s.GetApplicationName())
        End Function

        Public Function GetApplicationRight([function] As ApplicationFunctionEnum) As ValidationView
            Return Validate(Function(s) s.GetApplicationRight([function]))
        End Function

        Public Function GetApplicationTitle() As String
            Return First(Function(s) s.GetApplicationTitle())
        End Function

        Public Function GetApplicationVersion() As String
            Return First(Function(s) s.GetApplicationVersion())
        End Function

        Public Function GetCopyrightText() As String
            Return First(Function(s) s.GetCopyrightText())
        End Function
    End Class

    Public Class EMailServiceManager
        Inherits ServiceManager(Of EMailService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New EMailServiceManager

        Public Function GetEMailConfiguration() As EMailConfigurationView
            Return First(Function(s) s.GetEMailConfiguration())
        End Function

        Public Function SendEMail(eMailConfiguration As EMailConfigurationView, eMail As EMailView) As ValidationView
            Return Validate(Function(s) s.SendEMail(eMailConfiguration, eMail))
        End Function

        Public Function ValidateEMailConfiguration(eMailConfiguration As EMailConfigurationView) As EMailConfigurationValidationView
            Return First(Function(s) s.ValidateEMailConfiguration(eMailConfiguration))
        End Function
    End Class

    Public Class TouchScreenServiceManager
        Inherits ServiceManager(Of TouchScreenService)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property MyInstance As New TouchScreenServiceManager

        Public Function GetTouchScreenRight() As ValidationView
            Return Validate(Function(s) s.GetTouchScreenRight())
        End Function
    End Class
End Namespace
