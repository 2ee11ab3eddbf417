' The catalogue classes of the published contract (continued from Reference1.vb): only the members
' GDTAPublish reads, in the same xsd-generated form and XML namespace.
Option Strict On
Option Explicit On


Namespace GDTACommon
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Catalog
        
        Public TimePeriods As TimePeriod()
        
        Public PriceCategories As Category()
        
        Public ConsumerCategories As Category()
        
        Public ProductCategories As Category()
        
        Public ValidityCategories As Category()
        
        Public PriceLists As PriceList()
        
        Public Products As Product()
        
        Public AttributeTypes As AttributeType()
        
        ''' <summary>
        ''' Reads a Catalog from its XML. False, with the error set, when the XML does not fit.
        ''' </summary>
        Public Shared Function deserialize(ByVal xml As String, ByRef obj As Catalog) As Boolean
            Try
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Catalog))
                Using reader As New System.IO.StringReader(xml)
                    obj = CType(serializer.Deserialize(reader), Catalog)
                End Using
                Return True
            Catch ex As System.Exception
                InitError(EPublishMessages.ESerializationError, If(ex.InnerException Is Nothing, ex.Message, ex.InnerException.Message), "Catalog", "deserialize")
                Return False
            End Try
        End Function
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Contractor
        
        Public ContractorName As LocalizedText()
        
        Public ContractorDescription As LocalizedText()
        
        Public DefaultCalculationRule As String
        
        ''' <summary>
        ''' Reads a Contractor from its XML. False, with the error set, when the XML does not fit.
        ''' </summary>
        Public Shared Function deserialize(ByVal xml As String, ByRef obj As Contractor) As Boolean
            Try
                Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Contractor))
                Using reader As New System.IO.StringReader(xml)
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
        
        Public LanguageCode As LanguageCodeEnum
        
        Public Text As String
        
    End Class
    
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
        
        Public Id As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class TimeRange
        Inherits TimePeriod
        
        Public Start As Date
        
        Public [End] As Date
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Category
        
        Public Id As String
        
        Public Name As LocalizedText()
        
        Public Description As LocalizedText()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeType
        
        Public Id As String
        
        Public Name As LocalizedText()
        
        Public Description As LocalizedText()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceList
        
        Public Id As String
        
        <System.Xml.Serialization.XmlElementAttribute("PriceListItem")>  _
        Public PriceListItem As PriceListItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceListItem
        
        Public TimePeriodId As String
        
        Public UnitPrice As Price
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class Price
        
        Public Amount As Decimal
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TicketProduct)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(MerchandizeProduct))>  _
    Partial Public Class Product
        
        Public Id As String
        
        Public Name As LocalizedText()
        
        Public Description As LocalizedText()
        
        Public IsAdditionalProductOnly As Boolean
        
        <System.Xml.Serialization.XmlArrayItemAttribute("Id")>  _
        Public PriceCategoryIds As String()
        
        Public PriceMaps As PriceMap()
        
        Public CalculationSettings As CalculationSetting()
        
        Public Attributes As AttributeMapItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class TicketProduct
        Inherits Product
        
        Public DepotPossible As Boolean
        
        Public ContactRequired As Boolean
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class MerchandizeProduct
        Inherits Product
        
        Public AdditionalProductItems As AdditionalProductItemMapItem()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceMap
        
        Public PriceCategoryId As String
        
        Public ConsumerCategoryId As String
        
        <System.Xml.Serialization.XmlElementAttribute("PriceListId")>  _
        Public PriceListId As String()
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class CalculationSetting
        
        Public PriceCategoryId As String
        
        Public CalculationRule As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class PriceCategoryKey
        
        Public PriceCategoryId As String
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeMapItem
        
        Public Key As PriceCategoryKey
        
        Public Value As AttributeMapValue
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AttributeMapValue
        
        Public Attribute As ProductAttribute
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class ProductAttribute
        
        Public Key As String
        
        Public Category As AttributeCategoryEnum
        
        Public IsVariable As Boolean
        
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
        
        Public Key As PriceCategoryKey
        
        Public Value As AdditionalProductItemMapValue
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AdditionalProductItemMapValue
        
        Public AdditionalProductItem As AdditionalProductItem
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Partial Public Class AdditionalProductItem
        
        Public ProductId As String
        
        Public UsageType As AdditionalProductUsageEnum
        
        Public Quantity As Integer
        
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum AdditionalProductUsageEnum
        
        Mandatory
        
        [Optional]
        
        Recommended
        
    End Enum
End Namespace
