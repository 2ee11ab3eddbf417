' Stand-in for the maker's GDta library, namespace GDTAPersist: the partner web service's configs,
' catalog definitions, published tickets and its orders (items, sub-items, ticket items, attributes
' and identifications), kept in the store "GDta". An order's rows are linked by Ref columns; the
' rows of a cancellation order are marked IsCancelation, so that finding an item by its id finds
' the booked one.
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports GBasic
Imports GDta.GDeclaration

Namespace GDta.GDTAPersist

    ''' <summary>
    ''' NODE: a record with its items, sub-items and ticket items; TREE: with their attributes too.
    ''' </summary>
    Public Enum PersistenceDepthEnum
        NODE
        TREE
    End Enum

    Public Enum BarcodeSymbologyEnum
        EAN128
        UNMANAGED
    End Enum

    ''' <summary>
    ''' A company's config, made from its GConfig row: a Config370 for the 370 system.
    ''' </summary>
    Public Class Config
        Public ACType As EControlType
        Public CompanyCode As String

        Public Shared Function Retrieve(ByVal companyCode As String, ByVal mdb As GMDB) As Config
            Dim row = GDtaRecord.FindOne(Of GConfig)("CompanyCode", companyCode)
            If row Is Nothing Then Return Nothing
            Dim result As New Config
            If row.ACType = EControlType.eAC_370 Then
                result = New Config370 With {.Url = row.Url.Value,
                    .WebCashDesks = New List(Of WebCashDesk)(GDtaRecord.FindAll(Of WebCashDesk370)("CompanyCode", companyCode))}
            End If
            result.ACType = row.ACType
            result.CompanyCode = companyCode
            Return result
        End Function
    End Class

    Public Class Config370
        Inherits Config
        Public WebCashDesks As New List(Of WebCashDesk)
        Public Url As String
    End Class

    Public MustInherit Class WebCashDesk
        Inherits GDtaRecord
    End Class

    Public Class WebCashDesk370
        Inherits WebCashDesk
        Public CompanyCode As String
        Public ContractorId As Integer
        Public TicketSellerId As String
        Public ClientID As String
    End Class

    ''' <summary>
    ''' What a partner's login opens: its contract's catalog.
    ''' </summary>
    Public Class CatalogDefinition
        Inherits GDtaRecord
        Public ClientId As String
        Public UserName As String
        Public Password As String
        Public PartnerCompanyCode As String
        Public PartnerCode As String
        Public ContractCompanyCode As String
        Public ContractCode As String
        Public CatalogVersion As String
        Public CatalogReference As String
        Public CatalogInsertDate As Date

        Public Shared Function Find(ByVal clientId As String, ByVal userName As String, ByVal password As String, ByVal mdb As GMDB) As CatalogDefinition
            Return FindOne(Of CatalogDefinition)("ClientId", clientId, "UserName", userName, "Password", password)
        End Function
    End Class

    ''' <summary>
    ''' A price of a contract's catalog and the 370 ticket it gives.
    ''' </summary>
    Public Class PublishedTicket
        Inherits GDtaRecord
        Public ContractCompanyCode As String
        Public ContractCode As String
        Public ProductExternalId As String
        Public ConsumerCategoryId As String
        Public PriceCategoryId As String
        Public TicketTypeCode As String
        Public ValidityDays As Integer

        Public Shared Function RetrieveAll(ByVal catalog As CatalogDefinition, ByVal mdb As GMDB) As IEnumerable(Of PublishedTicket)
            Return FindAll(Of PublishedTicket)("ContractCompanyCode", catalog.ContractCompanyCode, "ContractCode", catalog.ContractCode)
        End Function
    End Class

    Public Class CatalogData
        Public Xml As String

        Public Shared Function Find(ByVal partnerCompanyCode As String, ByVal partnerCode As String, ByVal contractCompanyCode As String, ByVal contractCode As String, ByVal mdb As GMDB) As CatalogData
            Dim row = GDtaRecord.FindOne(Of GTicketCatalogue)("Partner_CompanyCode", partnerCompanyCode, "Partner_Code", partnerCode, "Contract_CompanyCode", contractCompanyCode, "Contract_Code", contractCode)
            Return If(row Is Nothing, Nothing, New CatalogData With {.Xml = row.Catalogue.Value})
        End Function
    End Class

    Public Class ContractorData
        Public Xml As String

        Public Shared Function Find(ByVal partnerCompanyCode As String, ByVal partnerCode As String, ByVal contractCompanyCode As String, ByVal contractCode As String, ByVal mdb As GMDB) As ContractorData
            Dim row = GDtaRecord.FindOne(Of GContractor)("Partner_CompanyCode", partnerCompanyCode, "Partner_Code", partnerCode, "Contract_CompanyCode", contractCompanyCode, "Contract_Code", contractCode)
            Return If(row Is Nothing, Nothing, New ContractorData With {.Xml = row.Contractor.Value})
        End Function
    End Class

    Public Class Order
        Inherits GDtaRecord
        Public Ref As String
        Public Partner_CompanyCode As String
        Public Partner_Code As String
        Public Contract_CompanyCode As String
        Public Contract_Code As String
        Public Id As String
        Public PaymentTransactionCode As String
        Public VoucherNumber As String
        Public ConfirmationNumber As String
        Public DeliveryMode As EDeliveryMode
        Public [Date] As Date
        Public ContactId As String
        Public CanceledId As String
        Public TicketSellerId As String
        Public TicketSellerName As String
        Public Attributes As New List(Of AbstractAttribute)
        Public OrderItems As New List(Of AbstractOrderItem)

        ''' <summary>
        ''' Each item followed by its sub-items.
        ''' </summary>
        Public Iterator Function EnumerateOrderItems() As IEnumerable(Of AbstractOrderItem)
            For Each item In OrderItems
                Yield item
                For Each subItem In item.OrderItems
                    Yield subItem
                Next
            Next
        End Function

        Public Function Clone() As Order
            Dim result = DirectCast(MemberwiseClone(), Order)
            result.Attributes = New List(Of AbstractAttribute)(Attributes)
            result.OrderItems = OrderItems.ConvertAll(Function(item) item.Clone())
            Return result
        End Function

        Public Shared Function RetrieveFirstOrderById(ByVal catalog As CatalogDefinition, ByVal orderId As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As Order
            Return Load(FindOne(Of Order)("Partner_CompanyCode", catalog.PartnerCompanyCode, "Partner_Code", catalog.PartnerCode,
                                          "Contract_CompanyCode", catalog.ContractCompanyCode, "Contract_Code", catalog.ContractCode, "Id", orderId), depth)
        End Function

        Public Shared Function RetrieveOrderOfItem(ByVal partnerCompanyCode As String, ByVal partnerCode As String, ByVal orderItemId As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As Order
            Dim item = AbstractOrderItem.FindItems("Partner_CompanyCode", partnerCompanyCode, "Partner_Code", partnerCode, "Id", orderItemId, "IsCancelation", False)
            If item.Count = 0 Then Return Nothing
            Return Load(FindOne(Of Order)("Ref", item(0).OrderRef), depth)
        End Function

        Private Shared Function Load(ByVal order As Order, ByVal depth As PersistenceDepthEnum) As Order
            If order Is Nothing Then Return Nothing
            For Each item In AbstractOrderItem.FindItems("OrderRef", order.Ref, "ParentRef", "")
                order.OrderItems.Add(item.LoadChildren(depth))
            Next
            If depth = PersistenceDepthEnum.TREE Then order.Attributes = AbstractAttribute.LoadAll(order.Ref)
            Return order
        End Function

        ''' <summary>
        ''' Stores the order with its items under the partner and the catalog's contract; an order
        ''' that cancels another (CanceledId) stores its items as cancellation rows.
        ''' </summary>
        Public Shared Function AddNew(ByVal partner As GPartner, ByVal catalog As CatalogDefinition, ByVal order As Order, ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            order.Ref = Guid.NewGuid().ToString()
            order.Partner_CompanyCode = partner.CompanyCode.Value
            order.Partner_Code = partner.Code.Value
            order.Contract_CompanyCode = catalog.ContractCompanyCode
            order.Contract_Code = catalog.ContractCode
            order.Add(False)
            AbstractAttribute.AddAll(order.Attributes, order.Ref)
            For Each item In order.OrderItems
                item.AddNew(order, "")
            Next
            If commit Then GGDta.Store.Commit()
            Return True
        End Function
    End Class

    ''' <summary>
    ''' An item of an order. Plain and ticket items share the table "OrderItem" (column Kind).
    ''' </summary>
    Public MustInherit Class AbstractOrderItem
        Inherits GDtaRecord
        Public Ref As String
        Public OrderRef As String
        Public ParentRef As String
        Public Partner_CompanyCode As String
        Public Partner_Code As String
        Public IsCancelation As Boolean
        Public Id As String
        Public ProductId As String
        Public ContactId As String
        Public ConsumerCategoryId As String
        Public PriceCategoryId As String
        Public Quantity As Integer
        Public TicketPrice As Decimal
        Public CurrencyCode As String
        Public OrderType As EOrderType
        Public OperationType As EOperationType
        Public Attributes As New List(Of AbstractAttribute)
        Public OrderItems As New List(Of AbstractOrderItem)

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "OrderItem"
            End Get
        End Property

        Public Property Kind As String
            Get
                Return Me.GetType().Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public ReadOnly Property IsSubItem As Boolean
            Get
                Return Not String.IsNullOrEmpty(ParentRef)
            End Get
        End Property

        Public Overridable Function Clone() As AbstractOrderItem
            Dim result = DirectCast(MemberwiseClone(), AbstractOrderItem)
            result.Attributes = New List(Of AbstractAttribute)(Attributes)
            result.OrderItems = OrderItems.ConvertAll(Function(item) item.Clone())
            Return result
        End Function

        ''' <summary>
        ''' A copy of the item (its cancelled part, as the caller left it) carrying the result.
        ''' </summary>
        Public MustOverride Function CreateCancelationItem(ByVal errorCode As Integer, ByVal errorMessage As String) As AbstractOrderItem

        Friend Shared Function FindItems(ParamArray criteria() As Object) As List(Of AbstractOrderItem)
            Dim result As New List(Of AbstractOrderItem)
            For Each row In New OrderItem().StoreRows(criteria)
                Dim item As AbstractOrderItem = If(CStr(row("Kind")) = "TicketOrderItem", New TicketOrderItem, CType(New OrderItem, AbstractOrderItem))
                item.LoadFrom(row)
                result.Add(item)
            Next
            Return result
        End Function

        Friend Overridable Function LoadChildren(ByVal depth As PersistenceDepthEnum) As AbstractOrderItem
            For Each subItem In FindItems("ParentRef", Ref)
                OrderItems.Add(subItem.LoadChildren(depth))
            Next
            If depth = PersistenceDepthEnum.TREE Then Attributes = AbstractAttribute.LoadAll(Ref)
            Return Me
        End Function

        Friend Overridable Sub AddNew(ByVal order As Order, ByVal parentRef As String)
            Ref = Guid.NewGuid().ToString()
            OrderRef = order.Ref
            Me.ParentRef = parentRef
            Partner_CompanyCode = order.Partner_CompanyCode
            Partner_Code = order.Partner_Code
            IsCancelation = Not String.IsNullOrEmpty(order.CanceledId)
            Add(False)
            AbstractAttribute.AddAll(Attributes, Ref)
            For Each subItem In OrderItems
                subItem.AddNew(order, Ref)
            Next
        End Sub

        ''' <summary>
        ''' The booked item (not a cancellation) of the partner with this id.
        ''' </summary>
        Public Shared Function Retrieve(ByVal partner As GPartner, ByVal orderItemId As String, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As AbstractOrderItem
            Dim items = FindItems("Partner_CompanyCode", partner.CompanyCode, "Partner_Code", partner.Code, "Id", orderItemId, "IsCancelation", False)
            If items.Count = 0 Then Return Nothing
            Return items(0).LoadChildren(depth)
        End Function

        ''' <summary>
        ''' The booked item whose ticket holds the permission.
        ''' </summary>
        Public Shared Function RetrieveFromPermission(ByVal partner As GPartner, ByVal permissionSerialNumber As String, ByVal operationType As EOperationType, ByVal depth As PersistenceDepthEnum, ByVal mdb As GMDB) As AbstractOrderItem
            Dim ticket = FindOne(Of TicketItem)("Partner_CompanyCode", partner.CompanyCode, "Partner_Code", partner.Code, "PermissionSerialNumber", permissionSerialNumber, "IsCancelation", False)
            If ticket Is Nothing Then Return Nothing
            Dim items = FindItems("Ref", ticket.ItemRef, "OperationType", operationType)
            Return If(items.Count = 0, Nothing, items(0).LoadChildren(depth))
        End Function
    End Class

    Public Class OrderItem
        Inherits AbstractOrderItem
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public ReservationNumber As String
        Public IsCanceled As Boolean
        Public CanceledQuantity As Integer

        Public ReadOnly Property SuccessfulFlag As Boolean
            Get
                Return ErrorCode = 0
            End Get
        End Property

        Public Overrides Function CreateCancelationItem(ByVal errorCode As Integer, ByVal errorMessage As String) As AbstractOrderItem
            Dim result = DirectCast(Clone(), OrderItem)
            result.ErrorCode = errorCode
            result.ErrorMessage = errorMessage
            Return result
        End Function

        ''' <summary>
        ''' Adds the quantity to the booked item's cancelled quantity; the item is cancelled once all
        ''' of it is.
        ''' </summary>
        Public Shared Function UpdateCancelationData(ByVal partner As GPartner, ByVal orderItemId As String, ByVal quantity As Integer, ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Dim item = TryCast(Retrieve(partner, orderItemId, PersistenceDepthEnum.NODE, mdb), OrderItem)
            If item Is Nothing Then Return GGDta.Fail("OrderItem not found", "UpdateCancelationData", orderItemId)
            item.CanceledQuantity += quantity
            item.IsCanceled = item.CanceledQuantity >= item.Quantity
            Return item.Update(commit)
        End Function
    End Class

    Public Class TicketOrderItem
        Inherits AbstractOrderItem
        Public ValidFrom As Date
        Public ValidFromSpecified As Boolean
        Public IsDepotTicket As Boolean
        Public TicketItems As New List(Of TicketItem)

        Public Overrides Function Clone() As AbstractOrderItem
            Dim result = DirectCast(MyBase.Clone(), TicketOrderItem)
            result.TicketItems = TicketItems.ConvertAll(Function(ticket) ticket.Clone())
            Return result
        End Function

        Public Overrides Function CreateCancelationItem(ByVal errorCode As Integer, ByVal errorMessage As String) As AbstractOrderItem
            Dim result = DirectCast(Clone(), TicketOrderItem)
            For Each ticket In result.TicketItems
                ticket.ErrorCode = errorCode
                ticket.ErrorMessage = errorMessage
            Next
            Return result
        End Function

        Friend Overrides Function LoadChildren(ByVal depth As PersistenceDepthEnum) As AbstractOrderItem
            TicketItems = FindAll(Of TicketItem)("ItemRef", Ref)
            If depth = PersistenceDepthEnum.TREE Then TicketItems.ForEach(Sub(ticket) ticket.Attributes = AbstractAttribute.LoadAll(ticket.Ref))
            Return MyBase.LoadChildren(depth)
        End Function

        Friend Overrides Sub AddNew(ByVal order As Order, ByVal parentRef As String)
            MyBase.AddNew(order, parentRef)
            For Each ticket In TicketItems
                ticket.Ref = Guid.NewGuid().ToString()
                ticket.ItemRef = Ref
                ticket.Partner_CompanyCode = Partner_CompanyCode
                ticket.Partner_Code = Partner_Code
                ticket.IsCancelation = IsCancelation
                ticket.Add(False)
                AbstractAttribute.AddAll(ticket.Attributes, ticket.Ref)
            Next
        End Sub
    End Class

    Public Class TicketItem
        Inherits GDtaRecord
        Public Ref As String
        Public ItemRef As String
        Public Partner_CompanyCode As String
        Public Partner_Code As String
        Public IsCancelation As Boolean
        Public Id As String
        Public Identification As AbstractIdentification
        Public PermissionSerialNumber As String
        Public ACPermissionSerialNumber As String
        Public ContactId As String
        Public Photo As Byte()
        Public Attributes As New List(Of AbstractAttribute)
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public ACReservationNumber As String
        Public ReservationNumber As String
        Public IsCanceled As Boolean
        Public IntegrationStatus As EIntegrationStatus

        ''' <summary>
        ''' The identification as the store keeps it (its ToString).
        ''' </summary>
        Public Property IdentificationText As String
            Get
                Return If(Identification Is Nothing, "", Identification.ToString())
            End Get
            Set(ByVal value As String)
                Identification = AbstractIdentification.Parse(value)
            End Set
        End Property

        Public ReadOnly Property SuccessfulFlag As Boolean
            Get
                Return ErrorCode = 0
            End Get
        End Property

        Public ReadOnly Property IsBookingWithoutIdentification As Boolean
            Get
                Return Identification Is Nothing
            End Get
        End Property

        Public Function Clone() As TicketItem
            Dim result = DirectCast(MemberwiseClone(), TicketItem)
            result.Attributes = New List(Of AbstractAttribute)(Attributes)
            Return result
        End Function

        Public Shared Function UpdateCancelationData(ByVal partner As GPartner, ByVal ticketItemId As String, ByVal mdb As GMDB, ByVal commit As Boolean) As Boolean
            Dim ticket = FindOne(Of TicketItem)("Partner_CompanyCode", partner.CompanyCode, "Partner_Code", partner.Code, "Id", ticketItemId, "IsCancelation", False)
            If ticket Is Nothing Then Return False
            ticket.IsCanceled = True
            ticket.IntegrationStatus = EIntegrationStatus.ECanceled
            Return ticket.Update(commit)
        End Function
    End Class

    ''' <summary>
    ''' A booked ticket as its consumption is asked: a ticket without an access-control reservation
    ''' has as main identifier the ticket of the same item that has one.
    ''' </summary>
    Public Class ConsumptionIdentifier
        Public TicketItemId As String
        Public ReservationId As String
        Public ACReservationId As String
        Public IntegrationStatus As EIntegrationStatus
        Public MainIdentifier As ConsumptionIdentifier

        Private Shared Function FromTicket(ByVal ticket As TicketItem) As ConsumptionIdentifier
            Return New ConsumptionIdentifier With {.TicketItemId = ticket.Id, .ReservationId = ticket.ReservationNumber,
                                                   .ACReservationId = ticket.ACReservationNumber, .IntegrationStatus = ticket.IntegrationStatus}
        End Function

        Public Shared Function Retrieve(ByVal partner As GPartner, ByVal ticketItemId As String, ByVal mdb As GMDB) As ConsumptionIdentifier
            Dim ticket = GDtaRecord.FindOne(Of TicketItem)("Partner_CompanyCode", partner.CompanyCode, "Partner_Code", partner.Code, "Id", ticketItemId, "IsCancelation", False)
            If ticket Is Nothing Then Return Nothing
            Dim result = FromTicket(ticket)
            If ticket.ACReservationNumber = "" Then
                Dim main = GDtaRecord.FindAll(Of TicketItem)("ItemRef", ticket.ItemRef).Find(Function(t) t.ACReservationNumber <> "")
                If main IsNot Nothing Then result.MainIdentifier = FromTicket(main)
            End If
            Return result
        End Function
    End Class

    ''' <summary>
    ''' An attribute of an order, item or ticket; all kinds share the table "Attribute", the value
    ''' kept as text.
    ''' </summary>
    Public MustInherit Class AbstractAttribute
        Inherits GDtaRecord
        Public OwnerRef As String
        Public Key As String
        Public Value As String
        Public AttributeTypeId As String
        Public Mimetype As String

        Protected Sub New(ByVal key As String, ByVal value As Object)
            Me.Key = key
            Me.Value = GStore.ToText(value)
        End Sub

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "Attribute"
            End Get
        End Property

        Public Property Kind As String
            Get
                Return Me.GetType().Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Friend Shared Sub AddAll(ByVal attributes As List(Of AbstractAttribute), ByVal ownerRef As String)
            For Each attribute In attributes
                attribute.OwnerRef = ownerRef
                attribute.Add(False)
            Next
        End Sub

        Friend Shared Function LoadAll(ByVal ownerRef As String) As List(Of AbstractAttribute)
            Dim result As New List(Of AbstractAttribute)
            For Each row In New StringAttribute(Nothing, Nothing).StoreRows("OwnerRef", ownerRef)
                Dim type = GetType(AbstractAttribute).Assembly.GetType("GDta.GDTAPersist." & CStr(row("Kind")))
                Dim attribute = DirectCast(FormatterServices.GetUninitializedObject(type), AbstractAttribute)
                attribute.LoadFrom(row)
                result.Add(attribute)
            Next
            Return result
        End Function
    End Class

    Public Class StringAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As String)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class ImageAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Byte())
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class IntAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Integer)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class LongAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Long)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class ULongAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As ULong)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class DateAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Date)
            MyBase.New(key, value.Date)
        End Sub
    End Class

    Public Class DateTimeAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Date)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class BooleanAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Boolean)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class DecimalAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Decimal)
            MyBase.New(key, value)
        End Sub
    End Class

    Public Class BinaryAttribute
        Inherits AbstractAttribute
        Public Sub New(ByVal key As String, ByVal value As Byte(), ByVal attributeTypeId As String, ByVal mimetype As String)
            MyBase.New(key, value)
            Me.AttributeTypeId = attributeTypeId
            Me.Mimetype = mimetype
        End Sub
    End Class

    ''' <summary>
    ''' A ticket's identification; its ToString is the form the store keeps and Parse reads.
    ''' </summary>
    Public MustInherit Class AbstractIdentification
        Friend Shared Function Parse(ByVal text As String) As AbstractIdentification
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim parts = text.Split("|"c)
            If parts(0) = "DC" Then Return New DataCarrierDescriptor(parts(1), parts(2), parts(3))
            Return New BarcodeIdentification(parts(2), CType([Enum].Parse(GetType(BarcodeSymbologyEnum), parts(1)), BarcodeSymbologyEnum))
        End Function
    End Class

    Public Class DataCarrierDescriptor
        Inherits AbstractIdentification
        Public ChipId As String
        Public SerialNumber As String
        Public LuhnNumber As String

        Public Sub New(ByVal chipId As String, ByVal serialNumber As String, ByVal luhnNumber As String)
            Me.ChipId = chipId
            Me.SerialNumber = serialNumber
            Me.LuhnNumber = luhnNumber
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join("|", "DC", ChipId, SerialNumber, LuhnNumber)
        End Function
    End Class

    Public Class BarcodeIdentification
        Inherits AbstractIdentification
        Public Identificator As String
        Public Symbology As BarcodeSymbologyEnum

        Public Sub New(ByVal identificator As String, ByVal symbology As BarcodeSymbologyEnum)
            Me.Identificator = identificator
            Me.Symbology = symbology
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join("|", "BC", Symbology.ToString(), Identificator)
        End Function
    End Class

End Namespace
