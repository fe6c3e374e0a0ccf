' Declares an XML-serializable choice among ResourceReference, InlineUnencoded and
' InlineHtmlEncoded, each written to XML by its member name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum PassThroughValueType
    
    '''<remarks/>
    ResourceReference
    
    '''<remarks/>
    InlineUnencoded
    
    '''<remarks/>
    InlineHtmlEncoded
End Enum
End Namespace
