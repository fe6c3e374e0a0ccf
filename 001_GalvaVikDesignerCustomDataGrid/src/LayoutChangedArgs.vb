''' <summary>
''' Raised after an edit: the grid's new layout with the current cell and the first displayed cell
''' at that moment.
''' </summary>
Public Class LayoutChangedArgs
    Inherits EventArgs

    Private _layout As DataLayout
    Private _currentCell As DataGridViewCell
    Private _firstDisplayedCell As DataGridViewCell

    Public Sub New(ByVal layout As DataLayout, ByVal currentCell As DataGridViewCell, ByVal firstDisplayedCell As DataGridViewCell)
        _layout = layout
        _currentCell = currentCell
        _firstDisplayedCell = firstDisplayedCell
    End Sub

    Public ReadOnly Property Layout() As DataLayout
        Get
            Return _layout
        End Get
    End Property

    Public ReadOnly Property CurrentCell() As DataGridViewCell
        Get
            Return _currentCell
        End Get
    End Property

    Public ReadOnly Property FirstDisplayedCell() As DataGridViewCell
        Get
            Return _firstDisplayedCell
        End Get
    End Property

End Class
