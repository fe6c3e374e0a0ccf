' Implements the grid's structural editing: inserting rows and columns beside existing ones,
' clearing cells and tags, merging and unmerging, deleting rows and columns, and the context-menu
' handlers that drive these operations. Merged regions are tracked in two ways: each cell's
' SpannedBy owner carries the RowSpan and CellSpan of the region, and per-cell borders mark where
' a region starts and ends. The insert methods read these on the neighbouring row or column to
' decide whether each new cell joins a region. When attributes are copied or edited, any id is
' replaced by raising SendCommand with a GetNewID command and reading cmd.ReturnObj. Each menu
' handler ends by raising LayoutChanged with the current data layout and repainting.
Option Strict On
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.Designer.AttributeEditor

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

    '!!!!!!Edit
    Public Function InsertColRight(ByVal insertIndex As Integer, Optional ByVal numOfCol As Integer = 1) As ArrayList
        ' Columns are inserted one at a time at the same index, so each new one pushes the
        ' previous one right. Adding each to the front of the list keeps the list in left-to-right
        ' order: for numOfCol = 2, inserting A and then B at index 3 gives columns B, A and the
        ' list [B, A].
        Dim newColumns As New ArrayList
        For index As Integer = 0 To numOfCol - 1
            Me.Columns.Insert(insertIndex, New GridColumn())
            newColumns.Insert(0, Me.Columns(insertIndex))
            ' This set of span owners is rebuilt for each new column. An owner whose region covers
            ' several rows therefore gets CellSpan raised once per column, not once per row.
            Dim spans As New Hashtable
            Dim rowIndex As Integer
            For rowIndex = 0 To Me.Rows.Count - 1
                ' Reads the column at insertIndex - 1, which is the same original column on every
                ' pass. So insertIndex must be at least 1, and every new column copies that left
                ' neighbour.
                Dim cell As GridCell = Me.GetCell(rowIndex, insertIndex - 1)
                Dim newCell As GridCell = Me.GetCell(rowIndex, insertIndex)
                ' If the cell to the left is the start of a cell, the new cell
                ' doesn't span anything.  Else add it to the existing span.
                If cell.Border.Right Then
                    ' A right border marks the last column of a region, so the new cell lies
                    ' outside it and owns itself.
                    newCell.SpannedBy = newCell
                Else
                    ' Inside a region the new cell takes the outer top and bottom borders and no
                    ' vertical borders, so the region is still drawn as one block.
                    newCell.Border.Top = cell.Border.Top
                    newCell.Border.Bottom = cell.Border.Bottom
                    newCell.Border.Left = False
                    newCell.Border.Right = False
                    newCell.SpannedBy = cell.SpannedBy
                    If Not spans.Contains(newCell.SpannedBy) Then
                        newCell.SpannedBy.CellSpan += 1
                        spans.Add(newCell.SpannedBy, newCell.SpannedBy)
                    End If
                End If

                'assign new Id to each col attributes of the row cells
                If cell.IsSectionHeader Then Continue For
                ' Section-header rows skip this step and get only the span handling above.
                ' Attributes come from the owner of the left cell's region, so a cell inside a
                ' merge copies the merged cell's attributes.
                Dim attributes() As AttributeType = cell.SpannedBy.Attributes
                attributes = AttributeType.Clone(attributes)
                If AttributeType.HasAttribute(attributes, "id") Then
                    ' The GetNewID command carries the current id. A SendCommand handler must set
                    ' ReturnObj before RaiseEvent returns, because ReturnObj.ToString() is read
                    ' straight after and becomes the new id.
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(attributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    attributes = AttributeType.AddOrUpdateAttribute(attributes, "id", cmd.ReturnObj.ToString())
                End If
                newCell.SetAttributes(attributes, True)
            Next
        Next
        ' Column header text is renumbered once, after all columns are inserted.
        UpdateColumnHeaderText()
        Return newColumns
    End Function

    ''' <summary>
    ''' Each pass inserts at the same index, so from the second pass on the row below is the row
    ''' inserted just before. New rows therefore copy in a chain, and the returned list is in
    ''' top-to-bottom order.
    ''' </summary>
    Public Function InsertRowAbove(ByVal insertIndex As Integer, Optional ByVal numOfRow As Integer = 1) As ArrayList
        Dim newRows As New ArrayList
        For index As Integer = 0 To numOfRow - 1
            Dim curRow As New GridRow()
            Dim spans As New Hashtable
            Me.Rows.Insert(insertIndex, curRow)
            newRows.Insert(0, Me.Rows(insertIndex))

            Dim colIndex As Integer
            For colIndex = 0 To Me.Rows(insertIndex).Cells.Count - 1
                ' The row below is the one that held insertIndex before this pass, so a row must
                ' exist at insertIndex when the method is called.
                Dim belowCell As GridCell = Me.GetCell(insertIndex + 1, colIndex)
                Dim cell As GridCell = Me.GetCell(insertIndex, colIndex)
                ' If the cell below is the start of a cell, the new cell
                ' doesn't span anything.  Else add it to the existing span.
                If belowCell.Border.Top Then
                    ' A top border marks the first row of a region, so a row inserted above it
                    ' lies outside the region.
                    cell.SpannedBy = cell
                Else
                    cell.Border.Left = belowCell.Border.Left
                    cell.Border.Right = belowCell.Border.Right
                    cell.Border.Top = False
                    cell.Border.Bottom = False
                    cell.SpannedBy = belowCell.SpannedBy
                    ' This set of owners is rebuilt for each new row, so a region spanning several
                    ' columns grows its RowSpan by one, not once per column.
                    If Not spans.Contains(cell.SpannedBy) Then
                        cell.SpannedBy.RowSpan += 1
                        spans.Add(cell.SpannedBy, cell.SpannedBy)
                    End If
                End If

                'assign new Id to each col attributes of the row cells
                Dim attributes() As AttributeType = belowCell.SpannedBy.Attributes
                ' Unlike InsertColRight, section-header cells are not skipped here; attributes
                ' always come from the owner of the below cell's region.
                attributes = AttributeType.Clone(attributes)
                If AttributeType.HasAttribute(attributes, "id") Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(attributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    attributes = AttributeType.AddOrUpdateAttribute(attributes, "id", cmd.ReturnObj.ToString())
                End If
                cell.SetAttributes(attributes, True)
            Next

            ' Row-level attributes come from the RowControl of the row below and get a fresh id
            ' the same way cells do. They are then stored on the new row through SetRowControl.
            Dim curGridRow As GridRow = GetRow(insertIndex)
            Dim curRowControl As RowControl = curGridRow.BelowRow.GetRowControl()
            Dim rowAttributes() As AttributeType = curRowControl.RowAttributes
            If AttributeType.HasAttribute(rowAttributes, "id") Then
                Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(rowAttributes, "id")})
                RaiseEvent SendCommand(cmd)
                rowAttributes = AttributeType.AddOrUpdateAttribute(rowAttributes, "id", cmd.ReturnObj.ToString())
            End If
            curRowControl.RowAttributes = rowAttributes
            curGridRow.SetRowControl(curRowControl)
        Next
        ' Row header text is renumbered once, after all rows are inserted.
        UpdateRowHeaderText()
        Return newRows
    End Function

    ''' <summary>
    ''' insertIndex is where the new row goes, so the row above is at insertIndex - 1; callers pass
    ''' the last row to follow plus one. That row stays in place on every pass, so each new row
    ''' copies it, and the returned list is in top-to-bottom order.
    ''' </summary>
    Public Function InsertRowBelow(ByVal insertIndex As Integer, Optional ByVal numOfRow As Integer = 1) As ArrayList
        Dim newRows As New ArrayList
        For index As Integer = 0 To numOfRow - 1
            Dim spans As New Hashtable
            Me.Rows.Insert(insertIndex, New GridRow())
            newRows.Insert(0, Me.Rows(insertIndex))

            Dim aboveCell As GridCell = Nothing
            Dim cell As GridCell = Nothing

            Dim colIndex As Integer
            For colIndex = 0 To Me.Rows(insertIndex).Cells.Count - 1
                aboveCell = Me.GetCell(insertIndex - 1, colIndex)
                cell = Me.GetCell(insertIndex, colIndex)
                ' If the cell above is the end of a cell, the new cell
                ' doesn't span anything.  Else add it to the existing span.
                If aboveCell.Border.Bottom Then
                    ' A bottom border marks the last row of a region, so the new row below it owns
                    ' its own cell.
                    cell.SpannedBy = cell
                Else
                    cell.Border.Left = aboveCell.Border.Left
                    cell.Border.Right = aboveCell.Border.Right
                    cell.Border.Top = False
                    cell.Border.Bottom = False
                    cell.SpannedBy = aboveCell.SpannedBy
                    If Not spans.Contains(cell.SpannedBy) Then
                        cell.SpannedBy.RowSpan += 1
                        spans.Add(cell.SpannedBy, cell.SpannedBy)
                    End If
                End If

                Dim attributes() As AttributeType
                ' A cell below a section header takes the layout manager's attributes for this
                ' column in the new cell's section instead of cloning the header's attributes.
                If aboveCell.SpannedBy.IsSectionHeader Then
                    Dim section As RowSectionType = GetCellSection(cell)
                    attributes = _layoutMgr.GetCellAttribute(aboveCell.ColumnIndex, section)
                Else
                    attributes = AttributeType.Clone(aboveCell.SpannedBy.Attributes)
                End If
                'assign new Id to each col attributes of the row cells
                If AttributeType.HasAttribute(attributes, "id") Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(attributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    attributes = AttributeType.AddOrUpdateAttribute(attributes, "id", cmd.ReturnObj.ToString())
                End If
                cell.SetAttributes(attributes, True)
            Next

            Dim curGridRow As GridRow = GetRow(insertIndex)
            Dim curRowControl As RowControl
            Dim aboveRowAttributes() As AttributeType
            ' Below a section header, the new row takes the header row's default row control
            ' rather than its own control. In both branches the id is refreshed and the control is
            ' stored on the new row.
            If curGridRow.AboveRow.IsSectionHeader Then
                curRowControl = curGridRow.AboveRow.GetDefaultRowControl()
                aboveRowAttributes = curRowControl.RowAttributes
                If AttributeType.HasAttribute(aboveRowAttributes, "id") Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(aboveRowAttributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    aboveRowAttributes = AttributeType.AddOrUpdateAttribute(aboveRowAttributes, "id", cmd.ReturnObj.ToString())
                End If
            Else
                curRowControl = curGridRow.AboveRow.GetRowControl()
                aboveRowAttributes = curRowControl.RowAttributes
                If AttributeType.HasAttribute(aboveRowAttributes, "id") Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(aboveRowAttributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    aboveRowAttributes = AttributeType.AddOrUpdateAttribute(aboveRowAttributes, "id", cmd.ReturnObj.ToString())
                End If
            End If
            curRowControl.RowAttributes = aboveRowAttributes
            curGridRow.SetRowControl(curRowControl)

            ' Here header text is renumbered after every inserted row, not once at the end.
            UpdateRowHeaderText()
        Next
        Return newRows
    End Function

    ''' <summary>
    ''' Only the first kind of selection found is removed, checked in this order: selected tag, then
    ''' cells, then rows, then columns. deleteCellsForRowOrColSelection is used only for row and
    ''' column removal.
    ''' </summary>
    Public Sub RemoveFromSelection(ByVal deleteCellsForRowOrColSelection As Boolean)
        If GetSelectedTag() IsNot Nothing Then
            DeleteTag(Me.GetSelectedTag(), GetUpperLeftSelectedCell(), True)
        ElseIf GetSelectedCells().Count > 0 Then 'remove cell
            RemoveCells(Me.GetSelectedCells(), True)
        ElseIf Me.GetSelectedRows.Count > 0 Then
            RemoveRows(Me.GetSelectedRows(), True, deleteCellsForRowOrColSelection)
        ElseIf Me.GetSelectedColumns.Count > 0 Then
            RemoveColumns(Me.GetSelectedColumns(), True, deleteCellsForRowOrColSelection)
        End If
    End Sub

    ' Clears the contents of the cells.  Can be a Rng or RngAsp cell.
    Public Sub RemoveCells(ByVal cells As ArrayList, ByVal raiseTagRemoveEvent As Boolean)
        ' Each listed cell becomes an empty single cell that owns itself. Gen and Asp tags are
        ' gathered only from a span owner with a non-empty value; other cells report an empty
        ' list.
        For Each cell As GridCell In cells
            Dim emptyArray As New ArrayList
            Dim genAndAspTagsToRemove As ArrayList = New ArrayList
            If cell.SpannedBy Is cell AndAlso cell.StringValue <> "" Then
                genAndAspTagsToRemove = cell.GetGenAndAspInCurrentDomLevel()
            End If
            cell.Value = ""
            cell.RowSpan = 1
            cell.CellSpan = 1
            ' Order matters here. The cell takes its span owner's attributes while SpannedBy
            ' still points at the owner, and only then becomes its own owner.
            ' A covered cell leaves the owner's id to the owner, as UnmergeCells does.
            Dim attributes As AttributeType() = cell.SpannedBy.Attributes
            If cell.SpannedBy IsNot cell Then attributes = AttributeType.RemoveAttribute(attributes, "id")
            cell.SetAttributes(attributes, True)
            cell.SpannedBy = cell
            ' The event is raised once per cell, with an empty second list, even when no tags were
            ' gathered.
            If raiseTagRemoveEvent Then
                RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(genAndAspTagsToRemove, emptyArray))
            End If
        Next
    End Sub

    ' Delete tag params: 
    'tag: tag to delete, fromCell: if tag is a "Rng" tag, it will be deleted from the fromCell
    Public Sub DeleteTag(ByVal tag As Parser.Tag, ByVal fromCell As GridCell, ByVal raiseTagRemoveEvent As Boolean)
        ' The Gen/Aspx tags under the tag's identifier are gathered before the tag is removed from
        ' fromCell. The list of tags to keep is always empty here.
        Dim genAspInSelection As ArrayList = tag.Parser.GetAllGenOrAspxTagsFromParent(tag.Identifier)
        Dim rngTagsToKeep As New ArrayList
        fromCell.RemoveTag(tag)
        ' only raise this event from outside so when tags are actually deleted from the Grid (and not from Design Layout only operation)
        If raiseTagRemoveEvent Then
            RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(genAspInSelection, rngTagsToKeep))
        End If
    End Sub

    Public Sub ShowProperties()
    End Sub

    Public Sub SelectAll()
    End Sub

    Public Function IsMultipleCellSelected() As Boolean
        If GetSelectedCells().Count > 0 Then
            Dim cell As GridCell = GetUpperLeftSelectedCell()
            ' A selection that is exactly one merged cell does not count as multiple. If the
            ' upper-left cell has RowSpan 2 and CellSpan 3, six selected cells give False and
            ' seven give True. With nothing selected the result is False.
            If cell.RowSpan * cell.CellSpan = GetSelectedCells().Count Then
                Return False
            Else
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub DisplayDebugMessage(ByVal message As String)
    End Sub

    Public Function IsEntireColumnsOrRowSelected() As Boolean
        Dim selectedRows As ArrayList = GetSelectedRows()
        Dim selectedCols As ArrayList = GetSelectedColumns()
        If selectedRows.Count > 0 Then
            Dim topGridRow As GridRow = GetSelectedTopRow()
            Dim bottomGridRow As GridRow = GetSelectedBottomRow()
            ' A row selection counts as whole rows only if no merged region crosses its top or
            ' bottom edge; columns are checked the same way at their left and right edges. Rows
            ' are checked before columns, and with neither selected the result is True.
            If topGridRow.HasCellMergeToTop() OrElse bottomGridRow.HasCellMergeToBottom() Then
                Return False
            End If
        ElseIf selectedCols.Count > 0 Then
            Dim leftGridCol As GridColumn = GetSelectedLeftColumn()
            Dim rightGridCol As GridColumn = GetSelectedRightColumn()
            If leftGridCol.HasCellMergeToLeft() OrElse rightGridCol.HasCellMergeToRight() Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub contextMenu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' Repaints the grid once the context menu closes.
        Refresh()
    End Sub

    Private Sub cellContextMenu_Opened(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ' This method is fired from the column header and the row header
    Public Sub insertRowAboveMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SuspendLayout()
        ' If it's a cell, use the cell's row number. 
        'If its the row header, you must use the current selected row index.
        Dim cell As GridCell = GetCell(Me._rightMouseDownInfo)
        If cell IsNot Nothing Then
            Dim rowIndex As Integer = cell.RowIndex
            InsertRowAbove(rowIndex, 1)
        Else
            ' Must be a row - use the first selected row 
            Dim gridRows As ArrayList = GetSelectedRows()
            ' Uses the first entry of the selected-row list as the row to insert above.
            If gridRows.Count > 0 Then InsertRowAbove(CType(gridRows(0), GridRow).Index, 1)
        End If
        ' Every insert handler ends the same way: LayoutChanged carries the full data layout plus
        ' the current and first displayed cells, and then the grid is repainted and layout
        ' resumed.
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        ResumeLayout()
    End Sub

    ' This method is fired from the col header and the row header
    Public Sub insertRowBelowMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SuspendLayout()
        ' If it's a cell, use the cell's row number. 
        ' If its the row header, insert after the current selected row.
        Dim cell As GridCell = GetCell(Me._rightMouseDownInfo)
        Dim row As GridRow = GetRow(Me._rightMouseDownInfo.RowIndex)
        If cell IsNot Nothing Then
            ' Moves to the bottom-right cell of the clicked cell's region so the new row lands
            ' below the whole merge. RowIndex 3 with RowSpan 2 gives bottom row 4, so the row is
            ' inserted at 5.
            Dim bottomMostCell As GridCell = GetCell(cell.RowIndex + cell.RowSpan - 1, cell.ColumnIndex + cell.CellSpan - 1)
            Dim rowIndex As Integer = bottomMostCell.RowIndex
            InsertRowBelow(rowIndex + 1, 1)
        ElseIf row IsNot Nothing AndAlso row.IsSectionHeader Then
            ' A right-click on a section-header row inserts the new row directly beneath that
            ' header.
            InsertRowBelow(row.Index + 1, 1)
        Else
            ' Must be a row or column selection
            ' Get the end of the first group of rows selected (grid rows might
            ' not be selected in order)
            Dim gridRows As ArrayList = GetSelectedRows()
            ' Uses the last entry of the selected-row list and inserts after it.
            If gridRows.Count > 0 Then InsertRowBelow(CType(gridRows(gridRows.Count - 1), GridRow).Index + 1, 1)
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        ResumeLayout()
    End Sub

    Public Sub insertColLeftMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SuspendLayout()
        Dim cellIndex As Integer
        ' Column inserts take their position from the selection, not from the right-click
        ' position.
        Dim cell As GridCell = GetUpperLeftSelectedCell()
        If cell IsNot Nothing Then
            cellIndex = cell.ColumnIndex
            InsertColLeft(cellIndex, 1)
        Else
            Dim gridCols As ArrayList = GetSelectedColumns()
            If gridCols.Count > 0 Then InsertColLeft(CType(gridCols(0), GridColumn).Index, 1)
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        ResumeLayout()
    End Sub

    Public Sub insertColRightMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SuspendLayout()
        Dim cellIndex As Integer
        Dim cell As GridCell = GetUpperRightSelectedCell()
        If cell IsNot Nothing Then
            cellIndex = cell.ColumnIndex
            ' Inserting at ColumnIndex + 1 makes the selected cell's column the left neighbour
            ' that InsertColRight copies; a cell in column 2 gives insert index 3.
            InsertColRight(cellIndex + 1, 1)
        Else
            Dim gridCols As ArrayList = GetSelectedColumns()
            ' Get the end of the first group selected since columns could be selected in
            ' non-sequential order.
            If gridCols.Count > 0 Then InsertColRight(CType(gridCols(gridCols.Count - 1), GridColumn).Index + 1, 1)
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        ResumeLayout()
    End Sub

    Public Sub mergeMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim gridCells As ArrayList = GetSelectedCells()
        Dim gridRows As ArrayList = GetSelectedRows()
        Dim gridCols As ArrayList = GetSelectedColumns()
        If gridCells.Count > 0 Then
            MergeCells(gridCells)
            Me.CurrentCell = GetUpperLeftSelectedCell()
            ' After merging, the merged owner becomes the current cell. The selection anchor is
            ' rebuilt from the top-left of that cell's display rectangle, so later drag or shift
            ' selection starts at the merged cell.
            Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, Me.CurrentCell.RowIndex, True).X, Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, Me.CurrentCell.RowIndex, True).Y)
        ElseIf gridRows.Count > 0 Then
            MergeRows(gridRows)
        ElseIf gridCols.Count > 0 Then
            ' Columns are passed as a first index plus a count, which treats the selection as one
            ' block starting at the first listed column.
            MergeColumns(CType(gridCols(0), GridColumn).Index, gridCols.Count)
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub unmergeMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim multipleCells As ArrayList = GetSelectedCellsInRowAndCol()
        Dim cell As GridCell = GetUpperLeftSelectedCell()
        Dim gridRows As ArrayList = GetSelectedRows()
        Dim gridCols As ArrayList = GetSelectedColumns()
        If multipleCells.Count > 0 AndAlso cell IsNot Nothing Then
            ' GetSelectedCellsInRowAndCol returns a list of row lists: its count is the number of
            ' rows, and the first inner list's count is the number of columns.
            UnmergeCells(cell.RowIndex, cell.ColumnIndex, multipleCells.Count, CType(multipleCells(0), ArrayList).Count)
        ElseIf gridRows.Count > 0 Then
            UnmergeRows(CType(gridRows(0), GridRow).Index, gridRows.Count)
        ElseIf gridCols.Count > 0 Then ' unmerge columns
            UnmergeColumns(CType(gridCols(0), GridColumn).Index, gridCols.Count)
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub removeRowMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()
        ' The current cell is cleared first so it does not sit in a row that is about to be
        ' removed.
        Me.CurrentCell = Nothing
        Dim gridRows As ArrayList = GetSelectedRows()
        ' currently ctrl+A is not supported for deleting an entire grid
        If gridRows.Count = 0 Then
            ' With no whole rows selected, every row holding a selected cell is removed; Exit For
            ' adds each row only once.
            For Each row As GridRow In Me.Rows
                For Each cell As GridCell In row.Cells
                    If cell.Selected = True Then
                        gridRows.Add(row)
                        Exit For
                    End If
                Next
            Next
        End If

        RemoveRows(gridRows, True, True)
        ' If removal leaves no rows or no columns, the prototype layout is reloaded. Columns are
        ' cleared afterwards only if there are still no rows.
        If Me.RowCount = 0 OrElse Me.ColumnCount = 0 Then LoadLayout(_layoutMgr.GetPrototype(), True)
        UpdateRowHeaderText()
        Me.ResumeLayout()
        If Me.Rows.Count = 0 Then
            Me.CurrentCell = Nothing
            Me.Columns.Clear()
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub removeColMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()
        Me.CurrentCell = Nothing
        Dim gridCols As ArrayList = GetSelectedColumns()
        ' currently ctrl+A is not supported for deleting an entire grid
        If gridCols.Count = 0 Then
            For Each row As GridRow In Me.Rows
                For Each cell As GridCell In row.Cells
                    ' Without a column selection, the columns of selected cells are used, and the
                    ' Contains check adds each column only once.
                    If cell.Selected = True AndAlso Not gridCols.Contains(Me.Columns(cell.ColumnIndex)) Then
                        gridCols.Add(Me.Columns.Item(cell.ColumnIndex))
                    End If
                Next
            Next
        End If

        RemoveColumns(gridCols, True, True)
        If Me.RowCount = 0 OrElse Me.ColumnCount = 0 Then LoadLayout(_layoutMgr.GetPrototype(), True)
        UpdateColumnHeaderText()
        Me.ResumeLayout()

        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub copyMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Copy()
    End Sub

    Public Sub cutMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cut()
    End Sub

    Public Sub pasteMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Paste()
    End Sub

    Public Sub cellAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Cells come from the cell selection, or else from the selected rows, or else from the
        ' selected columns.
        Dim cells As ArrayList = GetSelectedSpannedCells()
        If cells.Count = 0 Then cells = GetSpannedCellsInSelectedRows()
        If cells.Count = 0 Then cells = GetSpannedCellsInSelectedColumns()
        ' The dialog is created on first use and bound to this grid. Later calls reuse it after
        ' Reset.
        If _htmlAttributeDlg Is Nothing Then
            _htmlAttributeDlg = New HTMLAttributeDialog()
            _htmlAttributeDlg.Grid = Me
        Else
            _htmlAttributeDlg.Reset()
        End If

        For Each cell As GridCell In cells
            ' The attributes of every chosen cell are loaded into the one dialog, so a single edit
            ' applies to all of them.
            _htmlAttributeDlg.LoadAttributes(cell.Attributes, True)
        Next

        _htmlAttributeDlg.Text = "<td> Tag Attributes"
        _htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_td.asp"
        _htmlAttributeDlg.HelpURL = "http://www.designer-help.example/Designer/" + SharedUtils.GetVersionMajorMinorBuild() + "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"
        If _htmlAttributeDlg.ShowDialog() = DialogResult.OK Then
            For Each cell As GridCell In cells
                ' Only region owners are written; covered cells are left unchanged.
                If cell.SpannedBy Is cell Then
                    Dim newAttributes() As AttributeType = _htmlAttributeDlg.UpdateAttributes(cell.Attributes)
                    Dim getNewID As Boolean = False
                    Dim deleteOldID As Boolean = False
                    ' Id rules: a changed id releases the old one and requests a new one, a
                    ' removed id only releases the old one, an added id only requests a new one,
                    ' and an unchanged id does nothing.
                    If AttributeType.HasAttribute(cell.Attributes, "id") AndAlso _
                         AttributeType.HasAttribute(newAttributes, "id") AndAlso _
                         AttributeType.GetAttributeValue(cell.Attributes, "id") <> AttributeType.GetAttributeValue(newAttributes, "id") Then
                        deleteOldID = True
                        getNewID = True
                    ElseIf AttributeType.HasAttribute(cell.Attributes, "id") AndAlso Not AttributeType.HasAttribute(newAttributes, "id") Then
                        deleteOldID = True
                    ElseIf Not AttributeType.HasAttribute(cell.Attributes, "id") AndAlso AttributeType.HasAttribute(newAttributes, "id") Then
                        getNewID = True
                    End If
                    If deleteOldID Then
                        Dim arr As ArrayList = New ArrayList
                        arr.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                        ' A released id is reported through RemoveFromGrid with no tags and the
                        ' old id in the second list.
                        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, arr))
                    End If
                    If getNewID Then
                        Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(newAttributes, "id")})
                        RaiseEvent SendCommand(cmd)
                        ' The id returned by the SendCommand handler replaces the one entered in
                        ' the dialog.
                        newAttributes = AttributeType.AddOrUpdateAttribute(newAttributes, "id", cmd.ReturnObj.ToString())
                    End If
                    cell.SetAttributes(newAttributes, True)
                End If
            Next
            ' LayoutChanged is raised only when the dialog returns OK; the repaint below runs
            ' either way.
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If
        Me.Refresh()
    End Sub

    Public Sub rowAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cell As GridCell = GetCell(Me._rightMouseDownInfo)
        Dim selectedRows As New ArrayList
        ' From a header right-click the selected rows are used. From a cell, the rows of the
        ' selected region owners are used, each row only once.
        If (cell Is Nothing) Then
            selectedRows = GetSelectedRows()
        Else
            For Each cell In GetSelectedCells()
                If cell.SpannedBy Is cell AndAlso Not selectedRows.Contains(cell.Row) Then
                    selectedRows.Add(cell.Row)
                End If
            Next
        End If

        If _htmlAttributeDlg Is Nothing Then
            _htmlAttributeDlg = New HTMLAttributeDialog()
            _htmlAttributeDlg.Grid = Me
        Else
            _htmlAttributeDlg.Reset()
        End If

        For Each curRow As GridRow In selectedRows
            ' The attributes of each chosen row are loaded into the shared dialog, as is done for
            ' cells.
            _htmlAttributeDlg.LoadAttributes(curRow.Attributes, False)
        Next

        _htmlAttributeDlg.Text = "<tr> Tag Attributes"
        _htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_tr.asp"
        _htmlAttributeDlg.HelpURL = "http://www.designer-help.example/Designer/" + SharedUtils.GetVersionMajorMinorBuild() + "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"
        If _htmlAttributeDlg.ShowDialog() = DialogResult.OK Then
            For Each curRow As GridRow In selectedRows
                Dim newAttributes() As AttributeType = _htmlAttributeDlg.UpdateAttributes(curRow.Attributes)
                Dim getNewID As Boolean = False
                Dim deleteOldID As Boolean = False
                ' The same id rules as for cells decide whether the old row id is released and
                ' whether a new one is requested.
                If AttributeType.HasAttribute(curRow.Attributes, "id") AndAlso _
                     AttributeType.HasAttribute(newAttributes, "id") AndAlso _
                     AttributeType.GetAttributeValue(curRow.Attributes, "id") <> AttributeType.GetAttributeValue(newAttributes, "id") Then
                    deleteOldID = True
                    getNewID = True
                ElseIf AttributeType.HasAttribute(curRow.Attributes, "id") AndAlso Not AttributeType.HasAttribute(newAttributes, "id") Then
                    deleteOldID = True
                ElseIf Not AttributeType.HasAttribute(curRow.Attributes, "id") AndAlso AttributeType.HasAttribute(newAttributes, "id") Then
                    getNewID = True
                End If
                If deleteOldID Then
                    Dim arr As ArrayList = New ArrayList
                    arr.Add(AttributeType.GetAttributeValue(curRow.Attributes, "id"))
                    RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, arr))
                End If
                If getNewID Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetNewID, New Object() {AttributeType.GetAttributeValue(newAttributes, "id")})
                    RaiseEvent SendCommand(cmd)
                    newAttributes = AttributeType.AddOrUpdateAttribute(newAttributes, "id", cmd.ReturnObj.ToString())
                End If
                ' Unlike the cell handler, every chosen row is written, since rows have no span
                ' owners.
                curRow.SetAttributes(newAttributes, False)
            Next
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If
        Me.Refresh()
    End Sub

End Class
