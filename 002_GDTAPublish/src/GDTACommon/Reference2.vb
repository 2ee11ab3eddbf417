' The catalogue classes of the published contract (continued from Reference1.vb): only the members
' GDTAPublish reads, in the same xsd-generated form and XML namespace.
Option Strict On
Option Explicit On


Namespace GDTACommon
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common", IsNullable:=false)>  _
    Partial Public Class Catalog
        
        ''' <summary>
        ''' Each entry's Id is the key that PriceListItem.TimePeriodId refers to. Because TimePeriod
        ''' carries XmlInclude(TimeRange), an element marked with xsi:type TimeRange is read as a
        ''' TimeRange with Start and End. Without that mark it stays a plain TimePeriod holding only
        ''' its Id.
        ''' </summary>
        Public Property TimePeriods As TimePeriod()
        
        ''' <summary>
        ''' Price categories are the hub of the catalogue. Product.PriceCategoryIds,
        ''' PriceMap.PriceCategoryId, CalculationSetting.PriceCategoryId and
        ''' PriceCategoryKey.PriceCategoryId all name an Id from this array as a plain string.
        ''' </summary>
        Public Property PriceCategories As Category()
        
        ''' <summary>
        ''' PriceMap.ConsumerCategoryId refers to these Ids. Their localized names are what the
        ''' detailed report prints under a product, e.g. "Group (GROUP)" in the tests.
        ''' </summary>
        Public Property ConsumerCategories As Category()
        
        Public Property ProductCategories As Category()
        
        Public Property ValidityCategories As Category()
        
        ''' <summary>
        ''' PriceMap.PriceListId entries refer to these Ids. In the tests an Id that matches no list
        ''' here is printed as "Price not found (PL-NONE)" rather than failing the run.
        ''' </summary>
        Public Property PriceLists As PriceList()
        
        ''' <summary>
        ''' An element in this array can be read as TicketProduct or MerchandizeProduct through the
        ''' XmlInclude attributes on Product. Code that needs the subclass members must test the
        ''' runtime type of each entry.
        ''' </summary>
        Public Property Products As Product()
        
        Public Property AttributeTypes As AttributeType()
        
        ''' <summary>
        ''' Reads a Catalog from its XML. False, with the error set, when the XML does not fit.
        ''' </summary>
        Public Shared Function deserialize(ByVal xml As String, ByRef obj As Catalog) As Boolean
            Try
                ' A new serializer is built on every call. The root element must be Catalog in the
                ' namespace named by XmlRoot; a root without that namespace, as in the tests' bare
                ' "<Catalog>", makes Deserialize throw.
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Catalog))
                Using reader As New System.IO.StringReader(xml)
                    ' obj is assigned only when deserializing succeeds. On any failure the
                    ' caller's variable keeps the value it had before the call.
                    obj = CType(serializer.Deserialize(reader), Catalog)
                End Using
                Return True
            Catch ex As System.Exception
                ' XmlSerializer reports parse errors as an InvalidOperationException that wraps
                ' the specific cause, so the inner message is preferred when there is one. A null
                ' xml also lands here, because the StringReader constructor throws
                ' ArgumentNullException inside the Try.
                InitError(EPublishMessages.ESerializationError, If(ex.InnerException Is Nothing, ex.Message, ex.InnerException.Message), "Catalog", "deserialize")
                ' Callers must check this result before using obj. The error stays set for the
                ' caller to read, which the tests do through a new GBGlobal.
                Return False
            End Try
        End Function
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common", IsNullable:=false)>  _
    Partial Public Class Contractor
        
        ''' <summary>
        ''' The list holds one entry per language. The tests show the detailed report's heading
        ''' switching from the English to the French name when the settings' Language changes from
        ''' en to fr.
        ''' </summary>
        Public Property ContractorName As LocalizedText()
        
        Public Property ContractorDescription As LocalizedText()
        
        Public Property DefaultCalculationRule As String
        
        ''' <summary>
        ''' Reads a Contractor from its XML. False, with the error set, when the XML does not fit.
        ''' </summary>
        Public Shared Function deserialize(ByVal xml As String, ByRef obj As Contractor) As Boolean
            Try
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Contractor))
                Using reader As New System.IO.StringReader(xml)
                    ' The same rules as Catalog.deserialize hold here: obj is untouched on
                    ' failure, and the inner exception's message, when present, becomes the error
                    ' info.
                    obj = CType(serializer.Deserialize(reader), Contractor)
                End Using
                Return True
            Catch ex As System.Exception
                InitError(EPublishMessages.ESerializationError, If(ex.InnerException Is Nothing, ex.Message, ex.InnerException.Message), "Contractor", "deserialize")
                Return False
            End Try
        End Function
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class LocalizedText
        
        Public Property LanguageCode As LanguageCodeEnum
        
        Public Property Text As String
        
    End Class
    
    ''' <summary>
    ''' XmlSerializer reads enum values by their member names, so a LanguageCode in the XML other
    ''' than these four exact, case-sensitive texts makes the whole document fail to deserialize.
    ''' Supporting another language means adding a member here.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum LanguageCodeEnum
        
        en
        
        de
        
        fr
        
        it
        
    End Enum
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TimeRange))>  _
    Partial Public Class TimePeriod
        
        Public Property Id As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class TimeRange
        Inherits TimePeriod
        
        ''' <summary>
        ''' These are read from xs:dateTime text. They are present only on periods whose element is
        ''' typed as TimeRange.
        ''' </summary>
        Public Property Start As Date
        
        Public Property [End] As Date
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Category
        
        Public Property Id As String
        
        Public Property Name As LocalizedText()
        
        Public Property Description As LocalizedText()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeType
        
        Public Property Id As String
        
        Public Property Name As LocalizedText()
        
        Public Property Description As LocalizedText()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceList
        
        Public Property Id As String
        
        ''' <summary>
        ''' XmlElement on an array flattens it: each item is a PriceListItem element placed directly
        ''' inside PriceList, with no wrapping array element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("PriceListItem")>  _
        Public Property PriceListItem As PriceListItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceListItem
        
        ''' <summary>
        ''' This must equal the Id of one of Catalog.TimePeriods. The tests show an unmatched value
        ''' printed as "[Time period not found (MID)]" before the amount.
        ''' </summary>
        Public Property TimePeriodId As String
        
        Public Property UnitPrice As Price
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Price
        
        ''' <summary>
        ''' The amount is parsed as xs:decimal, with a period as the separator whatever the machine
        ''' culture is. The tests show 45.5 printed as "45.50 EUR", with the currency coming from
        ''' elsewhere.
        ''' </summary>
        Public Property Amount As Decimal
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketProduct)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MerchandizeProduct))>  _
    Partial Public Class Product
        
        Public Property Id As String
        
        Public Property Name As LocalizedText()
        
        Public Property Description As LocalizedText()
        
        Public Property IsAdditionalProductOnly As Boolean
        
        ''' <summary>
        ''' XmlArrayItem("Id") keeps the array wrapped. The XML is a PriceCategoryIds element
        ''' holding one Id element per entry, unlike the flattened PriceListId in PriceMap.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Id")>  _
        Public Property PriceCategoryIds As String()
        
        ''' <summary>
        ''' Each map joins a price category and a consumer category to one or more price lists. That
        ''' join is how a product reaches its unit prices per time period.
        ''' </summary>
        Public Property PriceMaps As PriceMap()
        
        ''' <summary>
        ''' This holds one rule per price category, keyed by PriceCategoryId. The rule is free text,
        ''' not an enum, so any value deserializes.
        ''' </summary>
        Public Property CalculationSettings As CalculationSetting()
        
        ''' <summary>
        ''' Entries are keyed by price category through PriceCategoryKey. Each one wraps a single
        ''' ProductAttribute, which the detailed report prints as an "ATTRIBUTE" line.
        ''' </summary>
        Public Property Attributes As AttributeMapItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class TicketProduct
        Inherits Product
        
        Public Property DepotPossible As Boolean
        
        Public Property ContactRequired As Boolean
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class MerchandizeProduct
        Inherits Product
        
        ''' <summary>
        ''' Each entry links this product, per price category, to another product by ProductId with
        ''' a usage and quantity. The tests print this as "LINKED PRODUCT MANDATORY : DAY * 1".
        ''' </summary>
        Public Property AdditionalProductItems As AdditionalProductItemMapItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceMap
        
        Public Property PriceCategoryId As String
        
        Public Property ConsumerCategoryId As String
        
        ''' <summary>
        ''' This array is flattened, so a PriceMap may hold several sibling PriceListId elements.
        ''' The tests rewrite one of them by plain text replacement.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("PriceListId")>  _
        Public Property PriceListId As String()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class CalculationSetting
        
        Public Property PriceCategoryId As String
        
        Public Property CalculationRule As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceCategoryKey
        
        ''' <summary>
        ''' This wrapper is the Key type shared by AttributeMapItem and
        ''' AdditionalProductItemMapItem.
        ''' </summary>
        Public Property PriceCategoryId As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeMapItem
        
        Public Property Key As PriceCategoryKey
        
        Public Property Value As AttributeMapValue
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeMapValue
        
        Public Property Attribute As ProductAttribute
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class ProductAttribute
        
        Public Property Key As String
        
        ''' <summary>
        ''' AttributeCategoryEnum has the single member Any, so any other category text in the XML
        ''' makes deserialization of the whole catalogue fail.
        ''' </summary>
        Public Property Category As AttributeCategoryEnum
        
        Public Property IsVariable As Boolean
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum AttributeCategoryEnum
        
        Any
        
    End Enum
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AdditionalProductItemMapItem
        
        Public Property Key As PriceCategoryKey
        
        Public Property Value As AdditionalProductItemMapValue
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AdditionalProductItemMapValue
        
        Public Property AdditionalProductItem As AdditionalProductItem
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AdditionalProductItem
        
        ''' <summary>
        ''' This is expected to match the Id of another entry in Catalog.Products.
        ''' </summary>
        Public Property ProductId As String
        
        Public Property UsageType As AdditionalProductUsageEnum
        
        Public Property Quantity As Integer
        
    End Class
    
    ''' <summary>
    ''' As with the other enums, only these exact member names are accepted in the XML. Optional is
    ''' bracketed because it is a reserved word in Visual Basic.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum AdditionalProductUsageEnum
        
        Mandatory
        
        [Optional]
        
        Recommended
        
    End Enum
End Namespace
