Imports System.Collections.Specialized
Imports Skidata.CashDeskServices
Imports Xunit

''' <summary>
''' The button pads of the host's screens and the actions their buttons carry.
''' </summary>
Public Class ActionPadTests

    ''' <summary>
    ''' xUnit creates a fresh instance for every test, so CashDesk.Start runs before each one.
    ''' </summary>
    Public Sub New()
        CashDesk.Start()
    End Sub

    Private ReadOnly Property Pads As ActionPadServiceManager = ActionPadServiceManager.MyInstance

    <Fact>
    Public Sub EachScreenGetsTheCompanysPadOfItsRole()
        ' The pad is asked for by role with the services login; the returned Id joins a number and
        ' the role name with ';', and Value holds the pad as XML text beginning with its first
        ' button.
        Dim sale = Pads.GetMainActionPad(Login.GetServicesLogin(), ActionPadRoleEnum.CashDeskPad)

        Assert.Equal("1;CashDeskPad", sale.Id)
        Assert.Equal("Sale", sale.StringRepresentation)
        Assert.StartsWith("<Pad><Button Id=""Passes""", CStr(sale.Value))
        Assert.Equal("Payment", Pads.GetActionPad(Login.GetServicesLogin(), "1;PaymentPad").StringRepresentation)
        ' A role that has no pad for this login gives Nothing rather than an empty pad.
        Assert.Null(Pads.GetMainActionPad(Login.GetServicesLogin(), ActionPadRoleEnum.ShiftHistoryPad))
    End Sub

    <Fact>
    Public Sub AButtonsTagsGiveItsActionsWithTheProductsAndCustomersTheyName()
        ' Only the TicketList and Customer tags lead to actions; Colour yields none, which is why
        ' three tags give two actions.
        Dim tags As New StringDictionary From {{"TicketList", "1;PASSES"}, {"Customer", "1;HOTELS>$NONE$;$NONE$"}, {"Colour", "blue"}}

        Dim actions = Pads.GetActionInfos(Login.GetServicesLogin(), "Passes", tags)

        ' The expected order puts the customer change before the ticket list.
        Assert.Equal({ActionPadActionEnum.ChangeToCustomer, ActionPadActionEnum.AddTicketList}, actions.Select(Function(a) a.Action).ToArray())
        ' The customer tag expands to four customer ids, which are sorted before comparing because
        ' their order is not fixed.
        Assert.Equal({"1;ALPINA", "1;BELLEVUE", "1;SKISCHOOL", "1;TOURS"}, actions(0).ReferenceIds.OrderBy(Function(id) id))
        ' The ticket list expands to its members in order, 1;DAYC;1 up to 1;DAYC;6.
        Assert.Equal(Enumerable.Range(1, 6).Select(Function(unit) "1;DAYC;" & unit), actions(1).ReferenceIds)
        Assert.Equal("Add the passes", actions(1).StringRepresentation)
    End Sub

    <Fact>
    Public Sub AShortcutButtonShowsEachKeyWithItsLabel()
        Dim tags As New StringDictionary From {{"Shortcut", "Q,7"}}

        Dim action = Pads.GetActionInfos(Login.GetServicesLogin(), "Keys", tags).Single()

        Assert.Equal(ActionPadActionEnum.Key, action.Action)
        ' The Shortcut value is split at the comma into the keys Q and 7, and each is shown as the
        ' key followed by its label in brackets.
        Assert.Equal({"Q (Q)", "7 (7)"}, action.ReferenceIds)
    End Sub

End Class
