' Declares ten pagination items, from CurrentPage and NextPage to TotalItems and TotalPages, as an
' XML-serializable enum written by member name, with values numbered from 0 in the order listed.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum PaginationType
    
    '''<remarks/>
    CurrentPage
    
    '''<remarks/>
    FirstItem
    
    '''<remarks/>
    FirstPage
    
    '''<remarks/>
    LastItem
    
    '''<remarks/>
    LastPage
    
    '''<remarks/>
    NextPage
    
    '''<remarks/>
    PageSize
    
    '''<remarks/>
    PreviousPage
    
    '''<remarks/>
    TotalItems
    
    '''<remarks/>
    TotalPages
End Enum
End Namespace
