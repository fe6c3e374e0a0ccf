Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One query of a compositor: a foreign key joining a table field (left) to a control (right).
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class QueryType

    '''<remarks/>
    Public Property ForeignKeyName() As String

    '''<remarks/>
    Public Property LeftQueryContent() As QueryContentType

    '''<remarks/>
    Public Property RightQueryContent() As QueryContentType
End Class

    '''<remarks/>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class QueryContentType

    '''<remarks/>
    Public Property Type() As QueryContentTypeType

    '''<remarks/>
    Public Property Prefix() As String

    '''<remarks/>
    Public Property Suffix() As String
End Class
End Namespace
