Imports System.Xml.Serialization

''' <summary>
''' One layout row: the part of the table it belongs to, its HTML attributes and its cells.
''' </summary>
Public Class RowControl
    <XmlAttribute()> Public Section As RowSectionType
    <XmlArrayItem("Attribute")> Public RowAttributes() As AttributeType
    <XmlElement("Cell")> Public Cell() As ColumnControl

    Public Function ClonedAttributes() As AttributeType()
        Return AttributeType.Clone(RowAttributes)
    End Function
End Class
