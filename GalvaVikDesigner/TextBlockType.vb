Imports System.Xml.Serialization

''' <summary>
''' Free markup written before (Prolog) or after (Epilog) the table of a DataLayout.
''' </summary>
Public Class TextBlockType
    <XmlText()> Public Value As String = ""
End Class
