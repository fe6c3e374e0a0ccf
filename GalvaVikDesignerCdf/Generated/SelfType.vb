Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' The definition's own attributes. Strings left Nothing are not written; Type and ReadOnly
    ''' are always written.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class SelfType

    '''<remarks/>
    Public Property Name() As String

    '''<remarks/>
    Public Property Type() As ComponentType

    '''<remarks/>
    Public Property DisplayName() As String

    '''<remarks/>
    Public Property Layout() As String

    '''<remarks/>
    Public Property Description() As String

    '''<remarks/>
    Public Property GenerateDirectory() As String

    '''<remarks/>
    Public Property MenuType() As String

    '''<remarks/>
    Public Property MenuOrientation() As String

    '''<remarks/>
    Public Property MasterLayout() As String

    '''<remarks/>
    Public Property GenClassInterfaces() As String

    '''<remarks/>
    Public Property GenClassConstructorCode() As String

    '''<remarks/>
    Public Property GenClassCustomCode() As String

    '''<remarks/>
    Public Property GenClassCustomCodeInSec1() As String

    '''<remarks/>
    Public Property [ReadOnly]() As Boolean

    '''<remarks/>
    Public Property LoginRequired() As String

    '''<remarks/>
    Public Property CheckSum() As String

    '''<remarks/>
    Public Property MenuFileToHilite() As String

    '''<remarks/>
    Public Property MenuHiliteItem() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("EventBinding", IsNullable:=False)> _
    Public Property EventBindings() As EventBindingType()
End Class
End Namespace
