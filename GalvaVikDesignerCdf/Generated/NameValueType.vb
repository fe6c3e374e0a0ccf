Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' A named text value: a compositor attribute, a record info value, a where-clause entry or a
''' SpecifiedItems entry (a plain text entry has no Name).
    ''' A Value of Nothing is not written and reads back as Nothing.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class NameValueType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Value() As String
End Class
End Namespace
