''' <summary>
''' Whole columns being dragged by their headers: the columns, and the gap they would be dropped
''' into (ColumnIndexToDrop: they go left of that column, ColumnCount means right of the last one;
''' -1 while there is no valid target). The column the mouse grabbed keeps its place among the
''' dragged columns.
''' </summary>
Public Class DragDropColumnInfo

    Private _grid As Grid
    Private _draggedColumns As ArrayList
    Private _columnIndexToDrop As Integer = -1
    Private _grabbedOffset As Integer = 0

    Public Sub New(ByVal grid As Grid, ByVal columns As ArrayList, ByVal startHit As DataGridView.HitTestInfo)
        _grid = grid
        _draggedColumns = columns
        ' Offset of the grabbed column from the first dragged column, when it is one of them.
        If startHit IsNot Nothing AndAlso columns.Count > 0 Then
            Dim offset As Integer = startHit.ColumnIndex - DirectCast(columns(0), GridColumn).Index
            If offset >= 0 AndAlso offset < columns.Count Then
                _grabbedOffset = offset
            End If
        End If
    End Sub

    Public ReadOnly Property DraggedColumns() As ArrayList
        Get
            Return _draggedColumns
        End Get
    End Property

    Public Property ColumnIndexToDrop() As Integer
        Get
            Return _columnIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _columnIndexToDrop = value
        End Set
    End Property

    ''' <summary>
    ''' A hit test on the header of the column the grabbed column became, given the first column of
    ''' the dropped block, the start point for the next drag.
    ''' </summary>
    Public Function GetSelectStartInfoAfterDrop(ByVal firstDroppedColumn As GridColumn) As DataGridView.HitTestInfo
        Dim rect As Rectangle = _grid.GetCellDisplayRectangle(firstDroppedColumn.Index + _grabbedOffset, -1, True)
        Return _grid.HitTest(rect.X, rect.Y)
    End Function

End Class
