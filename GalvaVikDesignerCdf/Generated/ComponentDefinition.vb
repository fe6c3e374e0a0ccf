Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization

Namespace Generated
    ''' <summary>
    ''' Root of a component definition file, read and written by XmlSerializer and checked against
    ''' Designer/XML/CdfSchema.xsd. PageDefinition and LayoutDefinition hold their text as the
    ''' program stores it: text wrapped in "&lt;![CDATA[" and "]]&gt;" is written as a CDATA section
    ''' and read back wrapped again, any other text is written as escaped element text.
    ''' </summary>
    <System.SerializableAttribute(), System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer"), _
     System.Xml.Serialization.XmlRootAttribute("ComponentDefinition", Namespace:="http://www.galvavik.com/designer", IsNullable:=False)> _
Public Class ComponentDefinition

    '''<remarks/>
    Public Property Generator() As String

    '''<remarks/>
    Public Property Version() As String

    '''<remarks/>
    Public Property Self() As SelfType

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Component", IsNullable:=False)> _
    Public Property ComposedOf() As ContainedComponentType()

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property PageDefinition() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property LayoutDefinition() As String

    ''' <summary>The serialized form of PageDefinition.</summary>
    <System.Xml.Serialization.XmlAnyElementAttribute("PageDefinition", Namespace:="http://www.galvavik.com/designer"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property PageDefinitionElement() As XmlElement
        Get
            Return ToElement("PageDefinition", PageDefinition)
        End Get
        Set(ByVal value As XmlElement)
            PageDefinition = FromElement(value)
        End Set
    End Property

    ''' <summary>The serialized form of LayoutDefinition.</summary>
    <System.Xml.Serialization.XmlAnyElementAttribute("LayoutDefinition", Namespace:="http://www.galvavik.com/designer"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Property LayoutDefinitionElement() As XmlElement
        Get
            Return ToElement("LayoutDefinition", LayoutDefinition)
        End Get
        Set(ByVal value As XmlElement)
            LayoutDefinition = FromElement(value)
        End Set
    End Property

    Private Const CdataStart As String = "<![CDATA["
    Private Const CdataEnd As String = "]]>"

    Private Shared Function ToElement(ByVal name As String, ByVal text As String) As XmlElement
        If text Is Nothing Then Return Nothing
        Dim doc As New XmlDocument
        Dim result As XmlElement = doc.CreateElement(name, "http://www.galvavik.com/designer")
        If text.StartsWith(CdataStart, StringComparison.Ordinal) AndAlso text.EndsWith(CdataEnd, StringComparison.Ordinal) Then
            result.AppendChild(doc.CreateCDataSection(text.Substring(CdataStart.Length, text.Length - CdataStart.Length - CdataEnd.Length)))
        ElseIf text <> "" Then
            result.AppendChild(doc.CreateTextNode(text))
        End If
        Return result
    End Function

    ' A CDATA section that holds "]]>" is written as two sections, so all child nodes are joined.
    Private Shared Function FromElement(ByVal element As XmlElement) As String
        If element Is Nothing Then Return Nothing
        Dim text As New System.Text.StringBuilder()
        Dim isCdata As Boolean = False
        For Each node As XmlNode In element.ChildNodes
            text.Append(node.Value)
            isCdata = isCdata OrElse TypeOf node Is XmlCDataSection
        Next
        If isCdata Then Return CdataStart & text.ToString() & CdataEnd
        Return text.ToString()
    End Function
End Class
End Namespace
