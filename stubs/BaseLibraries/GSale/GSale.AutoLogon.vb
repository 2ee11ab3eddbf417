' Stand-in for the maker's GSale library: the auto-logon string that starts a cash desk on a
' login (and, for a cashier, on a shift). Its format is the library's own: nine fields (mode,
' company, sale profile company and code, its password, cashier company and code, password,
' shift file), each in Base64 of UTF-8, joined by "|". It is an encoding, not a protection.
Imports System.Text
Imports GSale.GDeclaration

Namespace GSale

    Public Class GAutoLogonEncryptor
        Public LoginMode As AutoLogonModeEnum
        Public Company As GData.GCompany
        Public SaleProfile As GData.GCashDeskModel
        Public SaleProfilePassword As String = ""
        Public Cashier As GData.GCashier
        Public CashierPassword As String = ""

        Private Shared Function Part(ByVal record As Object, ByVal name As String) As String
            If record Is Nothing Then Return ""
            Return CStr(CallByName(CallByName(record, name, CallType.Get), "Value", CallType.Get))
        End Function

        Public Function GetEncryptedString() As String
            Dim fields = {CInt(LoginMode).ToString(), Part(Company, "Code"), Part(SaleProfile, "CompanyCode"), Part(SaleProfile, "Code"), SaleProfilePassword,
                          Part(Cashier, "CompanyCode"), Part(Cashier, "Code"), CashierPassword, ""}
            For i = 0 To fields.Length - 1
                fields(i) = Convert.ToBase64String(Encoding.UTF8.GetBytes(If(fields(i), "")))
            Next
            Return String.Join("|", fields)
        End Function
    End Class

    ''' <summary>
    ''' Reads an auto-logon string; the records it names hold their codes only (Nothing when the
    ''' string names none).
    ''' </summary>
    Public Class GAutoLogonDecryptor
        Public ReadOnly LoginMode As AutoLogonModeEnum
        Public ReadOnly Company As GData.GCompany
        Public ReadOnly SaleProfile As GData.GCashDeskModel
        Public ReadOnly SaleProfilePassword As String = ""
        Public ReadOnly Cashier As GData.GCashier
        Public ReadOnly CashierPassword As String = ""
        Public ReadOnly ShiftPath As String = ""

        Public Sub New(ByVal encryptedString As String)
            Dim fields(8) As String
            Dim parts = If(encryptedString, "").Split("|"c)
            For i = 0 To fields.Length - 1
                fields(i) = ""
                Try
                    If i < parts.Length Then fields(i) = Encoding.UTF8.GetString(Convert.FromBase64String(parts(i)))
                Catch ex As FormatException
                End Try
            Next
            Dim mode As Integer
            If Integer.TryParse(fields(0), mode) Then LoginMode = CType(mode, AutoLogonModeEnum)
            Company = Record(Of GData.GCompany)("", fields(1))
            SaleProfile = Record(Of GData.GCashDeskModel)(fields(2), fields(3))
            SaleProfilePassword = fields(4)
            Cashier = Record(Of GData.GCashier)(fields(5), fields(6))
            CashierPassword = fields(7)
            ShiftPath = fields(8)
        End Sub

        Private Shared Function Record(Of T As New)(ByVal companyCode As String, ByVal code As String) As T
            If code = "" Then Return Nothing
            Dim result As New T
            CallByName(CallByName(result, "Code", CallType.Get), "Value", CallType.Let, code)
            If companyCode <> "" Then CallByName(CallByName(result, "CompanyCode", CallType.Get), "Value", CallType.Let, companyCode)
            Return result
        End Function
    End Class

End Namespace
