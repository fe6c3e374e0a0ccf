Imports System.Xml

''' <summary>
''' Edits the &lt;configuration&gt;&lt;appSettings&gt;&lt;add key="" value=""/&gt; entries of one file
''' (Designer.config, a theme's Defaults.xml). Changes stay in memory until Save.
''' </summary>
Public Class AppSettingsEditor

    Private ReadOnly _filePath As String
    Private ReadOnly _doc As XmlDocument

    Public Sub New(ByVal filePath As String)
        _filePath = filePath
        _doc = New XmlDocument
        _doc.Load(filePath)
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property

    ''' <summary>
    ''' The entry with this key (compared exactly), or Nothing when absent.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As AppSettingsItem
        Get
            For Each el As XmlElement In _doc.SelectNodes("/configuration/appSettings/add")
                If el.GetAttribute("key") = key Then
                    Return New AppSettingsItem(el)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal item As AppSettingsItem)
        item.Element.ParentNode.RemoveChild(item.Element)
    End Sub

    Public Sub Add(ByVal key As String, ByVal value As String)
        Dim el As XmlElement = _doc.CreateElement("add")
        el.SetAttribute("key", key)
        el.SetAttribute("value", value)
        _doc.SelectSingleNode("/configuration/appSettings").AppendChild(el)
    End Sub

    Public Sub Save()
        SharedUtils.WriteXmlFile(_filePath, _doc)
    End Sub
End Class

''' <summary>
''' One appSettings entry of the editor's document.
''' </summary>
Public Class AppSettingsItem
    Friend ReadOnly Element As XmlElement

    Friend Sub New(ByVal element As XmlElement)
        Me.Element = element
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return Element.GetAttribute("value")
        End Get
    End Property
End Class
