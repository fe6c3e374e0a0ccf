Namespace Global.GalvaVik.Parser

    ''' <summary>The child nodes of a Tag, in document order.</summary>
    Public Class TagCollection

        Private ReadOnly _owner As Tag
        Friend ReadOnly Items As New List(Of Tag)

        Friend Sub New(ByVal owner As Tag)
            _owner = owner
        End Sub

        ''' <summary>A copy of the children, so the tree can change while the list is walked.</summary>
        Public Function ToArrayList() As ArrayList
            Return New ArrayList(Items)
        End Function

        ''' <summary>
        ''' Puts newTag just before existing, taking it out of the tree it came from. With existing
        ''' Nothing it goes last.
        ''' </summary>
        Public Sub InsertBefore(ByVal existing As Tag, ByVal newTag As Tag)
            Dim index As Integer = Items.Count
            If existing IsNot Nothing Then
                index = Items.IndexOf(existing)
                If index < 0 Then Throw New ArgumentException("The tag to insert before is not a child of this tag.", "existing")
            End If
            If newTag.Parent IsNot Nothing Then
                If newTag.Parent Is _owner AndAlso Items.IndexOf(newTag) < index Then index -= 1
                newTag.Parent.ChildTags.Items.Remove(newTag)
            End If
            Items.Insert(index, newTag)
            newTag.Attach(_owner)
        End Sub

        Friend Sub Add(ByVal newTag As Tag)
            Items.Add(newTag)
            newTag.Attach(_owner)
        End Sub

    End Class

End Namespace
