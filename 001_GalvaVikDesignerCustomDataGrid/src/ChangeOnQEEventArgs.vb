''' <summary>
''' Raised by the cell editor when an edit changes the gen: or asp: tags of a cell: the tags the
''' edit removed and the tags it added (ArrayLists of GalvaVik.Parser.Tag, either may be empty).
''' </summary>
Public Class ChangeOnQEEventArgs
    Inherits EventArgs

    Private _removedTags As ArrayList
    Private _addedTags As ArrayList

    Public Sub New(ByVal removedTags As ArrayList, ByVal addedTags As ArrayList)
        _removedTags = removedTags
        _addedTags = addedTags
    End Sub

    Public ReadOnly Property RemovedTags() As ArrayList
        Get
            Return _removedTags
        End Get
    End Property

    Public ReadOnly Property AddedTags() As ArrayList
        Get
            Return _addedTags
        End Get
    End Property

End Class
