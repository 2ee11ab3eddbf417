' Resolves action pads and their button actions for the cash desk from local G data, as one shared
' instance of the ActionPadService base. GetMainActionPad first tries the pad id stored in the
' user's preference for four roles. For any other role, or when that lookup fails, it maps the
' role to a fixed pad code under the data's own company code and loads that pad through
' GetActionPad. GetActionInfos turns a button's user tag table into action infos, expanding ticket
' groups and customer types into concrete reference ids and ordering the results by priority and
' label.
Imports GBasic
Imports GInventoryService
Imports Skidata.CashDeskServices
Imports Skidata.Services

Public Class GActionPadService
      Inherits ActionPadService

#Region "Constants & Variables"
      Private Const _cReferenceIdsTag As String = "ReferenceIds"
      Private Const _cAllReferenceIdsTag As String = "AllReferenceIds"
      Private Const _cListReferenceIdsTag As String = "ListReferenceIds"
      Private Const _cIdSeparator As String = ";"
#End Region

#Region "Constructors & Singleton"

      ''' <summary>
      ''' Private so that instances come only from MyInstance.
      ''' </summary>
      Private Sub New()
          MyBase.New
      End Sub

      Private Shared _myInstance As GActionPadService

      ''' <summary>
      ''' Creates the instance on first read and returns that same object on every later read.
      ''' </summary>
      Public Shared ReadOnly Property MyInstance() As GActionPadService
          Get
              If _myInstance Is Nothing Then
                  _myInstance = New GActionPadService
              End If
              Return _myInstance
          End Get
      End Property

#End Region

#Region "Overrides - Public"

      ''' <summary>
      ''' Resolves the main pad in two stages. The preference lookup below applies only to the four
      ''' listed roles. Every other role, and any failure in that stage, goes on to the fixed-code
      ''' fallback.
      ''' </summary>
      Public Overrides Function GetMainActionPad(ByVal login As Skidata.Services.LoginView, ByVal role As ActionPadRoleEnum) As ActionPadView
          'Only those four actionPad roles are supported!
          If role = ActionPadRoleEnum.CashDeskPad OrElse role = ActionPadRoleEnum.ShiftHistoryPad OrElse role = ActionPadRoleEnum.PaymentPad OrElse role = ActionPadRoleEnum.FavoritePad Then
              Dim myGActionPad As New GData.GActionPad
              Dim myPreference As Skidata.ConfiguratorServices.PreferenceView = Nothing
              ' Without a login no preference is read, so control goes straight to the fallback.
              ' The preference is requested with a cash desk login view built from the caller's
              ' company, culture and user, plus GGCashDeskService's current login mode and
              ' formatted sale profile id.
              If Not login Is Nothing Then
                  myPreference = GetCurrentPreference(New Skidata.CashDeskServices.LoginView With {.LoginMode = GGCashDeskService.MyInstance.LoginMode, .CompanyId = login.CompanyId, .CultureId = login.CultureId, .SaleProfileId = GGCashDeskService.MyInstance.SaleProfile.CompanyCode.FormatId(GGCashDeskService.MyInstance.SaleProfile.Code), .UserId = login.UserId})
              End If
              Dim myCompanyCode As String = Nothing
              Dim myCode As String = Nothing
              If Not myPreference Is Nothing Then
                  ' Each supported role reads its own pad id from the preference and splits it
                  ' into company code and code.
                  Select Case role
                      Case ActionPadRoleEnum.CashDeskPad : myCompanyCode = myPreference.CashDeskPadId.GetCompanyCodeFromId.Value : myCode = myPreference.CashDeskPadId.GetCodeFromId.Value
                      Case ActionPadRoleEnum.FavoritePad : myCompanyCode = myPreference.FavoritePadId.GetCompanyCodeFromId.Value : myCode = myPreference.FavoritePadId.GetCodeFromId.Value
                      Case ActionPadRoleEnum.PaymentPad : myCompanyCode = myPreference.PaymentPadId.GetCompanyCodeFromId.Value : myCode = myPreference.PaymentPadId.GetCodeFromId.Value
                      Case ActionPadRoleEnum.ShiftHistoryPad : myCompanyCode = myPreference.ShiftHistoryPadId.GetCompanyCodeFromId.Value : myCode = myPreference.ShiftHistoryPadId.GetCodeFromId.Value
                  End Select
                  ' Both parts must be non-empty and the pad must exist in the data. Otherwise
                  ' control drops to the fallback instead of returning Nothing here.
                  If Not String.IsNullOrEmpty(myCompanyCode) AndAlso Not String.IsNullOrEmpty(myCode) AndAlso myGActionPad.Find(myCompanyCode, myCode) Then
                      Return New ActionPadView(myGActionPad.CompanyCode.FormatId(myGActionPad.Code), GGlobal.MyGData.GetLabel(myGActionPad), XmlMediumEnum.XMLMEDIUMHGC, myGActionPad.XMLDescription)
                  End If
              End If
          End If
          ' Reached for unsupported roles, a missing login or preference, or a preference pad that
          ' cannot be found.
          Dim anotherMainActionPadId As String = GetAnotherMainActionPad(role)
          If Not String.IsNullOrEmpty(anotherMainActionPadId) Then
              Return GetActionPad(login, anotherMainActionPadId)
          Else
              Return Nothing
          End If
      End Function

      ''' <summary>
      ''' Maps a role to a fixed pad code and returns that pad's formatted id only if a pad with
      ''' that code exists under the data's own company code. Unmapped roles and missing pads both
      ''' give Nothing. CashDeskPad and ShiftHistoryPad are mapped, so they can still get a pad when
      ''' their preference entry fails. PaymentPad and FavoritePad have no mapping here.
      ''' </summary>
      Private Function GetAnotherMainActionPad(ByVal role As ActionPadRoleEnum) As String
          Dim actionPadCode As String = String.Empty
          Select Case role
              Case ActionPadRoleEnum.BigPage : actionPadCode = "BigPage"
              Case ActionPadRoleEnum.BigPageWithoutHeader : actionPadCode = "BigPageWH"
              Case ActionPadRoleEnum.BigPageWithoutHeaderNeutral : actionPadCode = "BigPageWHN"
              Case ActionPadRoleEnum.BigPageWithoutHeaderParent : actionPadCode = "BigPageWHP"
              Case ActionPadRoleEnum.BigPageWithoutHeaderParentNeutral : actionPadCode = "BigPageWHPN"
              Case ActionPadRoleEnum.BigPageWithoutNeutral : actionPadCode = "BigPageWN"
              Case ActionPadRoleEnum.BigPageWithoutParent : actionPadCode = "BigPageWP"
              Case ActionPadRoleEnum.BigPageWithoutParentNeutral : actionPadCode = "BigPageWPN"
              Case ActionPadRoleEnum.CashDeskPad : actionPadCode = "CashDeskPad"
              Case ActionPadRoleEnum.DataCarrierPage : actionPadCode = "DataCarrierPage"
              Case ActionPadRoleEnum.MediumPage : actionPadCode = "MediumPage"
              Case ActionPadRoleEnum.MediumPageWithoutHeader : actionPadCode = "MediumPageWH"
              Case ActionPadRoleEnum.MediumPageWithoutHeaderNeutral : actionPadCode = "MediumPageWHN"
              Case ActionPadRoleEnum.MediumPageWithoutHeaderParent : actionPadCode = "MediumPageWHP"
              Case ActionPadRoleEnum.MediumPageWithoutHeaderParentNeutral : actionPadCode = "MediumPageWHPN"
              Case ActionPadRoleEnum.MediumPageWithoutNeutral : actionPadCode = "MediumPageWN"
              Case ActionPadRoleEnum.MediumPageWithoutParent : actionPadCode = "MediumPageWP"
              Case ActionPadRoleEnum.MediumPageWithoutParentNeutral : actionPadCode = "MediumPageWPN"
              Case ActionPadRoleEnum.ShiftHistoryPad : actionPadCode = "ShiftHistoryPad"
              Case ActionPadRoleEnum.SmallPage : actionPadCode = "SmallPage"
              Case ActionPadRoleEnum.SmallPageWithoutHeader : actionPadCode = "SmallPageWH"
              Case ActionPadRoleEnum.SmallPageWithoutHeaderNeutral : actionPadCode = "SmallPageWHN"
              Case ActionPadRoleEnum.SmallPageWithoutHeaderParent : actionPadCode = "SmallPageWHP"
              Case ActionPadRoleEnum.SmallPageWithoutHeaderParentNeutral : actionPadCode = "SmallPageWHPN"
              Case ActionPadRoleEnum.SmallPageWithoutNeutral : actionPadCode = "SmallPageWN"
              Case ActionPadRoleEnum.SmallPageWithNP : actionPadCode = "SmallPageWithNP"
              Case ActionPadRoleEnum.SmallPageWNPH : actionPadCode = "SmallPageWNPH"
              Case ActionPadRoleEnum.SmallPageWNPHN : actionPadCode = "SmallPageWNPHN"
              Case ActionPadRoleEnum.SmallPageWNPHP : actionPadCode = "SmallPageWNPHP"
              Case ActionPadRoleEnum.SmallPageWNPHPN : actionPadCode = "SmallPageWNPHPN"
              Case ActionPadRoleEnum.SmallPageWNPN : actionPadCode = "SmallPageWNPN"
              Case ActionPadRoleEnum.SmallPageWNPP : actionPadCode = "SmallPageWNPP"
              Case ActionPadRoleEnum.SmallPageWNPPN : actionPadCode = "SmallPageWNPPN"
              Case ActionPadRoleEnum.SmallPageWithoutParent : actionPadCode = "SmallPageWP"
              Case ActionPadRoleEnum.SmallPageWithoutParentNeutral : actionPadCode = "SmallPageWPN"
          End Select
          ' Unmapped roles leave the code empty and stop here before any lookup.
          If String.IsNullOrEmpty(actionPadCode) Then Return Nothing
          Dim myGActionPad As New GData.GActionPad
          If myGActionPad.Find(GGlobal.MyGData.CompanyCode.Value, actionPadCode) Then
              Return myGActionPad.CompanyCode.FormatId(myGActionPad.Code)
          End If
          Return Nothing
      End Function

      ''' <summary>
      ''' Splits the id into company code and code, then loads the pad. The pad's formatted id,
      ''' label and XML description are copied into a new view with the HGC medium. A pad that is
      ''' not found gives Nothing.
      ''' </summary>
      Public Overrides Function GetActionPad(ByVal login As Skidata.Services.LoginView, ByVal actionPadId As String) As ActionPadView
          Dim myGActionPad As New GData.GActionPad
          If Not myGActionPad.Find(actionPadId.GetCompanyCodeFromId.Value, actionPadId.GetCodeFromId.Value) Then Return Nothing

          Dim myActionPadView As New ActionPadView
          myActionPadView.Id = myGActionPad.CompanyCode.FormatId(myGActionPad.Code)
          myActionPadView.StringRepresentation = GGlobal.MyGData.GetLabel(myGActionPad)
          myActionPadView.XmlMedium = XmlMediumEnum.XMLMEDIUMHGC
          myActionPadView.Value = myGActionPad.XMLDescription
          Return myActionPadView
      End Function

      ''' <summary>
      ''' Builds one view per action tag in the table, keyed so the sorted list orders them by
      ''' priority, then label. Reference ids are copied, or for some actions expanded, only when
      ''' the action has at least one. Otherwise the view's ReferenceIds is left unset.
      ''' </summary>
      Public Overrides Function GetActionInfos(login As Skidata.Services.LoginView, buttonActionId As String, userTagTable As System.Collections.Specialized.StringDictionary) As ActionInfoView()
          Dim myGActions As New Generic.List(Of GInventoryService.GAction)
          For Each key As String In userTagTable.Keys
              ' Keys that are not action tags are skipped, so an empty table or one without action
              ' tags yields an empty array.
              If GInventoryService.GAction.IsGAction(key) Then
                  myGActions.Add(GInventoryService.GAction.GetGAction(key, userTagTable(key)))
              End If
          Next key
          ' The pad width follows the widest priority value. For example, a largest priority
          ' of 25 gives "00", so priority 7 becomes key prefix "07".
          Dim myPriorityLength As Integer = 1
          For Each myPriorityGAction As GInventoryService.GAction In myGActions
              myPriorityLength = Math.Max(myPriorityLength, myPriorityGAction.Priority.ToString.Length)
          Next myPriorityGAction
          Dim myIndexFormat As String = New String("0"c, myPriorityLength)
          Dim myActionInfoViews As New Generic.SortedList(Of String, ActionInfoView)(myGActions.Count)
          For Each myGAction As GInventoryService.GAction In myGActions
              Dim myActionInfoView As New ActionInfoView
              myActionInfoView.Action = myGAction.ActionPadAction
              ' Move actions are reported as their matching resize actions. The label below is
              ' taken from the mapped action, not the original one.
              Select Case myGAction.ActionPadAction
                  Case ActionPadActionEnum.CashDeskPadObjectMove : myActionInfoView.Action = ActionPadActionEnum.CashDeskPadObjectResize
                  Case ActionPadActionEnum.PaymentPadObjectMove : myActionInfoView.Action = ActionPadActionEnum.PaymentPadObjectResize
                  Case ActionPadActionEnum.ReturnPadObjectMove : myActionInfoView.Action = ActionPadActionEnum.ReturnPadObjectResize
                  Case ActionPadActionEnum.ShiftHistoryPadObjectMove : myActionInfoView.Action = ActionPadActionEnum.ShiftHistoryPadObjectResize
              End Select
              myActionInfoView.StringRepresentation = GAction.GetActionPadActionLabel(myActionInfoView.Action)

              If Not myGAction.ReferenceIds Is Nothing AndAlso myGAction.ReferenceIds.Count > 0 Then
                  ' Key actions show each referenced key as its Unicode key followed by its label
                  ' in parentheses.
                  If myGAction.ActionPadAction = ActionPadActionEnum.Key Then
                      Dim myKeyLabels As New Generic.List(Of String)(myGAction.ReferenceIds.Count)
                      For Each key As String In myGAction.ReferenceIds
                          Dim myKeyboardKey As GKeyboardKey = GKeyboardKey.GetKeyboardKeyFromKey(key)
                          myKeyLabels.Add(String.Concat(myKeyboardKey.UnicodeKey, " (", myKeyboardKey.Label, ")"))
                      Next key
                      myActionInfoView.ReferenceIds = myKeyLabels.ToArray
                  ElseIf myGAction.ActionPadAction = ActionPadActionEnum.ChangeToTicketList OrElse myGAction.ActionPadAction = ActionPadActionEnum.ExitIfOneTicketList OrElse myGAction.ActionPadAction = ActionPadActionEnum.AddTicketList Then
                      ' Only a single reference naming an existing group is expanded. Several
                      ' references, or a group that is not found, are passed on unchanged.
                      If myGAction.ReferenceIds.Count = 1 Then
                          Dim myGGroup As GData.GGroup = GData.GDataProxy.GetGroup(myGAction.ReferenceIds(0))
                          If Not myGGroup Is Nothing Then
                              Dim myGIncludedTickets As New Generic.Dictionary(Of GTicketCodeUsage, GData.GTicket)
                              myGGroup.GetIncludedTickets(myGIncludedTickets)
                              Dim myExpandedTicketIds As Generic.List(Of String) = New Generic.List(Of String)(myGIncludedTickets.Count)
                              For Each myGTicket As GData.GTicket In myGIncludedTickets.Values
                                  ' One id is produced per unit in the ticket's inclusive unit
                                  ' range. A ticket with MinUnit 1 and MaxUnit 3 yields three ids,
                                  ' with units 1, 2 and 3.
                                  For i As Int16 = myGTicket.MinUnit To myGTicket.MaxUnit
                                      myExpandedTicketIds.Add(FormatId(myGTicket.CompanyCode, myGTicket.Code, i))
                                  Next i
                              Next myGTicket
                              myActionInfoView.ReferenceIds = myExpandedTicketIds.ToArray
                          Else
                              myActionInfoView.ReferenceIds = myGAction.ReferenceIds.ToArray
                          End If
                      Else
                          myActionInfoView.ReferenceIds = myGAction.ReferenceIds.ToArray
                      End If
                  ElseIf myGAction.ActionPadAction = ActionPadActionEnum.ChangeToCustomer OrElse myGAction.ActionPadAction = ActionPadActionEnum.User OrElse myGAction.ActionPadAction = ActionPadActionEnum.Member Then
                      ' Expansion applies only to a single parent-child id. Any other reference
                      ' list is copied as is.
                      If myGAction.ReferenceIds.Count = 1 Then
                          If IsParentChildId(myGAction.ReferenceIds(0)) Then
                              Dim myGCustomerTypeCompanyCode As New GBasic.GBString
                              Dim myGCustomerTypeCode As New GBasic.GBString
                              ' If either child part is $NONE$, or the info list item is not
                              ' found, the customer type stays empty. The item list is then built
                              ' from empty customer type codes.
                              If GetChildCodeFromId(myGAction.ReferenceIds(0)).Value <> "$NONE$" AndAlso GetChildCompanyCodeFromId(myGAction.ReferenceIds(0)).Value <> "$NONE$" Then
                                  'Da Hauptobjkte als Default einzufügen sind
                                  Dim myGInfoListItem As GData.GInfoListItem = GData.GDataProxy.GetInfoListItem(myGAction.ReferenceIds(0))
                                  If Not myGInfoListItem Is Nothing Then
                                      myGCustomerTypeCompanyCode.Value = myGInfoListItem.CompanyCode.Value
                                      myGCustomerTypeCode.Value = myGInfoListItem.Code.Value
                                  End If
                              End If
                              ' Items are built for the login's company. The login is dereferenced
                              ' here, so this branch expects a login to be given.
                              Dim myGItemList As GItemList = GData.GContractCustomer.MakeItemListFromCustomerType(GetGCompany(login.CompanyId), False, False, myGCustomerTypeCompanyCode, myGCustomerTypeCode)
                              If Not myGItemList Is Nothing AndAlso myGItemList.Count > 0 Then
                                  Dim myExpandedTicketIds As New List(Of String)
                                  For Each myGItem As GItem In myGItemList
                                      ' Each item's Suffix takes the company code position of the
                                      ' formatted id.
                                      myExpandedTicketIds.Add(FormatId(New GBasic.GBString(myGItem.Suffix), New GBasic.GBString(myGItem.Code)))
                                  Next myGItem
                                  myActionInfoView.ReferenceIds = myExpandedTicketIds.ToArray
                              Else
                                  ' An empty or missing item list yields one empty id rather than
                                  ' an empty array.
                                  myActionInfoView.ReferenceIds = New String() {String.Empty}
                              End If
                          Else
                              myActionInfoView.ReferenceIds = myGAction.ReferenceIds.ToArray
                          End If
                      Else
                          myActionInfoView.ReferenceIds = myGAction.ReferenceIds.ToArray
                      End If
                  Else
                      myActionInfoView.ReferenceIds = myGAction.ReferenceIds.ToArray
                  End If
              End If

              ' The zero-padded priority makes string order follow numeric order, so 07 sorts
              ' before 25, whereas unpadded 7 would sort after 25. The label then orders equal
              ' priorities. The new GUID keeps keys distinct, so two actions with the same
              ' priority and label do not collide on Add.
              myActionInfoViews.Add(myGAction.Priority.ToString(myIndexFormat) & myActionInfoView.StringRepresentation & Guid.NewGuid.ToString, myActionInfoView)
          Next myGAction
          ' With no actions this declares an upper bound of -1, which gives an empty array. Values
          ' are copied in the sorted key order.
          Dim myResults(myActionInfoViews.Count - 1) As ActionInfoView
          myActionInfoViews.Values.CopyTo(myResults, 0)
          Return myResults
      End Function

#End Region

  End Class
