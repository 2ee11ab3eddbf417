Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Skidata.ConfiguratorServices
Imports GData
Imports GBasic

''' <summary>
''' Provides services on login
''' </summary>
Public Class GLoginService
    Inherits Skidata.CashDeskServices.LoginService

    ''' <summary>
    ''' Domain number passed with every message lookup in FindMessage; it selects which localization
    ''' table the LocalizationEnum numbers are resolved against.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 1

    ''' <summary>
    ''' Members are passed to the message lookup as their implicit ordinal values (0, 1, 2 and so
    ''' on), so inserting or reordering members changes which localized text each check reports.
    ''' </summary>
    Private Enum LocalizationEnum
        ComputerIsNotAllowedToSale
        UserIsNotAllowedToSale
        CompanyIsNotValid
        SaleProfileIsNotValid
        UserIsNotValid
        DateOutOfSeason
        NoNewCashDesk
        UserIsNotAllowedToConsult
        UserIsNotAllowedToAdjust
        CompanyIsNotValidForSupervisor
        B2BCustomerIsNotValidForSale
        PreferenceNotFound
    End Enum

    ''' <summary>
    ''' These four ids serve as each attribute type's Id and StringRepresentation, and as the keys
    ''' UpdateLoginFromAttributes matches on, so renaming one breaks that round trip.
    ''' </summary>
    Private Const _cSaleProfileAttributeType As String = "SaleProfileAttributeType"
    Private Const _cSaleProfilePasswordAttributeType As String = "SaleProfilePasswordAttributeType"
    Private Const _cUserAttributeType As String = "UserAttributeType"
    Private Const _cUserPasswordAttributeType As String = "UserPasswordAttributeType"

    ''' <summary>
    ''' A LoginView whose Id equals this value is treated as an auto logon; after SetLogin,
    ''' ValidateLogin lets such logins through most failed checks.
    ''' </summary>
    Private Const _cAutoLogonId As String = "AutoLogon"

    ''' <summary>
    ''' Determines whether SetLogin was called before (if true we are within a sale after sales)
    ''' </summary>
    Dim _setLoginWasCalled As Boolean = False


    ''' <summary>
    ''' Holds the most recent attribute set for each attribute type id, filled by SetLoginAttribute
    ''' and copied onto a login by UpdateLoginFromAttributes; a later value for the same type
    ''' replaces the earlier one, and entries stay on this single instance between logins.
    ''' </summary>
    Private _loginAttributes As New Dictionary(Of String, AttributeView)

    ''' <summary>
    ''' Looks up a localized message by passing the enum member's numeric value together with the
    ''' fixed domain number.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function

    Private Enum RightEnum
        Sale
        Adjustment
        NewCashDesk
    End Enum

    ''' <summary>
    ''' Resolves the cashier from the login's UserId and maps the requested right onto the cashier's
    ''' own right flag; a null login or an unknown cashier yields False, and a value matching no
    ''' Case falls out of the Select and returns the Boolean default, False.
    ''' </summary>
    Private Shared Function GetRight(ByVal login As LoginView, ByVal f As RightEnum) As Boolean
        If login Is Nothing Then
            Return False
        Else
            Dim c As GData.GCashier = GetGCashier(login.UserId)
            If c Is Nothing Then
                Return False
            Else
                Select Case f
                    Case RightEnum.Sale
                        Return c.Allow(GData.GCashier.Right.SSale)
                    Case RightEnum.Adjustment
                        Return c.Allow(GData.GCashier.Right.SAdjustment)
                    Case RightEnum.NewCashDesk
                        Return c.Allow(GData.GCashier.Right.SNewCashDesk)
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates a new GLoginService object
    ''' </summary>
    Private Sub New()
        ' The private constructor lets instances be created only through MyInstance.
        MyBase.New()
    End Sub

    Private Shared _myInstance As GLoginService

    ''' <summary>
    ''' Gets the only instance of GLoginService
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GLoginService
        Get
            ' The instance is created on first access and then reused, so _setLoginWasCalled and
            ' _loginAttributes persist for the life of the process.
            If _myInstance Is Nothing Then
                _myInstance = New GLoginService
            End If
            Return _myInstance
        End Get
    End Property

    ''' <summary>
    ''' Shared, set only by ValidateLogin after a successful BeforePermute login that is not an auto
    ''' logon; GetLoginAttributeTypes proposes its code as the default user for the next
    ''' BeforePermute login.
    ''' </summary>
    Private Shared _lastValidatedSupervisorId As String = String.Empty
    Friend ReadOnly Property SupervisorId As String
        Get
            Return _lastValidatedSupervisorId
        End Get
    End Property

    ''' <summary>
    ''' Determines if particular login view has required rights to call the given function
    ''' </summary>
    ''' <param name="login">Login providing initialisation informations</param>
    Public Overrides Function GetLoginRight(ByVal login As LoginView, ByVal [function] As Skidata.CashDeskServices.LoginFunctionEnum) As Skidata.Services.ValidationView
        ' These two functions are granted unconditionally, with no user check.
        If [function] = LoginFunctionEnum.GetLoginRight Or [function] = LoginFunctionEnum.GetAutoLogon Then
            'this function is always synchronous
            Return New ValidationView(True)
        Else
            Dim user As GCashier = Nothing
            ' Every other function requires that the login resolve to an existing cashier; a null
            ' login or an unknown user is refused.
            If Not login Is Nothing Then user = GetGCashier(login.UserId)
            If user Is Nothing Then Return New ValidationView(False)
            ' AndAlso binds tighter than OrElse, so this reads (not BeforePermute AndAlso not
            ' admin) OrElse BeforePermute: an admin is refused sale profiles in every mode except
            ' BeforePermute, and a non-admin is always allowed.
            If [function] = LoginFunctionEnum.GetSaleProfiles Then
                Return New ValidationView(login.LoginMode <> LoginModeEnum.BeforePermute AndAlso
                                             Not user.IsAdmin OrElse
                                             login.LoginMode = LoginModeEnum.BeforePermute)
            End If
            ' Preferences are only considered after SetLogin; the right then becomes whatever the
            ' preference service grants for listing the current preference object.
            If [function] = LoginFunctionEnum.GetPreferences AndAlso
                _setLoginWasCalled Then
                Dim preference As PreferenceView = GetCurrentPreference(Nothing)
                If Not preference Is Nothing Then
                    ' The current preference is wrapped in a ShortView built from its id, the code
                    ' extracted from that id, and its label, so the right is checked against that
                    ' specific object.
                    Return CType(PreferenceServiceManager.MyInstance, ObjectPadServiceManager).GetObjectRight(login.GetServicesLogin, New ShortView(preference.Id, GGBasic.GetCodeFromId(preference.Id).Value, preference.StringRepresentation), ObjectFunctionEnum.ListObjects)
                End If
            End If
            ' Supervisor listing depends on the cashier's SAdjSubstractSale right; any function
            ' not handled above is refused.
            If [function] = LoginFunctionEnum.GetSupervisors Then Return New ValidationView(user.Allow(GData.GCashier.Right.SAdjSubstractSale))
            Return New ValidationView(False)
        End If
    End Function

    ''' <summary>
    ''' Gets Login to uses for auto login, according to GGCashDeskService.MyInstance.AutoLogon
    ''' </summary>
    Public Overrides Function GetAutoLogon() As LoginView
        ' Once SetLogin has succeeded, the stored preference is always used and the configured
        ' parameter is ignored.
        If _setLoginWasCalled Then
            Return GetPreferencesAutoLogon()
        Else
            ' Before SetLogin, an encrypted parameter takes priority over the stored preference,
            ' and no auto logon is offered when the feature is switched off.
            If GGCashDeskService.MyInstance.AutoLogon Then
                If Not String.IsNullOrEmpty(GGCashDeskService.MyInstance.AutoLogonParameter) Then
                    Return GetLoginFromEncryptedString(GGCashDeskService.MyInstance.AutoLogonParameter)
                Else
                    Return GetPreferencesAutoLogon()
                End If
            Else
                Return Nothing
            End If
        End If
    End Function

    Private Function GetPreferencesAutoLogon() As LoginView
        ' Loads the stored encrypted auto logon string and decodes it into a LoginView.
        Return HelperModule.GetLoginFromEncryptedString(GAutoLogonPreference.LoadEncryptedString)
    End Function

    ''' <summary>
    ''' Sets the AutoLogon field in the persistent database
    ''' </summary>
    ''' <param name="autoLogon">If Nothing delete current autologon, if not set a new autologon</param>
    ''' <returns>Validated if autologon has been saved, otherwise some problems have to be solved</returns>
    Public Overrides Function SetAutoLogon(ByVal autoLogon As LoginView) As ValidationView
        ' A null argument clears the auto logon through the base implementation; otherwise the
        ' login's mode, ids and passwords are stored in an auto logon preference.
        If autoLogon Is Nothing Then
            Return MyBase.SetAutoLogon(autoLogon)
        Else
            Dim preference As New GAutoLogonPreference
            preference.Mode = autoLogon.LoginMode
            preference.SaleProfileId = autoLogon.SaleProfileId
            preference.SaleProfilePassword = autoLogon.SaleProfilePassword
            preference.UserId = autoLogon.UserId
            preference.UserPassword = autoLogon.UserPassword
            preference.Save()
            ' Success is reported without checking the result of Save.
            Return New ValidationView(True)
        End If
    End Function

    ''' <summary>
    ''' Gets the companies
    ''' </summary>
    Public Overrides Function GetCompanies(ByVal login As LoginView) As CompanyView()
        ' Sorting by label followed by id makes the result alphabetical by company name; two
        ' companies with the same label stay separate because their ids differ.
        Dim result As New SortedList(Of String, CompanyView)
        Dim c As New GCompany
        ' FindFirstCompany and FindNextCompany refill the same GCompany object on each step, so
        ' only its code is read before the next call overwrites it.
        Dim b As Boolean = GGlobal.MyGData.FindFirstCompany(c)
        Do While b
            Dim companyView = GetCompany(login, c.Code.Value)
            result(String.Concat(companyView.StringRepresentation, companyView.Id)) = companyView
            b = GGlobal.MyGData.FindNextCompany(c)
        Loop
        ' With no companies, Nothing is returned rather than an empty array.
        If result.Count > 0 Then
            Dim companyViews(result.Count - 1) As CompanyView
            result.Values.CopyTo(companyViews, 0)
            Return companyViews
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the login attributes for a Login
    ''' </summary>
    ''' <param name="login">If provided take default values from provided login</param>
    ''' <returns>The attribute types to define a login</returns>
    Public Overrides Function GetLoginAttributeTypes(ByVal login As LoginView) As Skidata.Services.AttributeTypeView()
        ' Sale profile and sale profile password types are built only when there is no login or
        ' the mode is BeforeSale or BeforePermute; user and user password types are always added,
        ' so the result holds either four or two entries.
        Dim attributeTypes As New List(Of Skidata.Services.AttributeTypeView)(4)
        If login Is Nothing OrElse
            login.LoginMode = LoginModeEnum.BeforeSale OrElse
            login.LoginMode = LoginModeEnum.BeforePermute Then
            'Sales profile
            Dim saleProfileAttributeType As New Skidata.Services.ListAttributeTypeView
            saleProfileAttributeType.Id = _cSaleProfileAttributeType
            saleProfileAttributeType.StringRepresentation = saleProfileAttributeType.Id
            saleProfileAttributeType.ValueOutsideListAuthorized = False
            ' Inside this block, AfterSale and ClosingSaleProfile cannot reach here, so this
            ' branch runs only for a null login: the list stays empty and disabled.
            If login Is Nothing OrElse
                login.LoginMode = LoginModeEnum.AfterSale OrElse
                login.LoginMode = LoginModeEnum.ClosingSaleProfile Then
                saleProfileAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
            ElseIf login.LoginMode = LoginModeEnum.BeforePermute Then
                Dim saleProfileLi As New Skidata.Services.ListItemView
                saleProfileLi.Id = login.SaleProfileId
                Dim saleProfileBegin = New GData.GCashDeskModel
                If GGlobal.MyGData.FindCashDeskModel(GGBasic.GetCompanyCodeFromId(login.SaleProfileId), GGBasic.GetCodeFromId(login.SaleProfileId), saleProfileBegin) Then
                    saleProfileLi.StringRepresentation = GGlobal.MyGData.GetLabel(saleProfileBegin)
                End If
                saleProfileAttributeType.List = New Skidata.Services.ListItemView() {saleProfileLi}
                saleProfileAttributeType.DefaultValue = saleProfileLi
                saleProfileAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
            Else
                Dim sTable As New List(Of Skidata.Services.ListItemView)
                Dim lockBusy As New GBasic.GBString
                ' The profiles offered come from the cash desk matching this machine's lock key;
                ' if the key or that desk cannot be found, hasLock is False and the fallback below
                ' lists every model of the company.
                Dim hasLock As Boolean = GGlobal.MyGBasic.LockKey(lockBusy)
                Dim cashDesk As New GData.GCashDesk
                If hasLock Then hasLock = GGlobal.MyGData.FindCashDeskWithLockKey(New GBasic.GBString(login.CompanyId), lockBusy, cashDesk)
                Dim models = If(hasLock, cashDesk.GetCashDeskModels, Nothing)
                If models IsNot Nothing AndAlso models.Count > 0 Then
                    For Each saleProfileBegin In models
                        Dim saleProfileLi As New Skidata.Services.ListItemView(GGBasic.FormatId(saleProfileBegin.CompanyCode, saleProfileBegin.Code), GGlobal.MyGData.GetLabel(saleProfileBegin))
                        sTable.Add(saleProfileLi)
                        ' Preselects the profile the login already names; an auto logon that
                        ' carries a profile password before SetLogin also locks the choice so the
                        ' stored profile is used.
                        If (Not login Is Nothing) AndAlso (login.SaleProfileId = saleProfileLi.Id) Then
                            saleProfileAttributeType.DefaultValue = saleProfileLi
                            If Not String.IsNullOrEmpty(login.SaleProfilePassword) AndAlso
                                login.Id = _cAutoLogonId AndAlso Not _setLoginWasCalled Then saleProfileAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
                        End If
                    Next
                Else
                    Dim defaultModel As New GData.GCashDeskModel
                    ' Fallback path: hasLock is reused as the loop flag while every cash desk
                    ' model of the login's company is enumerated.
                    hasLock = GGlobal.MyGData.FindFirstCashDeskModel(New GBasic.GBString(login.CompanyId), defaultModel)
                    Do While hasLock
                        Dim saleProfileLi As New Skidata.Services.ListItemView(GGBasic.FormatId(defaultModel.CompanyCode, defaultModel.Code), GGlobal.MyGData.GetLabel(defaultModel))
                        sTable.Add(saleProfileLi)
                        If (Not login Is Nothing) AndAlso (login.SaleProfileId = saleProfileLi.Id) Then
                            saleProfileAttributeType.DefaultValue = saleProfileLi
                            If Not String.IsNullOrEmpty(login.SaleProfilePassword) AndAlso
                                login.Id = _cAutoLogonId AndAlso Not _setLoginWasCalled Then saleProfileAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
                        End If
                        ' FindNextCashDeskModel refills the same defaultModel object, which is why
                        ' each list item is built before advancing.
                        hasLock = GGlobal.MyGData.FindNextCashDeskModel(defaultModel)
                    Loop
                End If
                ' If nothing was found, the list is an empty array, not Nothing.
                saleProfileAttributeType.List = sTable.ToArray
            End If
            attributeTypes.Add(saleProfileAttributeType)

            Dim saleProfilePasswordAttributeType As New Skidata.Services.StringAttributeTypeView
            saleProfilePasswordAttributeType.Id = _cSaleProfilePasswordAttributeType
            saleProfilePasswordAttributeType.StringRepresentation = saleProfilePasswordAttributeType.Id
            ' The password is prefilled only in BeforeSale and BeforePermute; in any other case it
            ' starts empty and disabled.
            If Not login Is Nothing Then
                If login.LoginMode = LoginModeEnum.BeforeSale _
                    OrElse login.LoginMode = LoginModeEnum.BeforePermute Then
                    saleProfilePasswordAttributeType.DefaultValue = login.SaleProfilePassword
                    ' Precedence makes this BeforePermute OrElse (password present AndAlso auto
                    ' logon AndAlso before SetLogin): the field is always locked when permuting,
                    ' and locked for a stored auto logon password.
                    If login.LoginMode = LoginModeEnum.BeforePermute OrElse
                        Not String.IsNullOrEmpty(login.SaleProfilePassword) AndAlso
                        login.Id = _cAutoLogonId AndAlso Not _setLoginWasCalled Then saleProfilePasswordAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
                Else
                    saleProfilePasswordAttributeType.DefaultValue = String.Empty
                    saleProfilePasswordAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
                End If
            Else
                saleProfilePasswordAttributeType.DefaultValue = String.Empty
                saleProfilePasswordAttributeType.AttributeValueRestrictions = AttributeValueRestrictionsEnum.Disabled
            End If
            attributeTypes.Add(saleProfilePasswordAttributeType)
        End If

        Dim userAttributeType As New Skidata.Services.StringAttributeTypeView
        userAttributeType.Id = _cUserAttributeType
        userAttributeType.StringRepresentation = userAttributeType.Id
        ' User codes are limited to five characters and entered in upper case.
        userAttributeType.MaxLength = 5
        userAttributeType.CharacterCasing = CharacterCasingEnum.UpperCase
        If Not login Is Nothing Then
            If login.LoginMode = LoginModeEnum.BeforePermute Then
                ' When permuting, the default user is the code portion of the last validated
                ' supervisor id; before any such validation this is taken from an empty id.
                userAttributeType.DefaultValue = GGBasic.GetCodeFromId(_lastValidatedSupervisorId).Value
            ElseIf Not String.IsNullOrEmpty(login.UserId) Then
                ' Otherwise the login's user id is resolved to a cashier, and its code becomes the
                ' default; an unknown user leaves no default.
                Dim user As GData.GCashier = GetGCashier(login.UserId)
                If Not user Is Nothing Then userAttributeType.DefaultValue = user.Code.Value
            End If
        End If
        attributeTypes.Add(userAttributeType)

        Dim userPasswordAttributeType As New Skidata.Services.StringAttributeTypeView
        userPasswordAttributeType.Id = _cUserPasswordAttributeType
        userPasswordAttributeType.StringRepresentation = userPasswordAttributeType.Id
        ' The user password is prefilled only when the login already carries one, for example an
        ' auto logon.
        If Not login Is Nothing AndAlso Not String.IsNullOrEmpty(login.UserPassword) Then userPasswordAttributeType.DefaultValue = login.UserPassword
        attributeTypes.Add(userPasswordAttributeType)

        Return attributeTypes.ToArray
    End Function

    ''' <summary>
    ''' Setup a login attribute
    ''' </summary>
    ''' <param name="login">If provided update .</param>
    ''' <param name="attribute">The attribute to setup</param>
    ''' <returns>The needed attribute types to update, nothing if everything is OK</returns>
    Public Overrides Function SetLoginAttribute(ByVal login As LoginView, ByVal attribute As Skidata.Services.AttributeView) As Skidata.Services.AttributeTypeView()
        ' Attributes are only recorded here; nothing is applied to the login until
        ' UpdateLoginFromAttributes, and returning Nothing tells the caller that no other
        ' attribute type needs refreshing.
        _loginAttributes(attribute.AttributeTypeId) = attribute
        Return Nothing
    End Function

    ''' <summary>
    ''' Updates the login informations with setup attributes
    ''' </summary>
    ''' <param name="login">If provided update parameter</param>
    Public Overrides Function UpdateLoginFromAttributes(ByVal login As LoginView) As LoginView
        ' Every recorded attribute, including those from earlier calls on this instance, is
        ' written onto the login that is passed in and then returned; the login is modified in
        ' place.
        For Each key As String In _loginAttributes.Keys
            Select Case _loginAttributes(key).AttributeTypeId
                Case _cSaleProfileAttributeType
                    ' A sale profile chosen from the list arrives as a ListItemView and its Id is
                    ' used; a free value is converted with ToString, and a missing value clears
                    ' the profile.
                    If TypeOf _loginAttributes(key).Value Is ListItemView Then
                        login.SaleProfileId = CType(_loginAttributes(key).Value, ListItemView).Id
                    Else
                        If Not _loginAttributes(key).Value Is Nothing Then
                            login.SaleProfileId = _loginAttributes(key).Value.ToString
                        Else
                            login.SaleProfileId = Nothing
                        End If
                    End If
                Case _cSaleProfilePasswordAttributeType
                    login.SaleProfilePassword = _loginAttributes(key).Value.ToString
                Case _cUserAttributeType
                    ' The entered user code is combined with the login's CompanyId to form the
                    ' user id, so CompanyId must already be set on the login for the id to name
                    ' the right company.
                    login.UserId = GGBasic.FormatId(New GBasic.GBString(login.CompanyId), New GBasic.GBString(_loginAttributes(key).Value.ToString))
                Case _cUserPasswordAttributeType
                    login.UserPassword = _loginAttributes(key).Value.ToString
            End Select
        Next
        Return login
    End Function

    ''' <summary>
    ''' Validates a user to log in a sales channel
    ''' </summary>
    ''' <param name="login">Login providing initialisation informations</param>
    Public Overrides Function ValidateLogin(ByVal login As LoginView) As LoginValidationView
        ' Each check below runs only while the result is still Accepted, so the first real failure
        ' decides the returned value; after SetLogin, an auto logon instead turns most failures
        ' back into Accepted and only keeps the message.
        If login Is Nothing Then Return New LoginValidationView(LoginValidationValueEnum.SaleProfileIsNotValid)
        Dim validationValue As LoginValidationValueEnum = LoginValidationValueEnum.Accepted
        Dim returnComment As String = String.Empty

        ' The season window applies only to BeforePermute and BeforeSale; a current date before
        ' the configured StartDate or after the EndDate rejects the login.
        Dim actual = New GBasic.GBDate(Date.Now)
        If validationValue = LoginValidationValueEnum.Accepted AndAlso
             (login.LoginMode = LoginModeEnum.BeforePermute OrElse login.LoginMode = LoginModeEnum.BeforeSale) AndAlso
             (actual.IsInfTo(GGlobal.MyGData.GDConfig.StartDate) OrElse actual.IsSupTo(GGlobal.MyGData.GDConfig.EndDate)) Then
            'Date not ok
            validationValue = LoginValidationValueEnum.DateOutOfSeason
            returnComment = FindMessage(LocalizationEnum.DateOutOfSeason)
        End If

        'Check validity of concerned data
        'Checks companyId id correct
        If validationValue = LoginValidationValueEnum.Accepted AndAlso String.IsNullOrEmpty(login.CompanyId) Then
            validationValue = LoginValidationValueEnum.CompanyIsNotValid
            returnComment = FindMessage(LocalizationEnum.CompanyIsNotValid)
        End If
        'Check if company exists
        Dim company As GCompany = Nothing
        ' Comparing with 0 here stands for the Accepted test used in the other steps.
        If validationValue = 0 Then
            company = GetGCompany(login.CompanyId)
            If company Is Nothing Then
                validationValue = LoginValidationValueEnum.CompanyIsNotValid
                returnComment = FindMessage(LocalizationEnum.CompanyIsNotValid)
            End If
        End If

        'Check Password for sale profile
        If validationValue = LoginValidationValueEnum.Accepted AndAlso
            login.LoginMode <> LoginModeEnum.AfterSale AndAlso
            login.LoginMode <> LoginModeEnum.ClosingSaleProfile Then
            ' AfterSale and ClosingSaleProfile skip the sale profile checks entirely.
            If String.IsNullOrEmpty(login.SaleProfileId) Then
                ' Example: after SetLogin, an auto logon with an empty SaleProfileId stays
                ' Accepted but carries the SaleProfileIsNotValid message, and that message is
                ' returned with the final Accepted result unless a later step replaces it.
                If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                    validationValue = LoginValidationValueEnum.Accepted
                Else
                    validationValue = LoginValidationValueEnum.SaleProfileIsNotValid
                End If
                returnComment = FindMessage(LocalizationEnum.SaleProfileIsNotValid)
            Else
                ' The looked-up profile is stored on the cash desk service immediately, even if a
                ' later check rejects the login, and it is set to Nothing when the id is unknown.
                GGCashDeskService.MyInstance.SaleProfile = GetGCashDeskModel(login.SaleProfileId)
                If GGCashDeskService.MyInstance.SaleProfile Is Nothing Then
                    If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                        validationValue = LoginValidationValueEnum.Accepted
                    Else
                        validationValue = LoginValidationValueEnum.SaleProfileIsNotValid
                    End If
                    returnComment = HelperModule.GetExceptionString
                Else
                    ' The sale profile password is validated by the profile itself; a failed check
                    ' is reported with the text from HelperModule.GetExceptionString.
                    If Not GGCashDeskService.MyInstance.SaleProfile.Validate(New GBasic.GBString(login.SaleProfilePassword)) Then
                        If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                            validationValue = LoginValidationValueEnum.Accepted
                        Else
                            validationValue = LoginValidationValueEnum.SaleProfilePasswordIsNotValid
                        End If
                        returnComment = HelperModule.GetExceptionString()
                    End If
                End If
            End If
        End If

        'Check validity of user id
        If validationValue = LoginValidationValueEnum.Accepted AndAlso String.IsNullOrEmpty(login.UserId) Then
            If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                validationValue = LoginValidationValueEnum.Accepted
            Else
                validationValue = LoginValidationValueEnum.UserIsNotValid
            End If
            returnComment = FindMessage(LocalizationEnum.UserIsNotValid)
        End If
        'User must exist
        Dim cashier As GCashier = Nothing
        ' Again, 0 stands for Accepted; the cashier fetched here is later used by the dongle
        ' check.
        If validationValue = 0 Then
            cashier = GetGCashier(login.UserId)
            If cashier Is Nothing Then
                If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                    validationValue = LoginValidationValueEnum.Accepted
                Else
                    validationValue = LoginValidationValueEnum.UserIsNotValid
                End If
                returnComment = FindMessage(LocalizationEnum.UserIsNotValid)
            End If
        End If

        'Check Password for user
        If validationValue = LoginValidationValueEnum.Accepted AndAlso
            (Not _setLoginWasCalled OrElse login.Id <> _cAutoLogonId) Then
            ' company is set here because reaching this point as Accepted means the company lookup
            ' above succeeded.
            If Not GGlobal.MyGData.Connect(company.Code, GGBasic.GetCodeFromId(login.UserId), New GBasic.GBString(login.UserPassword), True, cashier, GGCashDeskService.MyInstance.CashDesk) Then
                validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                returnComment = HelperModule.GetExceptionString
            End If
        End If

        'Check rights validity 
        If validationValue = LoginValidationValueEnum.Accepted Then
            ' The required right depends on the mode: Sale for BeforePermute, BeforeSale and
            ' ClosingSaleProfile, and Adjustment for AfterSale. A missing right is reported as
            ' UserPasswordIsNotValid, with a message that says which right is missing.
            Select Case login.LoginMode
                Case LoginModeEnum.BeforePermute, LoginModeEnum.BeforeSale
                    If Not GetRight(login, RightEnum.Sale) Then
                        If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                            validationValue = LoginValidationValueEnum.Accepted
                        Else
                            validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                        End If
                        returnComment = FindMessage(LocalizationEnum.UserIsNotAllowedToSale)
                    End If
                Case LoginModeEnum.ClosingSaleProfile
                    If Not GetRight(login, RightEnum.Sale) Then
                        If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                            validationValue = LoginValidationValueEnum.Accepted
                        Else
                            validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                        End If
                        returnComment = FindMessage(LocalizationEnum.UserIsNotAllowedToConsult)
                    End If
                Case LoginModeEnum.AfterSale
                    If Not GetRight(login, RightEnum.Adjustment) Then
                        If _setLoginWasCalled AndAlso login.Id = _cAutoLogonId Then
                            validationValue = LoginValidationValueEnum.Accepted
                        Else
                            validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                        End If
                        returnComment = FindMessage(LocalizationEnum.UserIsNotAllowedToAdjust)
                    End If
            End Select
        End If

        'Check rights validity for new cashdesk
        If validationValue = LoginValidationValueEnum.Accepted AndAlso
            (Not _setLoginWasCalled OrElse login.Id <> _cAutoLogonId) Then
            ' The NewCashDesk right is required in every mode, except for an auto logon after
            ' SetLogin.
            If Not GetRight(login, RightEnum.NewCashDesk) Then
                validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                returnComment = FindMessage(LocalizationEnum.NoNewCashDesk)
            End If
        End If

        'Before sale, check if dongle is available (if the cashier is not allowed to sale without a dongle)
        If validationValue = LoginValidationValueEnum.Accepted AndAlso company.WithDongle.Value Then
            If Not cashier.IsAdmin AndAlso Not GGlobal.MyGBasic.Dongle.CheckDongle(CShort(company.Code.Value), True) Then
                validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
                returnComment = HelperModule.GetExceptionString
            End If
        ElseIf validationValue = LoginValidationValueEnum.Accepted AndAlso Not GGCashDeskService.MyInstance.CashDesk.Sale.Value Then
            validationValue = LoginValidationValueEnum.UserPasswordIsNotValid
            returnComment = FindMessage(LocalizationEnum.ComputerIsNotAllowedToSale)
        End If

        ' Any failure returns its value and comment without changing the service state below.
        If validationValue <> LoginValidationValueEnum.Accepted Then Return New LoginValidationView(validationValue, returnComment)
        ' The login mode is recorded on the cash desk service only before SetLogin, so later
        ' validations do not change the mode of a running session.
        If Not _setLoginWasCalled Then GGCashDeskService.MyInstance.LoginMode = login.LoginMode

        ' Only a real, not automatic, BeforePermute login becomes the supervisor proposed next
        ' time and exposed through SupervisorId.
        If login.Id <> _cAutoLogonId AndAlso login.LoginMode = LoginModeEnum.BeforePermute Then _lastValidatedSupervisorId = login.UserId
        Return New LoginValidationView(LoginValidationValueEnum.Accepted, returnComment)
    End Function

    ''' <summary>
    ''' Gets a user
    ''' </summary>
    ''' <param name="login">The login providing initialisation informations</param>
    ''' <param name="userId">The user to find</param>
    Public Overrides Function GetUser(ByVal login As LoginView, ByVal userId As String) As Skidata.Services.UserView
        ' Returns Nothing for an unknown user id; the login argument is not used in the lookup.
        Dim cashier As GCashier = GetGCashier(userId)
        If cashier Is Nothing Then
            Return Nothing
        Else
            Return GetUserViewFrom(cashier)
        End If
    End Function

    ''' <summary>
    ''' Gets a saleProfile
    ''' </summary>
    ''' <param name="login">The login providing initialisation informations</param>
    ''' <param name="saleProfileId">The saleProfile to find</param>
    Public Overrides Function GetSaleProfile(ByVal login As LoginView, ByVal saleProfileId As String) As SaleProfileView
        Dim gSaleProfile As GCashDeskModel = GetGCashDeskModel(saleProfileId)
        If gSaleProfile Is Nothing Then
            Return Nothing
        Else
            ' The returned id is rebuilt from the model's company code and code, so it uses the
            ' same format that GetLoginAttributeTypes uses for list items.
            Return New SaleProfileView(GGBasic.FormatId(gSaleProfile.CompanyCode, gSaleProfile.Code), GGlobal.MyGData.GetLabel(gSaleProfile))
        End If
    End Function

    ''' <summary>
    ''' Gets a company
    ''' </summary>
    ''' <param name="login">The login providing initialisation informations</param>
    ''' <param name="companyId">The company to find</param>
    Public Overrides Function GetCompany(ByVal login As LoginView, ByVal companyId As String) As CompanyView
        Dim company As GCompany = GetGCompany(companyId)
        If company Is Nothing Then
            Return Nothing
        Else
            ' The company id in the view is the bare company code, not a formatted id.
            Return New CompanyView(company.Code.Value, GGlobal.MyGData.GetLabel(company))
        End If
    End Function

    ''' <summary>
    ''' Provokes init of the software with login domain
    ''' </summary>
    ''' <param name="login">The login providing initialisation informations</param>
    ''' <remarks>Init of common part, specific part of sales channel and of all managers</remarks>
    Public Overrides Function SetLogin(ByVal login As LoginView) As Skidata.Services.ValidationView
        Dim result As ValidationView

        ' Initialization steps run in this order and stop at the first failure, whose result is
        ' returned. Because the flag is set only after all three succeed, a failed SetLogin leaves
        ' the service in its pre-login behavior.
        result = GGCashDeskService.MyInstance.InitForCashDesk(login)
        If Not result.Value Then Return result

        result = GGCashDeskService.MyInstance.InitTskPrinting(login)
        If Not result.Value Then Return result

        result = GIssuingService.MyInstance.InitPhotoControlQueue()
        If Not result.Value Then Return result

        ' From here on, GetAutoLogon, GetLoginRight, GetLoginAttributeTypes and ValidateLogin
        ' switch to their after-SetLogin behavior.
        _setLoginWasCalled = True
        Return result
    End Function

    Public Overrides Function GetSeasonName(login As LoginView) As String
        Return GGlobal.MyGBasic.ActiveSeasonLabel
    End Function

    Public Overrides Function GetCultures(login As LoginView) As CultureView()
        ' Offers a single culture, the one for the current language, with an id built from the
        ' data company code and that language.
        Return {GetCulture(login, GGBasic.FormatId(GGlobal.MyGData.CompanyCode, New GBasic.GBString(GGlobal.MyGBasic.Language)))}
    End Function

    Public Overrides Function GetCulture(login As LoginView, cultureId As String) As CultureView
        ' Only the code part of the culture id is used to find the language; the company part is
        ' ignored and replaced by the current data company code in the returned id.
        Dim language = GGlobal.MyGData.GetLanguageFromString(GGBasic.GetCodeFromId(cultureId).Value)
        Dim gCulture = GGlobal.MyGData.GetCultureInfoFromLanguage(language)
        ' The display name is taken from the Language message domain, keyed by the language value,
        ' and the tag comes from the matching CultureInfo's IETF language tag.
        Return New CultureView(GGBasic.FormatId(GGlobal.MyGData.CompanyCode, New GBasic.GBString(GGlobal.MyGData.GetLanguageString(language))), GGlobal.MyGData.MMessage.FindMessage(LocalizationMsgDomainEnum.Language, language), gCulture.IetfLanguageTag)
    End Function
End Class
