Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One entry of a field value's SpecifiedItems list: a plain text entry has only Value, a
    ''' name/value entry has both.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class SpecifiedItemType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Value() As String
End Class
End Namespace
