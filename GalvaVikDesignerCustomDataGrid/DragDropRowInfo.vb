''' <summary>
''' Whole rows being dragged by their headers: the rows, and the gap they would be dropped into
''' (RowIndexToDrop: they go above that row, RowCount means below the last one; -1 while there is
''' no valid target). The row the mouse grabbed keeps its place among the dragged rows.
''' </summary>
Public Class DragDropRowInfo

    Private _grid As Grid
    Private _draggedRows As ArrayList
    Private _rowIndexToDrop As Integer = -1
    Private _grabbedOffset As Integer = 0

    Public Sub New(ByVal grid As Grid, ByVal rows As ArrayList, ByVal startHit As DataGridView.HitTestInfo)
        _grid = grid
        _draggedRows = rows
        ' Offset of the grabbed row from the first dragged row, when it is one of them.
        If startHit IsNot Nothing AndAlso rows.Count > 0 Then
            Dim offset As Integer = startHit.RowIndex - DirectCast(rows(0), GridRow).Index
            If offset >= 0 AndAlso offset < rows.Count Then
                _grabbedOffset = offset
            End If
        End If
    End Sub

    Public ReadOnly Property DraggedRows() As ArrayList
        Get
            Return _draggedRows
        End Get
    End Property

    Public Property RowIndexToDrop() As Integer
        Get
            Return _rowIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _rowIndexToDrop = value
        End Set
    End Property

    ''' <summary>
    ''' A hit test on the header of the row the grabbed row became, given the first row of the
    ''' dropped block, the start point for the next drag.
    ''' </summary>
    Public Function GetSelectStartInfoAfterDrop(ByVal firstDroppedRow As GridRow) As DataGridView.HitTestInfo
        Dim rect As Rectangle = _grid.GetCellDisplayRectangle(-1, firstDroppedRow.Index + _grabbedOffset, True)
        Return _grid.HitTest(rect.X, rect.Y)
    End Function

End Class
