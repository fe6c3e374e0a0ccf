''' <summary>
''' Reports what left the grid: the gen: and asp: tags removed from it and the attribute ids it
''' released. Either list may be Nothing or empty.
''' </summary>
Public Class RemoveFromGridEventArgs
    Inherits EventArgs

    Private _tags As ArrayList
    Private _ids As ArrayList

    Public Sub New(ByVal tags As ArrayList, ByVal ids As ArrayList)
        _tags = tags
        _ids = ids
    End Sub

    Public ReadOnly Property Tags() As ArrayList
        Get
            Return _tags
        End Get
    End Property

    Public ReadOnly Property Ids() As ArrayList
        Get
            Return _ids
        End Get
    End Property

End Class
