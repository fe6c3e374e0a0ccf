' Declares an XML-serializable content kind, Control, TableField or Unknown, written to XML by
' member name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum QueryContentTypeType
    
    '''<remarks/>
    Control
    
    '''<remarks/>
    TableField
    
    '''<remarks/>
    Unknown
End Enum
End Namespace
