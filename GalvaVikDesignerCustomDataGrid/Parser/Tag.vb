Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' One node of a cell's markup: an element (plain HTML, gen: or asp:), a run of text, a comment,
    ''' a server code block (&lt;% %&gt;), a declaration, or an end tag that closes nothing. Each node
    ''' keeps its own source text, so writing the tree out gives back the markup exactly.
    ''' </summary>
    Public Class Tag

        Friend Enum NodeKind
            Document
            Element
            Text
            Other
        End Enum

        Friend ReadOnly Kind As NodeKind
        Private ReadOnly _name As String
        ' Source text of the node itself: the start tag of an element, the whole text otherwise.
        Private ReadOnly _value As String
        ' Source text of the element's end tag; "" when it has none or closes implicitly.
        Friend EndText As String = ""
        Private ReadOnly _attributes As Dictionary(Of String, String)
        Private _parent As Tag
        Private _parser As ASPXParser
        Private ReadOnly _childTags As TagCollection

        Friend Sub New(ByVal kind As NodeKind, ByVal name As String, ByVal value As String, ByVal attributes As Dictionary(Of String, String), ByVal parser As ASPXParser)
            Me.Kind = kind
            _name = name
            _value = value
            _attributes = attributes
            _parser = parser
            _childTags = New TagCollection(Me)
        End Sub

        ''' <summary>The tag name as written, e.g. "gen:TabContainer"; "#text", "#comment"... for other nodes.</summary>
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>The name without its prefix: "TabContainer" for "gen:TabContainer".</summary>
        Public ReadOnly Property LocalName() As String
            Get
                Return _name.Substring(_name.IndexOf(":"c) + 1)
            End Get
        End Property

        ''' <summary>The node's own source text: the start tag of an element, the text of the other nodes.</summary>
        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Parent() As Tag
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property ChildTags() As TagCollection
            Get
                Return _childTags
            End Get
        End Property

        ''' <summary>The parser whose tree holds this node.</summary>
        Public ReadOnly Property Parser() As ASPXParser
            Get
                Return _parser
            End Get
        End Property

        ''' <summary>True for elements with the gen: or asp: prefix, in any case.</summary>
        Friend ReadOnly Property IsGenOrAsp() As Boolean
            Get
                If Kind <> NodeKind.Element Then Return False
                Return _name.StartsWith("gen:", StringComparison.OrdinalIgnoreCase) OrElse _name.StartsWith("asp:", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        ''' <summary>
        ''' The attribute's value without its quotes, "" when the attribute is absent. Names are
        ''' compared without regard to case, as in HTML.
        ''' </summary>
        Public Function GetAttribute(ByVal name As String) As String
            Dim attributeValue As String = Nothing
            If _attributes Is Nothing OrElse Not _attributes.TryGetValue(name, attributeValue) Then Return ""
            Return attributeValue
        End Function

        ''' <summary>
        ''' The ID or Name of a gen: or asp: tag, the text the grid shows for it. asp: controls are
        ''' named by ID, gen: tags by Name; each falls back on the other. "" for any other node.
        ''' </summary>
        Public ReadOnly Property Identifier() As String
            Get
                If Not IsGenOrAsp Then Return ""
                Dim first As String = "Name", second As String = "ID"
                If _name.StartsWith("asp:", StringComparison.OrdinalIgnoreCase) Then
                    first = "ID"
                    second = "Name"
                End If
                If GetAttribute(first) <> "" Then Return GetAttribute(first)
                Return GetAttribute(second)
            End Get
        End Property

        Public ReadOnly Property HasIdentifier() As Boolean
            Get
                Return Identifier <> ""
            End Get
        End Property

        Public Function GetNextSibling() As Tag
            Return GetSibling(1)
        End Function

        Public Function GetPrevSibling() As Tag
            Return GetSibling(-1)
        End Function

        Private Function GetSibling(ByVal offset As Integer) As Tag
            If _parent Is Nothing Then Return Nothing
            Dim index As Integer = _parent.ChildTags.Items.IndexOf(Me) + offset
            If index < 0 OrElse index >= _parent.ChildTags.Items.Count Then Return Nothing
            Return _parent.ChildTags.Items(index)
        End Function

        ''' <summary>The node's markup as it stands: start tag, children and end tag.</summary>
        Public Function GetFullTagValueWithChild() As String
            Dim sb As New System.Text.StringBuilder()
            AppendMarkup(sb)
            Return sb.ToString()
        End Function

        Private Sub AppendMarkup(ByVal sb As System.Text.StringBuilder)
            sb.Append(_value)
            For Each child As Tag In _childTags.Items
                child.AppendMarkup(sb)
            Next
            sb.Append(EndText)
        End Sub

        ''' <summary>Hangs the node under a new parent (Nothing detaches it), and its subtree under that parent's parser.</summary>
        Friend Sub Attach(ByVal parent As Tag)
            _parent = parent
            If parent IsNot Nothing Then SetParser(parent._parser)
        End Sub

        Private Sub SetParser(ByVal parser As ASPXParser)
            _parser = parser
            For Each child As Tag In _childTags.Items
                child.SetParser(parser)
            Next
        End Sub

        ''' <summary>The gen: and asp: tags below this node, in document order, at every level.</summary>
        Friend Sub CollectGenAndAsp(ByVal result As ArrayList, ByVal allLevels As Boolean)
            For Each child As Tag In _childTags.Items
                If child.IsGenOrAsp Then
                    result.Add(child)
                    If allLevels Then child.CollectGenAndAsp(result, True)
                Else
                    ' Plain HTML is literal content, not a control level: gen: and asp: tags inside it
                    ' belong to the level of the nearest gen: or asp: ancestor.
                    child.CollectGenAndAsp(result, allLevels)
                End If
            Next
        End Sub

    End Class

End Namespace
