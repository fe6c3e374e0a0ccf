Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One event binding: the control that raises the event and the control that consumes it.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class EventBindingType

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Producer() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Consumer() As String
End Class
End Namespace
