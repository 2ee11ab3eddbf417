' Stand-in for the maker's GInventoryService library: the inventory service of a cash desk and the
' actions that action-pad buttons carry in their user tags. The action definitions are the table
' GAction of the store "GInventoryService": Tag (the user tag naming the action), ActionPadAction
' (the number of the host's action), Label, Priority, CompanyCode ("" for every company).
Imports GBasic

Namespace GInventoryService

    Public Class GGInventoryService
        Friend Const StoreName As String = "GInventoryService"
        Private Shared ReadOnly _myInstance As New GGInventoryService

        Public Shared ReadOnly Property MyInstance As GGInventoryService
            Get
                Return _myInstance
            End Get
        End Property

        ''' <summary>
        ''' The company of the logged-in cashier, whose actions the pads show.
        ''' </summary>
        Public Property CompanyCode As String = ""
        Public Property SaleProfileId As String = ""
        Public Property UserId As String = ""

        ''' <summary>
        ''' Opens the store of the action definitions. Nothing stands for success, as the caller
        ''' reads it (the host's validation view is not known here).
        ''' </summary>
        Public Function InitBeforeLogin_ForCashDeskUsing() As Object
            GStore.Open(StoreName)
            Return Nothing
        End Function

        Public Function InitAfterLogin_ForCashDeskUsing(ByVal companyId As String, ByVal saleProfileId As String, ByVal userId As String, ByVal userPassword As String) As Object
            Me.CompanyCode = GGBasic.GetCodeFromId(companyId).Value
            Me.SaleProfileId = saleProfileId
            Me.UserId = userId
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' An action of a pad button: the definition named by a user tag, with the reference ids the
    ''' tag's value lists (separated by ","; an id holds ";" between its parts).
    ''' </summary>
    Public Class GAction
        Inherits GRecord
        Public CompanyCode As New GBString
        Public Tag As New GBString
        Public ActionPadAction As Integer
        Public Label As New GBString
        Public Priority As Integer
        Public ReferenceIds As New List(Of String)

        Protected Overrides ReadOnly Property StoreName As String
            Get
                Return GGInventoryService.StoreName
            End Get
        End Property

        Private Shared Function Definitions() As List(Of GAction)
            Dim companyCode = GGInventoryService.MyInstance.CompanyCode
            Return New GAction().StoreFindAll(Of GAction)().FindAll(Function(action) action.CompanyCode.Value = "" OrElse companyCode = "" OrElse action.CompanyCode.Value = companyCode)
        End Function

        Private Shared Function Definition(ByVal tag As String) As GAction
            Return Definitions().Find(Function(action) String.Equals(action.Tag.Value, tag, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Function IsGAction(ByVal tag As String) As Boolean
            Return Definition(tag) IsNot Nothing
        End Function

        ''' <summary>
        ''' The action a user tag names, with the ids of its value; Nothing for an unknown tag.
        ''' </summary>
        Public Shared Function GetGAction(ByVal tag As String, ByVal value As String) As GAction
            Dim action = Definition(tag)
            If action Is Nothing Then Return Nothing
            For Each id In If(value, "").Split(","c)
                If id.Trim() <> "" Then action.ReferenceIds.Add(id.Trim())
            Next
            Return action
        End Function

        ''' <summary>
        ''' The label of the first definition of the action, else the action's own name.
        ''' </summary>
        Public Shared Function GetActionPadActionLabel(ByVal action As Object) As String
            Dim found = Definitions().Find(Function(definition) definition.ActionPadAction = CInt(action))
            If found IsNot Nothing AndAlso found.Label.Value <> "" Then Return found.Label.Value
            Return action.ToString()
        End Function
    End Class

End Namespace
