''' <summary>
''' The Grid's column: a CustomDataGridViewColumn (read-only, unsortable) whose cells are GridCells
''' and whose header is a ColumnHeaderCell, with its own selection flag and the column queries the
''' Grid uses. Neighbour and cell queries need the column to be in a Grid.
''' </summary>
Public Class GridColumn
    Inherits CustomDataGridViewColumn

    Private _selected As Boolean = False

    Public Sub New()
        MyBase.New()
        Me.CellTemplate = New GridCell
        Me.HeaderCell = New ColumnHeaderCell()
    End Sub

    Public ReadOnly Property Grid() As Grid
        Get
            Return CType(DataGridView, Grid)
        End Get
    End Property

    ''' <summary>
    ''' Kept apart from the base flag (Shadows, as GridCell's), so selecting columns works
    ''' whatever the SelectionMode and the base DataGridView never reads or clears it.
    ''' </summary>
    Public Shadows Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing for the first column.
    ''' </summary>
    Public ReadOnly Property LeftColumn() As GridColumn
        Get
            Return Grid.GetColumn(Index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Nothing for the last column.
    ''' </summary>
    Public ReadOnly Property RightColumn() As GridColumn
        Get
            Return Grid.GetColumn(Index + 1)
        End Get
    End Property

    ''' <summary>
    ''' The column's cells from top to bottom, section header cells included.
    ''' </summary>
    Public Function GetCells() As ArrayList
        Dim list As New ArrayList
        For Each row As DataGridViewRow In Grid.Rows
            list.Add(row.Cells(Index))
        Next
        Return list
    End Function

    Public Function GetSelectedCell() As ArrayList
        Dim list As New ArrayList
        For Each cell As GridCell In GetCells()
            If cell.Selected Then
                list.Add(cell)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' True when a merged area crosses the column's left edge, so the column cannot move or be cut
    ''' alone.
    ''' </summary>
    Public Function HasCellMergeToLeft() As Boolean
        For Each cell As GridCell In GetCells()
            If cell.IsMergedToLeft Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function HasCellMergeToRight() As Boolean
        For Each cell As GridCell In GetCells()
            If cell.IsMergedToRight Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sets the width its cells need (see GridCell.RequiredWidth).
    ''' </summary>
    Public Sub UpdateColumnWidth()
        Dim required As Integer = 0
        For Each cell As GridCell In GetCells()
            If cell.RequiredWidth > required Then
                required = cell.RequiredWidth
            End If
        Next
        If required > 0 AndAlso Width <> required Then
            Width = required
        End If
    End Sub

End Class
