''' <summary>
''' Holds a described numeric range for XmlSerializer, where min and max are written as attributes
''' and description as an element. Each bound has a matching Specified flag that is never serialized
''' itself. It follows the serializer's convention: the bound is written only when its flag is True,
''' and the flag is set when the bound is read from XML. Since an unset Double is 0, the flags are
''' the only way to tell a missing bound from a bound of zero.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class ValueRange

    Private descriptionField As String

    Private minField As Double

    Private minFieldSpecified As Boolean

    Private maxField As Double

    Private maxFieldSpecified As Boolean

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property min() As Double
        Get
            Return Me.minField
        End Get
        Set(ByVal value As Double)
            Me.minField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property minSpecified() As Boolean
        Get
            Return Me.minFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.minFieldSpecified = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property max() As Double
        Get
            Return Me.maxField
        End Get
        Set(ByVal value As Double)
            Me.maxField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property maxSpecified() As Boolean
        Get
            Return Me.maxFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.maxFieldSpecified = value
        End Set
    End Property
End Class
