Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' Parses a cell's markup (HTML with gen: and asp: tags) into a tree of Tags, finds the gen:
    ''' and asp: tags in it, edits it, and writes it back out. Each Parse replaces the tree.
    ''' </summary>
    Public Class ASPXParser

        Private _root As Document

        Public Sub New()
            _root = New Document("", Me)
        End Sub

        Public Sub Parse(ByVal s As String)
            _root = New Document(s, Me)
        End Sub

        Public Function GetRoot() As Tag
            Return _root
        End Function

        ''' <summary>The gen: and asp: tags not inside another gen: or asp: tag, in document order.</summary>
        Public ReadOnly Property GenAndAspInCurrentDomLevel() As ArrayList
            Get
                Dim result As New ArrayList
                _root.CollectGenAndAsp(result, False)
                Return result
            End Get
        End Property

        ''' <summary>Every gen: and asp: tag, at any depth, in document order.</summary>
        Public ReadOnly Property GenAndAspInAllDomLevel() As ArrayList
            Get
                Dim result As New ArrayList
                _root.CollectGenAndAsp(result, True)
                Return result
            End Get
        End Property

        ''' <summary>The gen: and asp: tags at any depth below tag, not tag itself.</summary>
        Public Function GetAllGenOrASPXTags(ByVal tag As Tag) As ArrayList
            Dim result As New ArrayList
            tag.CollectGenAndAsp(result, True)
            Return result
        End Function

        ''' <summary>The gen: or asp: tag with this identifier followed by the ones below it; empty when there is none.</summary>
        Public Function GetAllGenOrAspxTagsFromParent(ByVal id As String) As ArrayList
            Dim result As New ArrayList
            Dim parentTag As Tag = GetTagById(id)
            If parentTag IsNot Nothing Then
                result.Add(parentTag)
                parentTag.CollectGenAndAsp(result, True)
            End If
            Return result
        End Function

        ''' <summary>The first gen: or asp: tag whose identifier is id, or Nothing.</summary>
        Public Function GetTagById(ByVal id As String) As Tag
            If String.IsNullOrEmpty(id) Then Return Nothing
            For Each t As Tag In GenAndAspInAllDomLevel
                If t.Identifier = id Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Takes the tag out of the tree. With removeChildTags its content goes with it; otherwise
        ''' its children take its place.
        ''' </summary>
        Public Sub Remove(ByVal tag As Tag, ByVal removeChildTags As Boolean)
            Dim parentTag As Tag = tag.Parent
            If parentTag Is Nothing Then Return
            If Not removeChildTags Then
                For Each child As Tag In tag.ChildTags.ToArrayList()
                    parentTag.ChildTags.InsertBefore(tag, child)
                Next
            End If
            parentTag.ChildTags.Items.Remove(tag)
            tag.Attach(Nothing)
        End Sub

        ''' <summary>The markup of the tree: exactly the parsed text when nothing was changed.</summary>
        Public Overrides Function ToString() As String
            Return _root.GetFullTagValueWithChild()
        End Function

    End Class

End Namespace
