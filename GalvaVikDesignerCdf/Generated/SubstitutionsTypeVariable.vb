Option Strict Off
Option Explicit On

Namespace Generated
    ''' <summary>
    ''' One substitution variable of a compositor (a Variable element of its Substitutions).
    ''' Server, Database and Table are set for a variable that refers to a table; Filevalue holds
    ''' the full path of a file bound to the variable.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.galvavik.com/designer")> _
Public Class SubstitutionsTypeVariable

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Type() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Value() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Server() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Database() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Table() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Filevalue() As String
End Class
End Namespace
