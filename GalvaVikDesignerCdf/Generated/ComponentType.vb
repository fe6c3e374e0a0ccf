Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' Page is 0, so an unset field reads as Page, not Unspecified or Any. Names shared with
    ''' FieldValueStyleType have different values: ImageButton is 2 here but 11 there. XML text is
    ''' case-sensitive, so HyperLink here and Hyperlink there are different values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum ComponentType
    
    '''<remarks/>
    Page
    
    '''<remarks/>
    Master
    
    '''<remarks/>
    ImageButton
    
    '''<remarks/>
    LinkButton
    
    '''<remarks/>
    PushButton
    
    '''<remarks/>
    Any
    
    '''<remarks/>
    Button
    
    '''<remarks/>
    Footer
    
    '''<remarks/>
    Header
    
    '''<remarks/>
    Menu
    
    '''<remarks/>
    Pagination
    
    '''<remarks/>
    RangeFilter
    
    '''<remarks/>
    Search
    
    '''<remarks/>
    Table
    
    '''<remarks/>
    FieldValue
    
    '''<remarks/>
    CategoryFilter
    
    '''<remarks/>
    DateFilter
    
    '''<remarks/>
    FieldFilter
    
    '''<remarks/>
    FieldSort
    
    '''<remarks/>
    SearchFilter
    
    '''<remarks/>
    SubCategoryFilter
    
    '''<remarks/>
    Html
    
    '''<remarks/>
    HyperLink
    
    '''<remarks/>
    Image
    
    '''<remarks/>
    Label
    
    '''<remarks/>
    Literal
    
    '''<remarks/>
    Text
    
    '''<remarks/>
    Record
    
    '''<remarks/>
    FieldStatistic
    
    '''<remarks/>
    TableStatistic
    
    '''<remarks/>
    Unspecified
    
    '''<remarks/>
    Selection
    
    '''<remarks/>
    UserControl
    
    '''<remarks/>
    FieldLabel
    
    '''<remarks/>
    PagingControl
    
    '''<remarks/>
    ParameterBinding
    
    '''<remarks/>
    TextBox
    
    '''<remarks/>
    TabContainer
    
    '''<remarks/>
    TabPanel
    
    '''<remarks/>
    UpdatePanel
End Enum
End Namespace
