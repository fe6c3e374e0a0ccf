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
        ''' Puts newTag just before existing, one of these children, taking it out of the tree it
        ''' came from.
        ''' </summary>
        Public Sub InsertBefore(ByVal existing As Tag, ByVal newTag As Tag)
            If newTag.Parent IsNot Nothing Then newTag.Parent.ChildTags.Items.Remove(newTag)
            Items.Insert(Items.IndexOf(existing), newTag)
            newTag.Attach(_owner)
        End Sub

        Friend Sub Add(ByVal newTag As Tag)
            Items.Add(newTag)
            newTag.Attach(_owner)
        End Sub

    End Class

End Namespace
