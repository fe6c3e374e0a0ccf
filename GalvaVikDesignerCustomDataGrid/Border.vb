''' <summary>
''' The four edges of a cell. A Border built by New(Boolean) is a plain set of flags. The one
''' GridCell.Border returns is tied to its cell: an edge a cell has is decided by the cell that
''' owns its merged area (SpannedBy), and writes go to that owner. Right and Bottom move the
''' end of the owner's area to this cell (True) or past it (False) through its colspan and
''' rowspan attributes. Top and Left follow from where the owner sits, which no attribute
''' holds, so writes to them stay on this object.
''' </summary>
Public Class Border

    Private _left As Boolean
    Private _right As Boolean
    Private _top As Boolean
    Private _bottom As Boolean
    Friend Cell As GridCell

    Public Sub New(ByVal value As Boolean)
        _left = value
        _right = value
        _top = value
        _bottom = value
    End Sub

    Public Property Left() As Boolean
        Get
            Return _left
        End Get
        Set(ByVal value As Boolean)
            _left = value
        End Set
    End Property

    Public Property Top() As Boolean
        Get
            Return _top
        End Get
        Set(ByVal value As Boolean)
            _top = value
        End Set
    End Property

    Public Property Right() As Boolean
        Get
            Return _right
        End Get
        Set(ByVal value As Boolean)
            _right = value
            If Cell IsNot Nothing Then
                Dim owner As GridCell = Cell.SpannedBy
                ' Example: an owner at column 1 with CellSpan 3 ends at column 3. Right = True on
                ' its cell in column 2 makes the span 2; Right = False on column 3 makes it 4.
                If value Then
                    owner.CellSpan = Cell.ColumnIndex - owner.ColumnIndex + 1
                ElseIf owner.ColumnIndex + owner.CellSpan = Cell.ColumnIndex + 1 Then
                    owner.CellSpan += 1
                End If
            End If
        End Set
    End Property

    Public Property Bottom() As Boolean
        Get
            Return _bottom
        End Get
        Set(ByVal value As Boolean)
            _bottom = value
            If Cell IsNot Nothing Then
                Dim owner As GridCell = Cell.SpannedBy
                If value Then
                    owner.RowSpan = Cell.RowIndex - owner.RowIndex + 1
                ElseIf owner.RowIndex + owner.RowSpan = Cell.RowIndex + 1 Then
                    owner.RowSpan += 1
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when both have the same four edges. Nothing is never equal.
    ''' </summary>
    Public Function Equal(ByVal other As Border) As Boolean
        Return other IsNot Nothing AndAlso other._left = _left AndAlso other._right = _right AndAlso _
            other._top = _top AndAlso other._bottom = _bottom
    End Function

End Class
