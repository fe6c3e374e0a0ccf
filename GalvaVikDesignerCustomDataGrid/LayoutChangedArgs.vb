''' <summary>
''' Raised after an edit: the grid's new layout. The grid also passes its current and first
''' displayed cells, which no handler reads.
''' </summary>
Public Class LayoutChangedArgs
    Inherits EventArgs

    Private _layout As DataLayout

    Public Sub New(ByVal layout As DataLayout, ByVal currentCell As DataGridViewCell, ByVal firstDisplayedCell As DataGridViewCell)
        _layout = layout
    End Sub

    Public ReadOnly Property Layout() As DataLayout
        Get
            Return _layout
        End Get
    End Property

End Class
