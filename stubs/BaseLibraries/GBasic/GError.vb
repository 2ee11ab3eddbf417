' Stand-in for the maker's GBasic library: GError, the last error a library met. Every stand-in
' that fails sets it (GGBasic.Error) before it answers False or Nothing.
Namespace GBasic

    Public Class GErrorMessage
        Public Message As String = ""
        Public Domain As Integer
        Public Code As Integer
    End Class

    Public Class GError
        Public message As New GErrorMessage
        Public Info As String = ""
        Public [Class] As String = ""
        Public Method As String = ""
        Public System As String = ""
        Public Level As GDeclaration.EErrorLevel

        Public Sub InitWithString(ByVal text As String, ByVal level As GDeclaration.EErrorLevel, ByVal className As String, ByVal methodName As String, ByVal info As String, Optional ByVal systemText As String = "", Optional ByVal code As Integer = 0, Optional ByVal domain As String = "")
            message = New GErrorMessage With {.Message = If(text, ""), .Code = code}
            Dim domainNumber As Integer
            If Integer.TryParse(domain, domainNumber) Then message.Domain = domainNumber
            Me.Level = level
            Me.Class = If(className, "")
            Me.Method = If(methodName, "")
            Me.Info = If(info, "")
            Me.System = If(systemText, "")
        End Sub

        ''' <summary>
        ''' Records an exception as the last error.
        ''' </summary>
        Public Sub InitWithException(ByVal ex As Exception, ByVal className As String, ByVal methodName As String, Optional ByVal info As String = "")
            InitWithString(ex.Message, GDeclaration.EErrorLevel.error, className, methodName, info, ex.GetType().FullName)
        End Sub

        Public Sub Clear()
            InitWithString("", GDeclaration.EErrorLevel.none, "", "", "")
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0} ({1}.{2}) {3}", message.Message, [Class], Method, Info).Trim()
        End Function
    End Class

End Namespace

Namespace GBasic.GDeclaration

    Public Enum EErrorLevel
        none = 0
        [error] = 1
        interm_error = 2
        warning = 3
    End Enum

End Namespace
