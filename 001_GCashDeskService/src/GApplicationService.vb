Imports GBasic
Imports Skidata.Services

''' <summary>
''' Provides Application information
''' </summary>
''' <remarks>Should be accessed as singleton (Use MyInstance property)</remarks>
Public Class GApplicationService
  Inherits ApplicationService

  Private Enum LocalizationEnum
    Version = 0

  End Enum

  ''' <summary>
  ''' Message domain passed to MyGMessage by FindMessage. Together with a LocalizationEnum value, it
  ''' picks one localized text.
  ''' </summary>
  Private Const _cLocalizationDomain As Integer = 36

  Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
    Return MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
  End Function

#Region "Singleton"

  ''' <summary>
  ''' A private constructor makes MyInstance the only way to get an object.
  ''' </summary>
  Private Sub New()
  End Sub

  Private Shared _myInstance As GApplicationService
  Public Shared ReadOnly Property MyInstance As GApplicationService
    Get
      ' The instance is created on the first read, and every later read returns that same object.
      If _myInstance Is Nothing Then _myInstance = New GApplicationService
      Return _myInstance
    End Get
  End Property

#End Region
#Region "Ancien Driver"

  Public Overrides Function GetApplicationName() As String
    ' Avant mettre a jour le nom du stand avec la license en clair
    If MyGPLApplication.IsInitOk OrElse (Not MyGPLApplication.IsInitOk AndAlso MyGPLApplication.Init()) Then
      Return MyGPLApplication.GetApplicationName(GPLApplication.ApplicationEnum.CSharpLibraryTest)
    End If
    ' Reached only when initialization failed, so callers get an empty name instead of an
    ' exception.
    Return String.Empty
  End Function

  Public Overrides Function GetApplicationTitle() As String
    ' Avant mettre a jour le titre du stand avec la license en clair
    If MyGPLApplication.IsInitOk OrElse (Not MyGPLApplication.IsInitOk AndAlso MyGPLApplication.Init()) Then
      Return MyGPLApplication.GetApplicationTitle(GPLApplication.ApplicationEnum.CSharpLibraryTest)
    End If
    Return String.Empty
  End Function

  Public Overrides Function GetApplicationIcon() As System.Drawing.Icon
    Return MyGPLApplication.GetApplicationIcon(GPLApplication.ApplicationEnum.CSharpLibraryTest)
  End Function

  Public Overrides Function GetApplicationLogoSmall() As System.Drawing.Image
    Return MyGPLApplication.GetApplicationLogoSmall(GPLApplication.ApplicationEnum.CSharpLibraryTest)
  End Function

  Public Overrides Function GetApplicationLogoBig() As System.Drawing.Image
    Return MyGPLApplication.GetApplicationLogoBig(GPLApplication.ApplicationEnum.CSharpLibraryTest)
  End Function

  Public Overrides Function GetApplicationCopyright() As String
    Return "Copyright © Example Systems 2009"
  End Function

  Public Overrides Function GetApplicationVersion() As String
    Return FindMessage(LocalizationEnum.Version).Replace("XX.XX.XX.XX", GBasicCS.GG7.GetAppInstallVersion())
  End Function

  Public Overrides Function GetCopyrightText() As String
    Return MyGPLApplication.GetProtectionLaw()
  End Function

  Public Overrides Function GetApplicationRight(ByVal [function] As ApplicationFunctionEnum) As ValidationView

    ' The Configurator is always granted and Administration always refused. Every other function
    ' keeps the base class decision.
    Select Case [function]

      Case ApplicationFunctionEnum.Configurator
        Return New ValidationView(True)

      Case ApplicationFunctionEnum.Administration
        Return New ValidationView(False)

      Case Else
        Return MyBase.GetApplicationRight([function])
    End Select

  End Function

#End Region

End Class
