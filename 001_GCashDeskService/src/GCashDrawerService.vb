Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports GApplication
Imports GBasic.GeneralModule
Imports GData
Imports GDevice
Imports GGCardSystem.GCardSystemModule

''' <summary>
''' Cash drawer service of the cash desk. Rights come from the cashier found by the login's user id,
''' and opening depends only on the configured drawer.
''' </summary>
Public Class GCashDrawerService
    Inherits CashDrawerService

#Region "Localization"
    ''' <summary>
    ''' Messages are looked up by this domain plus the enum value, so changing either number changes
    ''' the text shown.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 32 'CashDeskServices CashDrawerService

    Private Enum LocalizationEnum As Integer
        Error_NoConfiguratedCashDrawer = 0
        Error_OpenFailed = 1
    End Enum

    Private Shared Function FindMessage(localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function
#End Region 'Localization

#Region "Singleton"
    ''' <summary>
    ''' The constructor is private, so the only instance is the one created by MyInstance.
    ''' </summary>
    Private Sub New()
        'Singleton
    End Sub

    Public Shared ReadOnly Property MyInstance() As GCashDrawerService
        Get
            ' The instance is created on first access and reused after that.
            If _myInstance Is Nothing Then
                _myInstance = New GCashDrawerService
            End If
            Return _myInstance
        End Get
    End Property
    Private Shared _myInstance As GCashDrawerService
#End Region 'Singleton

#Region " Rights "
    ''' <summary>
    ''' Returns False for a missing login, for an unknown cashier, and for every function except
    ''' OpenCashDrawer. That function maps to the SSManualCashDrawer cashier right.
    ''' </summary>
    Private Shared Function GetRight(login As LoginView,
                              f As CashDrawerFunctionEnum) As Boolean
        Dim cashier As GCashier
        If login Is Nothing Then
            Return False
        Else
            cashier = GetGCashier(login.UserId)
            If cashier Is Nothing Then
                Return False
            Else
                Select Case f
                    Case CashDrawerFunctionEnum.OpenCashDrawer
                        Return cashier.Allow(SSManualCashDrawer)
                    Case Else
                        Return False
                End Select
            End If
        End If
    End Function
#End Region 'Rights

#Region " CashDrawerService "
    ''' <summary>
    ''' Gets a value whether or not a specified <seealso cref="LoginView">Login</seealso> 
    ''' or/and <seealso cref="TransactionView">Transaction</seealso>
    ''' is allowed to perform a given <seealso cref="CashDrawerFunctionEnum">Function</seealso>. 
    ''' </summary>
    ''' <param name="login">
    '''  The <seealso cref="LoginView">Login</seealso> which is in user for executing the function.
    ''' </param>
    ''' <param name="shift">
    '''  The <seealso cref="ShiftView">Shift</seealso> which is in user for executing the function.
    ''' </param>
    ''' <param name="transaction">
    '''  The <seealso cref="TransactionView">Transaction</seealso> which is in user for executing the function.
    ''' </param>
    ''' <param name="function">
    '''  The <seealso cref="CashDrawerFunctionEnum">Function</seealso> which has to be checked.
    ''' </param>
    ''' <returns>
    '''  A <seealso cref="ValidationView">ValidationView</seealso> which indicates whether or not the permission is granted.
    ''' </returns>
    Public Overrides Function GetCashDrawerRight(login As LoginView,
                                                 shift As ShiftView,
                                                 transaction As TransactionView,
                                                 [function] As CashDrawerFunctionEnum) As ValidationView
        ' The right is checked before the drawer configuration. A cashier without the right
        ' therefore gets the generic text, even when no drawer is configured.
        Dim result As Boolean = GetRight(login, [function])
        If result Then
            If [function] = CashDrawerFunctionEnum.OpenCashDrawer AndAlso Not GCashDrawer.CashDrawer.UseCashDrawer Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.Error_NoConfiguratedCashDrawer))
            Else
                Return New ValidationView(True)
            End If
        Else
            ' This failure text comes from HelperModule.GetExceptionString, not from this
            ' localization domain.
            Return New ValidationView(False, HelperModule.GetExceptionString())
        End If
    End Function

    ''' <summary>
    '''  Opens the cash drawer if a cash drawer is configured.
    ''' </summary>
    ''' <param name="login">
    '''  The <seealso cref="LoginView">Login</seealso> which is in user for executing the function.
    ''' </param>
    ''' <param name="shift">
    '''  The <seealso cref="ShiftView">Shift</seealso> which is in user for executing the function.
    ''' </param>
    ''' <param name="transaction">
    '''  The <seealso cref="TransactionView">Transaction</seealso> which is in user for executing the function.
    ''' </param>
    ''' <returns>
    '''  A <seealso cref="ValidationView">ValidationView</seealso> which indicates whether or not the function was executed successfully.
    ''' </returns>
    Public Overrides Function OpenCashDrawer(login As LoginView,
                                             shift As ShiftView,
                                             transaction As TransactionView) As ValidationView
        ' No right check is made here. The result depends only on the drawer's own open call.
        If Not (GCashDrawer.CashDrawer.OpenCashDrawer) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.Error_OpenFailed))
        Else
            Return New ValidationView(True)
        End If

    End Function
#End Region 'CashDrawerService

End Class
