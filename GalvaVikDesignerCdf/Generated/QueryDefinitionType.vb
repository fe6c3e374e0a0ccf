Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' A compositor's query definition: its table aliases and its where-clauses, each clause
    ''' written under the position it is keyed by, with its entries as name/value pairs.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class QueryDefinitionType

    '''<remarks/>
    Public Property Description() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("TableAlias", IsNullable:=False)> _
    Public Property TableAliases() As TableAliasType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("WhereClause", IsNullable:=False)> _
    Public Property WhereClauses() As WhereClauseType()
End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class TableAliasType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Table() As String
End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class WhereClauseType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Position() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Entry")> _
    Public Property Entries() As NameValueType()
End Class
End Namespace
