' Declares a three-way choice, Default, Yes or No, that XML serialization reads and writes by
' member name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum CompareDFKAType
    
    '''<remarks/>
    [Default]
    
    '''<remarks/>
    Yes
    
    '''<remarks/>
    No
End Enum
End Namespace
