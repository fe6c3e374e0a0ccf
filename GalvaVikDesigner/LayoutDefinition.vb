Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' A layout file: one DataLayout per section, stored in the XML form XmlSerializer gives this class.
''' </summary>
Public Class LayoutDefinition
    <XmlElement("DataLayout")> Public DataLayout() As DataLayout

    Public Shared Function GetFromXML(ByVal path As String) As LayoutDefinition
        Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
            Return DirectCast(New XmlSerializer(GetType(LayoutDefinition)).Deserialize(stream), LayoutDefinition)
        End Using
    End Function
End Class
