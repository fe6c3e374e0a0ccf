' Declares two XML-serializable enums: the sources an operand value can come from, and the
' operators a query condition can use. Operators marked with XmlEnum appear in XML as their symbol
' rather than their member name.
Option Strict Off
Option Explicit On

Namespace Generated
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum OperandValueType
    
    '''<remarks/>
    FieldReference
    
    '''<remarks/>
    QueryString
    
    '''<remarks/>
    Constant
    
    '''<remarks/>
    BuiltInFunction
    
    '''<remarks/>
    CustomFunction
    
    '''<remarks/>
    CurrentRow
End Enum

    ''' <summary>
    ''' In XML, Item is "=", Item1 "&gt;", Item2 "!=", Item3 "&gt;=", Item4 "&lt;", Item5 "&lt;=",
    ''' null1 "!null", like1 "!like" and contains1 "!contains"; lessThan, lessThanOrEqualTo, null,
    ''' like, startsWith, endsWith and contains are written by name. Example: an XML value "!="
    ''' reads back as Item2.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Enum QueryOperatorType
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("=")> _
    [Item]
    
    '''<remarks/>
    lessThan
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute(">")> _
    Item1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("!=")> _
    [Item2]
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute(">=")> _
    Item3
    
    '''<remarks/>
    [null]
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("!null")> _
    [null1]
    
    '''<remarks/>
    [like]
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("!like")> _
    [like1]
    
    '''<remarks/>
    startsWith
    
    '''<remarks/>
    endsWith
    
    '''<remarks/>
    contains
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("!contains")> _
    contains1
    
    '''<remarks/>
    lessThanOrEqualTo
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("<")> _
    Item4
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("<=")> _
    Item5
End Enum
End Namespace
