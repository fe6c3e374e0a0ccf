''' <summary>
''' The Grid's row: a CustomDataGridViewRow (row attributes, section header text) with a
''' RowHeaderCell header, its own selection flag and the row queries the Grid uses. Neighbour
''' and cell queries need the row to be in a Grid.
''' </summary>
Public Class GridRow
    Inherits CustomDataGridViewRow

    Private _isSectionHeader As Boolean = False
    Private _selected As Boolean = False

    Public Sub New()
        MyBase.New()
        ' The Grid casts HeaderCell to RowHeaderCell, also before the row is added.
        HeaderCell = New RowHeaderCell()
    End Sub

    Public ReadOnly Property Grid() As Grid
        Get
            Return CType(DataGridView, Grid)
        End Get
    End Property

    ''' <summary>
    ''' Kept apart from the base flag (Shadows, as GridCell's), so selecting rows works whatever
    ''' the SelectionMode and the base DataGridView never reads or clears it.
    ''' </summary>
    Public Shadows Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

    Public ReadOnly Property IsSectionHeader() As Boolean
        Get
            Return _isSectionHeader
        End Get
    End Property

    Public Sub SetAsSectionHeader(ByVal text As String)
        _isSectionHeader = True
        SectionHeaderText = text
    End Sub

    ''' <summary>
    ''' Nothing for the first row.
    ''' </summary>
    Public ReadOnly Property AboveRow() As GridRow
        Get
            Return Grid.GetRow(Index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Nothing for the last row.
    ''' </summary>
    Public ReadOnly Property BelowRow() As GridRow
        Get
            Return Grid.GetRow(Index + 1)
        End Get
    End Property

    Public Function GetCells() As ArrayList
        Return New ArrayList(Cells)
    End Function

    Public Function GetSelectedCell() As ArrayList
        Dim list As New ArrayList
        For Each cell As GridCell In Cells
            If cell.Selected Then
                list.Add(cell)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' True when a merged area crosses the row's top edge, so the row cannot move or be cut alone.
    ''' </summary>
    Public Function HasCellMergeToTop() As Boolean
        For Each cell As GridCell In Cells
            If cell.IsMergedToTop Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function HasCellMergeToBottom() As Boolean
        For Each cell As GridCell In Cells
            If cell.IsMergedToBottom Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The base row control, with the section the row lies in when it is in a Grid.
    ''' </summary>
    Public Shadows Function GetRowControl() As RowControl
        Dim rowCtrl As RowControl = MyBase.GetRowControl()
        If Grid IsNot Nothing Then
            rowCtrl.Section = Grid.GetRowSection(Me)
        End If
        Return rowCtrl
    End Function

    ''' <summary>
    ''' For a section header row: a row control carrying the layout manager's default row
    ''' attributes for the header's section, as a new row under the header should get.
    ''' </summary>
    Public Function GetDefaultRowControl() As RowControl
        Dim rowCtrl As New RowControl()
        rowCtrl.Section = Grid.GetRowSection(Me)
        rowCtrl.RowAttributes = Grid.LayoutManager.GetRowAttribute(rowCtrl.Section)
        Return rowCtrl
    End Function

    ''' <summary>
    ''' Sets the height its cells need (see GridCell.RequiredHeight). Section header rows keep
    ''' theirs.
    ''' </summary>
    Public Sub UpdateRowHeight()
        If IsSectionHeader Then
            Return
        End If
        Dim required As Integer = 0
        For Each cell As GridCell In Cells
            If cell.RequiredHeight > required Then
                required = cell.RequiredHeight
            End If
        Next
        If required > 0 AndAlso Height <> required Then
            Height = required
        End If
    End Sub

End Class
