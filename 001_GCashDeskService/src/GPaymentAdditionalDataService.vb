' Serves the additional data ("more info") attached to payment operations: it lists the attribute
' types a payment type offers, validates values, stores, updates or deletes them on the sale
' operation, and returns the stored values merged with empty templates. Types come from the
' payment type's linked more-info definitions. Values live as payment more-info rows on the
' operation, found by the numeric operation code parsed from the view's Id. Writes pass a persist
' flag derived from whether the cash desk service recorded a BeginPersistence call. Failures are
' returned as validation views carrying a localized message from domain 16 or the last exception
' string.
Imports System.IO
Imports GBasic
Imports Skidata.CashDeskServices
Imports Skidata.Services
Imports GData.GDeclaration
Imports GSale.GDeclaration

Public Class GPaymentAdditionalDataService
    Inherits PaymentAdditionalDataService

    Private Const _cLocalizationDomain As Integer = 16

    ''' <summary>
    ''' Values double as message numbers inside localization domain 16, passed through CInt by
    ''' FindMessage.
    ''' </summary>
    Private Enum LocalizationEnum
        ErrorPaymentOperation = 0
        ErrorAttribute = 1
        ErrorOperation = 2
        ErrorFindMoreInfo = 3
        ErrorUniqueControl = 4
        ErrorValidatePaymentAttribute = 5
        ErrorAttributeValueOutsideListIsACodeInList = 6
    End Enum

    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, CInt(localizationNumber))
    End Function

    Private Sub New()
    End Sub

    Private Shared _myInstance As GPaymentAdditionalDataService

    Public Shared ReadOnly Property MyInstance() As GPaymentAdditionalDataService
        Get
            If _myInstance Is Nothing Then
                _myInstance = New GPaymentAdditionalDataService()
            End If

            Return _myInstance
        End Get
    End Property

    Public Overrides Function GetPaymentAttributeTypes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView) As AttributeTypeView()
        ' The sorted list orders types by link index, then display name, then Id. A key that
        ' repeats overwrites the earlier entry instead of adding a second one.
        Dim resultAttributeTypes As SortedList(Of String, AttributeTypeView) = New SortedList(Of String, AttributeTypeView)()
        Dim GPaymentType As GData.GPaymentType = HelperModule.GetPaymentTypeFrom(paymentOperation)

        If GPaymentType Is Nothing Then
            Return Nothing
        End If

        Dim MoreInfo As GData.GMoreInfo = New GData.GMoreInfo()
        Dim IsDeclaration As Boolean = False
        ' An operation already stored in the database marks this as a declaration, in which case
        ' photo attributes are made read-only below.
        If (Not HelperModule.GetSOperationFromDatabase(login, transaction, paymentOperation) Is Nothing) Then
            IsDeclaration = True
        End If

        Dim NotHide As Boolean
        Dim index As Short
        If GPaymentType.FindFirstLinkMoreInfo(MoreInfo, NotHide, index) Then

            Do
                ' Show only if is not a System Info (Info translated)
                If Not MoreInfo.InfoSys.Value Then
                    Dim AttributeTypeView As AttributeTypeView = HelperModule.GetAttributeTypeViewFrom(login, MoreInfo, NotHide, True)
                    If (Not AttributeTypeView Is Nothing) Then
                        If IsDeclaration AndAlso MoreInfo.MIType = EMoreInfoType.Photo Then
                            AttributeTypeView.AttributeValueRestrictions = AttributeTypeView.AttributeValueRestrictions Or AttributeValueRestrictionsEnum.Readonly
                        End If
                        ' Add AttributeTypeView to the Sorted List
                        resultAttributeTypes.Item(index.ToString("00000000000") + AttributeTypeView.StringRepresentation + AttributeTypeView.Id) = AttributeTypeView
                    End If
                End If
            Loop While GPaymentType.FindNextLinkMoreInfo(MoreInfo, NotHide, index)
        End If


        ' Returns Nothing rather than an empty array when no visible type exists, and callers test
        ' for both.
        If (resultAttributeTypes.Values.Count = 0) Then
            Return Nothing
        End If

        Dim Aux As AttributeTypeView() = New AttributeTypeView(resultAttributeTypes.Values.Count - 1) {}
        resultAttributeTypes.Values.CopyTo(Aux, 0)
        Return Aux
    End Function

    Public Overrides Function GetPaymentAttributeType(login As LoginView, attributeTypeId As String) As AttributeTypeView
        ' The more-info definition is looked up by the attribute type Id alone, and an unknown Id
        ' yields Nothing.
        Dim MoreInfo As GData.GMoreInfo = HelperModule.GetGMoreInfo(attributeTypeId)
        If MoreInfo Is Nothing Then
            Return Nothing
        End If

        Return HelperModule.GetAttributeTypeViewFrom(login, MoreInfo, False, True)
    End Function

    Public Overrides Function ValidatePaymentAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView, ByVal attribute As AttributeView) As ValidationView
        If paymentOperation Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentOperation))
        End If

        If attribute Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        End If

        Dim MySOperation As GSale.GSOperation = HelperModule.GetGSOperationFrom(login, transaction, paymentOperation)
        If MySOperation Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorOperation))
        End If

        Dim MoreInfo As GData.GMoreInfo = HelperModule.GetGMoreInfo(attribute.AttributeTypeId)
        If MoreInfo Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorFindMoreInfo))
        End If

        ' For list types, a string value that exactly matches a code in the info list is rejected
        ' as a value outside the list, even before the general value validation runs.
        If MoreInfo.MIType = EMoreInfoType.List Then
            'SDServices-74 Additional Data Attribute value Outside list is list code
            Dim ItemList As New GData.GInfoListItem
            If TypeOf attribute.Value Is String AndAlso GGlobal.MyGData.FindInfoListItem(MoreInfo.InfoList_CompanyCode, MoreInfo.InfoListCode, New GBasic.GBString(CStr(attribute.Value)), ItemList) Then
                Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttributeValueOutsideListIsACodeInList))
            End If
        End If

        If (Not attribute.Value Is Nothing) Then
            ' A Nothing result from the value validator is treated as a pass, and so is a Nothing
            ' attribute value, which skips this check entirely.
            Dim MyVV As ValidationView = HelperModule.ValidateAttributeValue(MoreInfo, attribute.Value)
            If Not MyVV Is Nothing AndAlso Not MyVV.Value Then
                Return MyVV
            End If
        End If

        ' Types with a process type other than None must be unique: the formatted value is checked
        ' for use through DoIsInUseChecking. If the check itself fails, the last exception string
        ' is returned instead of a uniqueness message.
        If (MoreInfo.ProcessType <> EMoreInfoProcess.None) Then
            Dim MIValue As String = HelperModule.FormatMoreInfoValueToString(MoreInfo, attribute.Value)
            Dim AlreadyInUse As Boolean = False
            If GGlobal.MyGSale.DoIsInUseChecking(MySOperation, MoreInfo, 1, New GBasic.GBString(MIValue), AlreadyInUse) Then
                If (AlreadyInUse) Then
                    Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorUniqueControl))
                Else
                    Return New ValidationView(True)
                End If
            Else
                Return New ValidationView(False, HelperModule.GetExceptionString())
            End If
        End If

        Return New ValidationView(True)
    End Function

    Public Overrides Function AddPaymentAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView, ByVal attribute As AttributeView) As ValidationView
        If paymentOperation Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentOperation))
        End If

        If attribute Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        End If

        Dim SOperationCode As Double
        ' The payment operation Id must parse as a Double, the key type FindSOperation uses; an Id
        ' that does not parse is reported like a missing operation.
        If Not Double.TryParse(paymentOperation.Id, SOperationCode) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentOperation))
        End If

        Dim MySOperation As GSale.GSOperation = New GSale.GSOperation()

        If Not (GGlobal.MyGSale.FindSOperation(SOperationCode, MySOperation)) Then
            Return New ValidationView(False, HelperModule.GetExceptionString())
        End If

        Dim MoreInfo As GData.GMoreInfo = HelperModule.GetGMoreInfo(attribute.AttributeTypeId)
        If MoreInfo Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorFindMoreInfo))
        End If

        Dim MySPaymentMoreInfo As GSale.GSPaymentMoreInfo = New GSale.GSPaymentMoreInfo()
        ' An existing row is matched by the code part of the attribute type Id only, and the
        ' company code plays no part in that lookup.
        If MySOperation.FindSPaymentMoreInfo(GBasic.GGBasic.GetCodeFromId(attribute.AttributeTypeId), MySPaymentMoreInfo) Then
            MySPaymentMoreInfo.Info.Value = HelperModule.FormatMoreInfoValueToString(MoreInfo, attribute.Value)
            ' Clearing a value deletes the stored row instead of keeping an empty one.
            If (MySPaymentMoreInfo.Info.Value = String.Empty) Then
                ' Each write passes True only when the cash desk service has not recorded a
                ' BeginPersistence call.
                If Not MySOperation.DeleteSPaymentMoreInfo(MySPaymentMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
                    Return New ValidationView(False, HelperModule.GetExceptionString())
                End If
            Else
                If Not MySOperation.UpdateSPaymentMoreInfo(MySPaymentMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled) Then
                    Return New ValidationView(False, HelperModule.GetExceptionString())
                End If
            End If
        Else
            ' A new row takes its company code and code from the attribute type Id, the same pair
            ' FormatId rebuilds in GetPaymentAttributes.
            MySPaymentMoreInfo.CompanyCode = GBasic.GGBasic.GetCompanyCodeFromId(attribute.AttributeTypeId)
            MySPaymentMoreInfo.Code = GBasic.GGBasic.GetCodeFromId(attribute.AttributeTypeId)
            MySPaymentMoreInfo.Info.Value = HelperModule.FormatMoreInfoValueToString(MoreInfo, attribute.Value)
            If MoreInfo.MIType = EMoreInfoType.Photo Then
                Dim filePath As String = String.Concat(GGlobal.GetPathTempPhoto, "\", MySPaymentMoreInfo.Info.Value)
                ' A photo value is treated as a file name in the temporary photo folder. The photo
                ' is saved only if that file exists and the name has no invalid file name
                ' characters, so a value containing path separators is not saved this way.
                If File.Exists(filePath) AndAlso MySPaymentMoreInfo.Info.Value.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 Then
                    GGlobal.SavePhotoShared(filePath, MySPaymentMoreInfo.Info.Value)
                End If
            End If
            ' An empty value on a new row stores nothing and still reports success.
            If (MySPaymentMoreInfo.Info.Value <> String.Empty) Then
                ' In a new row, the old value is irrelevant
                If (Not MySOperation.AddNewSPaymentMoreInfo(MySPaymentMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)) Then
                    Return New ValidationView(False, HelperModule.GetExceptionString())
                End If
            End If
        End If

        Return New ValidationView(True)
    End Function

    Public Overrides Function RemovePaymentAttribute(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView, ByVal attribute As AttributeView) As ValidationView
        If paymentOperation Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentOperation))
        End If

        If attribute Is Nothing Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorAttribute))
        End If

        Dim SOperationCode As Double
        If Not Double.TryParse(paymentOperation.Id, SOperationCode) Then
            Return New ValidationView(False, FindMessage(LocalizationEnum.ErrorPaymentOperation))
        End If

        Dim MySOperation As GSale.GSOperation = New GSale.GSOperation()

        If Not (GGlobal.MyGSale.FindSOperation(SOperationCode, MySOperation)) Then
            Return New ValidationView(False, HelperModule.GetExceptionString())
        End If

        Dim MySPaymentMoreInfo As GSale.GSPaymentMoreInfo = New GSale.GSPaymentMoreInfo()

        ' A missing row counts as success, so removing an attribute twice does not fail.
        If Not (MySOperation.FindSPaymentMoreInfo(GBasic.GGBasic.GetCodeFromId(attribute.AttributeTypeId), MySPaymentMoreInfo)) Then
            Return New ValidationView(True)
        End If

        If Not (MySOperation.DeleteSPaymentMoreInfo(MySPaymentMoreInfo, Not GGCashDeskService.MyInstance.BeginPersistenceWasCalled)) Then
            Return New ValidationView(False, HelperModule.GetExceptionString())
        End If

        Return New ValidationView(True)
    End Function

    Public Overrides Function GetPaymentAttributes(ByVal login As LoginView, ByVal shift As ShiftView, ByVal transaction As TransactionView, ByVal paymentOperation As PaymentOperationView) As AttributeView()
        If paymentOperation Is Nothing Then
            Return Nothing
        End If

        Dim SOperationCode As Double
        ' Every failure in this method returns Nothing instead of a validation message, since the
        ' return type is an attribute array.
        If Not Double.TryParse(paymentOperation.Id, SOperationCode) Then
            Return Nothing
        End If

        Dim MySOperation As GSale.GSOperation = New GSale.GSOperation()

        If Not (GGlobal.MyGSale.FindSOperation(SOperationCode, MySOperation)) Then
            Return Nothing
        End If

        Dim Res As List(Of AttributeView) = New List(Of AttributeView)()
        Dim ResDictionary As Dictionary(Of String, AttributeView) = New Dictionary(Of String, AttributeView)()

        Dim Values As List(Of GSale.GSPaymentMoreInfo) = New List(Of GSale.GSPaymentMoreInfo)()
        Dim MIType As GBasic.GBString = Nothing

        ' Loads every more-info row of the operation; the MIType argument is passed as Nothing.
        MySOperation.FindAllSPaymentMoreInfos(Values, MIType)

        For Each paymentMoreInfo As GSale.GSPaymentMoreInfo In Values
            Dim MoreInfo As GData.GMoreInfo = HelperModule.GetGMoreInfo(GBasic.GGBasic.FormatId(paymentMoreInfo.CompanyCode, paymentMoreInfo.Code))
            ' Skips rows whose definition cannot be found and rows of Signature type. Each row
            ' that remains becomes its own view with a fresh GUID, so repeated values of one type
            ' all appear.
            If (MoreInfo IsNot Nothing AndAlso MoreInfo.MIType <> EMoreInfoType.Signature) Then
                Dim AttributeValue As Object = HelperModule.FormatMoreInfoValueToObject(MoreInfo, paymentMoreInfo.Info.Value)
                ' Add attributes from operation
                Dim MyAttributeView = New AttributeView(Guid.NewGuid().ToString(), paymentMoreInfo.Code.Value, GBasic.GGBasic.FormatId(paymentMoreInfo.CompanyCode, paymentMoreInfo.Code), AttributeValue, AttributeViewSource.DeclarationValue)
                ' Add an attribute view for each info in operation
                Res.Add(MyAttributeView)
                ' Only the first stored view per type Id is kept in the dictionary, which just
                ' records which types already have a value.
                If (Not ResDictionary.ContainsKey(MyAttributeView.AttributeTypeId)) Then
                    ResDictionary.Add(MyAttributeView.AttributeTypeId, MyAttributeView)
                End If
            End If
        Next

        ' Every offered type without a stored value gets a template view. String types, and list
        ' types that accept values outside the list, start with an empty string, while all other
        ' types start with Nothing.
        Dim AttributeTypes = GetPaymentAttributeTypes(login, shift, transaction, paymentOperation)
        If (AttributeTypes IsNot Nothing AndAlso AttributeTypes.Length > 0) Then
            For Each attributeType In AttributeTypes
                If (Not ResDictionary.ContainsKey(attributeType.Id)) Then
                    Dim MyAttributeView = New AttributeView(Guid.NewGuid().ToString(), attributeType.StringRepresentation, attributeType.Id, Nothing, AttributeViewSource.TemplateValue)
                    If (TypeOf attributeType Is StringAttributeTypeView) Then
                        MyAttributeView.Value = String.Empty
                    ElseIf (TypeOf attributeType Is ListAttributeTypeView) AndAlso (DirectCast(attributeType, ListAttributeTypeView)).ValueOutsideListAuthorized Then
                        MyAttributeView.Value = String.Empty
                    End If
                    Res.Add(MyAttributeView)
                End If
            Next
        End If

        Return Res.ToArray()
    End Function

End Class
