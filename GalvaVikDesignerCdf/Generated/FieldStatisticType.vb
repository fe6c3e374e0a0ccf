' Declares an XML-serializable enum whose only member, Sum, is written to XML as that name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum FieldStatisticType
    
    '''<remarks/>
    Sum
End Enum
End Namespace
