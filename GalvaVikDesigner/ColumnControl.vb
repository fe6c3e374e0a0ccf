Imports System.Xml.Serialization

''' <summary>
''' One cell of a layout row: its markup (with GEN: tags) and its HTML attributes. RowSpan and
''' CellSpan read and write the "rowspan" and "colspan" attributes; a span of 1 has no attribute.
''' </summary>
Public Class ColumnControl
    <XmlArrayItem("Attribute")> Public CellAttributes() As AttributeType
    Public Value As String

    <XmlIgnore()> Public Property RowSpan() As Integer
        Get
            Return AttributeType.GetAttributeIntValue(CellAttributes, "rowspan", 1)
        End Get
        Set(ByVal value As Integer)
            SetSpan("rowspan", value)
        End Set
    End Property

    <XmlIgnore()> Public Property CellSpan() As Integer
        Get
            Return AttributeType.GetAttributeIntValue(CellAttributes, "colspan", 1)
        End Get
        Set(ByVal value As Integer)
            SetSpan("colspan", value)
        End Set
    End Property

    Private Sub SetSpan(ByVal name As String, ByVal span As Integer)
        If span > 1 Then
            AttributeType.AddOrUpdateAttribute(CellAttributes, name, span.ToString())
        Else
            AttributeType.RemoveAttribute(CellAttributes, name)
        End If
    End Sub

    Public Function ClonedAttributes() As AttributeType()
        Return AttributeType.Clone(CellAttributes)
    End Function
End Class
