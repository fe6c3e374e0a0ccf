''' <summary>
''' A block of cells being dragged inside the grid: where it comes from (its top-left cell and
''' size), its content as a layout, and where it would land (the ToDrop indexes, -1 while there is
''' no valid target). The cell grabbed by the mouse keeps its place inside the block, so after the
''' drop it is the cell at the same offset from the block's new top-left corner.
''' </summary>
Public Class DragDropCellInfo

    Private _grid As Grid
    Private _draggedLayout As DataLayout
    Private _topRowIndexDragging As Integer
    Private _leftColumnIndexDragging As Integer
    Private _draggingRowSize As Integer
    Private _draggingColumnSize As Integer
    Private _startHit As DataGridView.HitTestInfo

    Private _topRowIndexToDrop As Integer = -1
    Private _bottomRowIndexToDrop As Integer = -1
    Private _leftColumnIndexToDrop As Integer = -1
    Private _rightColumnIndexToDrop As Integer = -1

    Public Sub New(ByVal grid As Grid, ByVal draggedLayout As DataLayout, ByVal rowIndex As Integer, ByVal columnIndex As Integer, _
                   ByVal rowCount As Integer, ByVal columnCount As Integer, ByVal startHit As DataGridView.HitTestInfo)
        _grid = grid
        _draggedLayout = draggedLayout
        _topRowIndexDragging = rowIndex
        _leftColumnIndexDragging = columnIndex
        _draggingRowSize = rowCount
        _draggingColumnSize = columnCount
        _startHit = startHit
    End Sub

    Public ReadOnly Property DraggedLayout() As DataLayout
        Get
            Return _draggedLayout
        End Get
    End Property

    Public ReadOnly Property TopRowIndexDragging() As Integer
        Get
            Return _topRowIndexDragging
        End Get
    End Property

    Public ReadOnly Property LeftColumnIndexDragging() As Integer
        Get
            Return _leftColumnIndexDragging
        End Get
    End Property

    Public ReadOnly Property DraggingRowSize() As Integer
        Get
            Return _draggingRowSize
        End Get
    End Property

    Public ReadOnly Property DraggingColumnSize() As Integer
        Get
            Return _draggingColumnSize
        End Get
    End Property

    Public Property TopRowIndexToDrop() As Integer
        Get
            Return _topRowIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _topRowIndexToDrop = value
        End Set
    End Property

    Public Property BottomRowIndexToDrop() As Integer
        Get
            Return _bottomRowIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _bottomRowIndexToDrop = value
        End Set
    End Property

    Public Property LeftColumnIndexToDrop() As Integer
        Get
            Return _leftColumnIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _leftColumnIndexToDrop = value
        End Set
    End Property

    Public Property RightColumnIndexToDrop() As Integer
        Get
            Return _rightColumnIndexToDrop
        End Get
        Set(ByVal value As Integer)
            _rightColumnIndexToDrop = value
        End Set
    End Property

    ''' <summary>
    ''' The cell the grabbed cell lands on, or the dropped block's top-left cell when the drag did
    ''' not start inside the block. Example: a block from row 2, column 1 grabbed at row 3, column 2
    ''' and dropped at row 6, column 4 gives the cell at row 7, column 5 (its owner if merged).
    ''' </summary>
    Public Function GetLeftClickCellAfterDrop() As GridCell
        Dim rowOffset As Integer = 0
        Dim columnOffset As Integer = 0
        If _startHit IsNot Nothing AndAlso _
           _startHit.RowIndex >= _topRowIndexDragging AndAlso _startHit.RowIndex < _topRowIndexDragging + _draggingRowSize AndAlso _
           _startHit.ColumnIndex >= _leftColumnIndexDragging AndAlso _startHit.ColumnIndex < _leftColumnIndexDragging + _draggingColumnSize Then
            rowOffset = _startHit.RowIndex - _topRowIndexDragging
            columnOffset = _startHit.ColumnIndex - _leftColumnIndexDragging
        End If
        Dim cell As GridCell = _grid.GetCell(_topRowIndexToDrop + rowOffset, _leftColumnIndexToDrop + columnOffset)
        If cell Is Nothing Then
            Return Nothing
        End If
        Return cell.SpannedBy
    End Function

    ''' <summary>
    ''' A hit test at the top-left corner of GetLeftClickCellAfterDrop, the start point for the
    ''' next drag.
    ''' </summary>
    Public Function GetSelectStartInfoAfterDrop() As DataGridView.HitTestInfo
        Dim cell As GridCell = GetLeftClickCellAfterDrop()
        If cell Is Nothing Then
            Return Nothing
        End If
        Dim rect As Rectangle = _grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, True)
        Return _grid.HitTest(rect.X, rect.Y)
    End Function

End Class
