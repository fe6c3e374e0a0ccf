' Declares an XML-serializable scope choice, AllPages or CurrentPage, stored in XML by member
' name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum FieldStatisticScope
    
    '''<remarks/>
    AllPages
    
    '''<remarks/>
    CurrentPage
End Enum
End Namespace
