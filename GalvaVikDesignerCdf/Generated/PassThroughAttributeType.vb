Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One passthrough value. Type is written only when TypeSpecified is True; an untyped value
    ''' (an empty type in the program) has no Type.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class PassThroughAttributeType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Value() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Type() As PassThroughValueType

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property TypeSpecified() As Boolean
End Class
End Namespace
