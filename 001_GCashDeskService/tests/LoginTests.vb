Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports Xunit

Public Class LoginTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so CashDesk.Start runs before every
    ''' test here, not once for the class.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    <Fact>
    Public Sub TheAdminLogsInWithTheSaleProfileOfTheDesksLockKey()
        ' The attribute types are asked for as before a sale, for company "1"; the first type must
        ' be a list, and its entries are the sale profiles offered at login.
        Dim types = Logins.GetLoginAttributeTypes(New LoginView With {.LoginMode = LoginModeEnum.BeforeSale, .CompanyId = "1"})
        Dim profiles = DirectCast(types(0), ListAttributeTypeView).List
        ' Ids combine company and code, as in "1;WINTER"; Assert.Single fails unless exactly one
        ' profile is offered.
        Assert.Equal("1;WINTER", Assert.Single(profiles).Id)
        Assert.Equal("Winter sale", profiles(0).StringRepresentation)

        Dim login = SignIn("ADMIN", "admin")

        ' The user id is checked in the same company;code form, "1;ADMIN", though the user was
        ' given as ADMIN.
        Assert.Equal("1;ADMIN", login.UserId)
        Assert.Equal(LoginValidationValueEnum.Accepted, Logins.ValidateLogin(login).ValidationValue)
    End Sub

    <Theory>
    <InlineData("ADMIN", "wrong", "Wrong password")>
    <InlineData("BOB", "bob", "This cashier is not allowed to sell.")>
    <InlineData("ANNA", "anna", "Dongle not found")>
    Public Sub ALoginIsRefusedForAWrongPasswordAMissingSaleRightOrTheMissingDongle(ByVal user As String, ByVal password As String, ByVal reason As String)
        Dim validation = Logins.ValidateLogin(SignIn(user, password))

        Assert.Equal(LoginValidationValueEnum.UserPasswordIsNotValid, validation.ValidationValue)
        Assert.StartsWith(reason, validation.Message)
    End Sub

    <Fact>
    Public Sub ALoginOutOfTheSeasonIsRefused()
        ' The end date is saved first and put back in Finally, even when an assertion fails, so
        ' the tests after this one find the season unchanged.
        Dim season = New GData.GDGlobal().GD.GDConfig
        Dim seasonEnd = season.EndDate.Value
        ' With yesterday as the last day of the season, today lies after it.
        season.EndDate.Value = Date.Today.AddDays(-1)
        Try
            Dim validation = Logins.ValidateLogin(SignIn("ADMIN", "admin"))

            Assert.Equal(LoginValidationValueEnum.DateOutOfSeason, validation.ValidationValue)
            Assert.Equal("Today is outside the season.", validation.Message)
        Finally
            season.EndDate.Value = seasonEnd
        End Try
    End Sub

    <Fact>
    Public Sub TheAutoLogonKeepsTheLoginEncrypted()
        Assert.True(Logins.SetAutoLogon(SignIn("ANNA", "anna")).Value)

        Dim autoLogon = Logins.GetAutoLogon()

        Assert.Equal("1;ANNA", autoLogon.UserId)
        Assert.Equal("anna", autoLogon.UserPassword)
        Assert.Equal("1;WINTER", autoLogon.SaleProfileId)
        ' GetAutoLogon must return the plain password, yet the autologon.ini written under Folder
        ' must not contain it, so the stored login is not the plain text.
        Assert.DoesNotContain("anna", IO.File.ReadAllText(IO.Path.Combine(Folder, "run", "local", "LocalIni", "S2026", "GUISale", "1", "autologon.ini")))
    End Sub

    <Fact>
    Public Sub TheLoginScreenFindsCompanyUserProfileSeasonAndCulture()
        ' Nothing is passed as the login: these lookups are made before anyone has signed in.
        Assert.Equal("Valley Lifts", Assert.Single(Logins.GetCompanies(Nothing)).StringRepresentation)
        Assert.Equal("Valley Lifts", Logins.GetCompany(Nothing, "1").StringRepresentation)
        Assert.Equal("Anna Berg", Logins.GetUser(Nothing, "1;ANNA").StringRepresentation)
        Assert.Equal("Winter sale", Logins.GetSaleProfile(Nothing, "1;WINTER").StringRepresentation)
        Assert.Equal("Season 2026/27", Logins.GetSeasonName(Nothing))
        Dim culture = Assert.Single(Logins.GetCultures(Nothing))
        Assert.Equal("English", culture.StringRepresentation)
        ' The culture is fetched again by the id taken from the list, so the list and the single
        ' lookup must agree.
        Assert.Equal("en-GB", Logins.GetCulture(Nothing, culture.Id).IetfLanguageTag)
    End Sub

    <Fact>
    Public Sub SaleProfilesAreListedForCashiersAndSupervisorsAreListedForTheAdmin()
        ' Rights are granted per function and user: the cashier may list sale profiles but not
        ' supervisors, while the admin may list supervisors.
        Assert.True(Logins.GetLoginRight(SignIn("ANNA", "anna"), LoginFunctionEnum.GetSaleProfiles).Value)
        Assert.False(Logins.GetLoginRight(SignIn("ANNA", "anna"), LoginFunctionEnum.GetSupervisors).Value)
        Assert.True(Logins.GetLoginRight(SignIn("ADMIN", "admin"), LoginFunctionEnum.GetSupervisors).Value)
    End Sub

End Class
