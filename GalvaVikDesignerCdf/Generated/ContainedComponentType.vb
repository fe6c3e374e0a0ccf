Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One compositor: its Name, every other attribute as a name/value pair, and the pieces a
    ''' ComponentAttributeGroup holds besides. A list left Nothing is not written.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class ContainedComponentType

    '''<remarks/>
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Attribute", IsNullable:=False)> _
    Public Property Attributes() As NameValueType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Item", IsNullable:=False)> _
    Public Property SpecifiedItems() As NameValueType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("PassThroughValue", IsNullable:=False)> _
    Public Property PassThroughValues() As PassThroughAttributeType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("RecordInfoValue", IsNullable:=False)> _
    Public Property RecordInfo() As NameValueType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Query", IsNullable:=False)> _
    Public Property Querys() As QueryType()

    '''<remarks/>
    Public Property QueryDefinition() As QueryDefinitionType

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("EventBinding", IsNullable:=False)> _
    Public Property EventBindings() As EventBindingType()

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Variable", IsNullable:=False)> _
    Public Property Substitutions() As SubstitutionsTypeVariable()
End Class
End Namespace
