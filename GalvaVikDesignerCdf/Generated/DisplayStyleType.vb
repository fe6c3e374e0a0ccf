' Declares an XML-serializable enum with a single member, Image, written to XML under that name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum DisplayStyleType
    
    '''<remarks/>
    Image
End Enum
End Namespace
