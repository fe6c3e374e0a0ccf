' Lists fifteen control styles, such as CheckBox, DropDownList, TextBox and FileUpload, as an
' XML-serializable enum. None has an XmlEnum override, so each is written to XML by its member
' name, and the integer values run from 0 in the order declared.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum FieldValueStyleType
    
    '''<remarks/>
    CheckBox
    
    '''<remarks/>
    DropDownList
    
    '''<remarks/>
    Hyperlink
    
    '''<remarks/>
    Label
    
    '''<remarks/>
    RadioButton
    
    '''<remarks/>
    RadioButtonList
    
    '''<remarks/>
    TextBox
    
    '''<remarks/>
    Literal
    
    '''<remarks/>
    Image
    
    '''<remarks/>
    FileUpload
    
    '''<remarks/>
    FileDownload
    
    '''<remarks/>
    ImageButton
    
    '''<remarks/>
    LinkButton
    
    '''<remarks/>
    PushButton
    
    '''<remarks/>
    ListBox
End Enum
End Namespace
