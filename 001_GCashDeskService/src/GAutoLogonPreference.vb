' Saves and reads the auto-logon setting for the current season and company in an ini file under
' the local path. Callers fill the public fields and call Save. Save maps Mode to the encryptor's
' login mode, attaches the company and the sale profile and cashier looked up by Id with their
' passwords, and writes the result of GetEncryptedString under section Start, key AutoLogon.
' LoadEncryptedString reads that same section and key back, so the two must stay in step.
Imports Skidata.CashDeskServices

Public Class GAutoLogonPreference

    Private Shared ReadOnly Property AutologonPath() As String
        Get
            ' The path depends on the active season and company code, so a file saved under one
            ' season is not found under another.
            Return System.IO.Path.Combine(GGlobal.MyGBasic.GLocalPath, "LocalIni", GGlobal.MyGBasic.ActiveSeasonCode, "GUISale", GGlobal.MyGData.CompanyCode.Value, "autologon.ini")
        End Get
    End Property

    Public Sub Save()
        Dim fname As String = AutologonPath

        Dim dirname As String = System.IO.Path.GetDirectoryName(fname)
        If Not System.IO.Directory.Exists(dirname) Then
            System.IO.Directory.CreateDirectory(dirname)
        End If

        Dim config As New GBasic.GConfig
        config.bUseOpenFile = True
        config.Init(fname)

        Dim autologon As New GSale.GAutoLogonEncryptor

        ' A Mode outside these three cases leaves LoginMode as the encryptor initialised it.
        Select Case Mode
            Case PreferenceAutologonModeEnum.None
                autologon.LoginMode = GSale.GDeclaration.AutoLogonModeEnum.Unused
            Case PreferenceAutologonModeEnum.CashDeskOnly
                autologon.LoginMode = GSale.GDeclaration.AutoLogonModeEnum.ProfileOnly
            Case PreferenceAutologonModeEnum.Both
                autologon.LoginMode = GSale.GDeclaration.AutoLogonModeEnum.ProfileAndUser
        End Select

        Dim company As New GData.GCompany
        ' The company is attached only when FindCompany succeeds.
        If GGlobal.MyGData.FindCompany(GGlobal.MyGData.CompanyCode, company) Then
            autologon.Company = company
        End If

        autologon.SaleProfile = GData.GDataProxy.GetCashDeskModel(SaleProfileId)
        autologon.SaleProfilePassword = SaleProfilePassword

        autologon.Cashier = GData.GDataProxy.GetCashier(UserId)
        autologon.CashierPassword = UserPassword

        config.WriteString("Start", "AutoLogon", autologon.GetEncryptedString())
    End Sub

    Public Shared Function LoadEncryptedString() As String
        Dim path As String = AutologonPath
        If Not System.IO.File.Exists(path) Then
            Return Nothing
        End If

        Dim config As New GBasic.GConfig() With {
                .bUseOpenFile = True
            }
        config.Init(path)

        Dim value As String = String.Empty
        Dim success As Boolean = config.ReadExtendedString("Start", "AutoLogon", String.Empty, value, False)

        ' A failed read returns Nothing, the same as a missing file.
        Return If(success, value, Nothing)
    End Function


    Public Mode As PreferenceAutologonModeEnum = PreferenceAutologonModeEnum.None
    Public SaleProfileId As String = String.Empty
    Public SaleProfilePassword As String = String.Empty
    Public UserId As String = String.Empty
    Public UserPassword As String = String.Empty


End Class
