' Declares three enumerations that XmlSerializer reads and writes as member-name text, so each
' name must match the schema value exactly and renaming one changes the XML.
Option Strict On
Option Explicit On


Namespace GDTACommon
    
    ''' <summary>
    ''' Unknown is the first member and so has value zero, the default of an unset field. This enum
    ''' uses the permission schema namespace, unlike the other two.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/permission")>  _
    Public Enum UsageEnum
        
        Unknown
        
        Creation
        
        Sale
        
        Passage
        
        ServiceUsage
        
        Cancel
        
        Delete
        
        ValueChange
        
        PayLater
        
        Renewal
        
        Transfer
        
        Refund
        
        Payment
    End Enum
    
    ''' <summary>
    ''' Has no neutral member, so an unset field defaults to TimeDiscount.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum ValidationTypeEnum
        
        TimeDiscount
        
        PercentageDiscount
        
        CashDiscount
    End Enum
    
    ''' <summary>
    ''' Reordering members changes their numeric values but not their XML text.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.skidata.com/contractor/dtaservice/v9_1/common")>  _
    Public Enum ValueUnitEnum
        
        Usage
        
        Point
        
        ValuePoint
        
        Year
        
        Month
        
        Week
        
        Day
        
        Hour
        
        Minute
        
        Season
    End Enum
    
End Namespace
