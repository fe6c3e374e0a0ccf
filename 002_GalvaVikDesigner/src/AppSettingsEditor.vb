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
        _doc.XmlResolver = Nothing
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
            Dim el As XmlElement = FindElement(key)
            If el Is Nothing Then Return Nothing
            Return New AppSettingsItem(key, el.GetAttribute("value"))
        End Get
    End Property

    Public Sub Remove(ByVal item As AppSettingsItem)
        Dim el As XmlElement = FindElement(item.Key)
        If Not el Is Nothing Then
            el.ParentNode.RemoveChild(el)
        End If
    End Sub

    Public Sub Add(ByVal key As String, ByVal value As String)
        Dim el As XmlElement = _doc.CreateElement("add")
        el.SetAttribute("key", key)
        el.SetAttribute("value", value)
        AppSettingsNode(True).AppendChild(el)
    End Sub

    Public Sub Save()
        SharedUtils.WriteXmlFile(_filePath, _doc)
    End Sub

    Private Function AppSettingsNode(ByVal create As Boolean) As XmlElement
        Dim node As XmlElement = CType(_doc.SelectSingleNode("/configuration/appSettings"), XmlElement)
        If node Is Nothing AndAlso create Then
            Dim root As XmlElement = _doc.DocumentElement
            If root Is Nothing Then
                root = _doc.CreateElement("configuration")
                _doc.AppendChild(root)
            End If
            node = _doc.CreateElement("appSettings")
            root.AppendChild(node)
        End If
        Return node
    End Function

    Private Function FindElement(ByVal key As String) As XmlElement
        Dim node As XmlElement = AppSettingsNode(False)
        If node Is Nothing Then Return Nothing
        For Each el As XmlNode In node.ChildNodes
            If el.NodeType = XmlNodeType.Element AndAlso el.Name = "add" AndAlso CType(el, XmlElement).GetAttribute("key") = key Then
                Return CType(el, XmlElement)
            End If
        Next
        Return Nothing
    End Function
End Class

''' <summary>
''' One appSettings entry as read from the file.
''' </summary>
Public Class AppSettingsItem
    Private ReadOnly _key As String
    Private ReadOnly _value As String

    Friend Sub New(ByVal key As String, ByVal value As String)
        _key = key
        _value = value
    End Sub

    Friend ReadOnly Property Key() As String
        Get
            Return _key
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property
End Class
