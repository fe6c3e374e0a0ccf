' Maps mouse hits to row and column header cells, and manages selection at row, column and cell
' level. It works out where a new text line goes inside a multi-line cell, deletes or clears rows
' and columns, tracks the current tag, and builds a DataLayout snapshot of the grid. Deletion runs
' in a fixed order: span changes are first gathered into a cell-to-values Hashtable through
' UpdateNewValueHashtable, then applied through ProcessNewValueHT, and only then is the row or
' column removed. The methods share _currentTagId, which RaiseCurrentTagChangedIfNecessary updates
' and CurrentTagID exposes; _graphics, used for text measurement; _layoutMgr, whose DataLayout is
' cloned into each result; and _tableAttributes.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports CommonSupport
Imports GalvaVik.CSharpUtilities.MenuManagers

Partial Public Class Grid
    Inherits System.Windows.Forms.DataGridView
    Implements ISupportsEdit

#Region "Variables and Declarations"

#End Region

#Region "Hit test methods"

    ''' <summary>
    ''' Returns a header cell only when the hit lies in the row-header strip, meaning ColumnIndex is
    ''' negative and RowIndex is a valid row; for example RowIndex 3 and ColumnIndex -1 in a 10-row
    ''' grid gives row 3's header, and any other hit gives Nothing.
    ''' </summary>
    Public Function GetRowHeaderCell(ByVal hit As HitTestInfo) As RowHeaderCell
        If hit Is Nothing Then Return Nothing

        If hit.RowIndex >= 0 AndAlso hit.RowIndex < Me.RowCount AndAlso _
                hit.ColumnIndex < 0 Then
            Dim row As GridRow = Me.Rows(hit.RowIndex)
            Return row.HeaderCell
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Column counterpart of GetRowHeaderCell: the column index must be valid and RowIndex
    ''' negative, which is the column-header strip.
    ''' </summary>
    Public Function GetColumnHeaderCell(ByVal hit As HitTestInfo) As ColumnHeaderCell
        If hit Is Nothing Then
            Return Nothing
        End If

        If hit.ColumnIndex >= 0 AndAlso hit.ColumnIndex < Me.ColumnCount AndAlso _
                hit.RowIndex < 0 Then
            Dim col As GridColumn = Me.Columns(hit.ColumnIndex)
            Return col.HeaderCell
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "selection related functions"

    ''' <summary>
    ''' Collects, in column order, each column that GetSelectedCell reports at least one cell for;
    ''' the list is empty when nothing is selected.
    ''' </summary>
    Public Function GetColumnsWithSelectedCells() As ArrayList
        Dim res As New ArrayList()
        For Each gridCol As GridColumn In Columns
            If (gridCol.GetSelectedCell().Count > 0) Then
                res.Add(gridCol)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Row counterpart of GetColumnsWithSelectedCells, in row order.
    ''' </summary>
    Public Function GetRowsWithSelectedCells() As ArrayList
        Dim res As New ArrayList()
        For Each rowItem As GridRow In Me.Rows
            If (rowItem.GetSelectedCell().Count > 0) Then
                res.Add(rowItem)
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Tests column 0 of rows fromRow through fromRow+numOfRow-1; for example 2 and 3 check rows 2,
    ''' 3 and 4. A numOfRow of 0 returns False, and the rows are not bounds-checked here.
    ''' </summary>
    Public Function HasSectionHeader(ByVal fromRow As Integer, ByVal numOfRow As Integer) As Boolean
        Dim i As Integer
        For i = 0 To numOfRow - 1
            If GetCell(fromRow + i, 0).IsSectionHeader Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Clears all three levels of selection (row flags, column flags, cell flags) plus each cell's
    ''' tag selection. The Set*Selected methods call this first, so a new selection always replaces
    ''' the old one.
    ''' </summary>
    Public Sub ClearAllSelection()
        For Each rowItem As GridRow In Me.Rows
            rowItem.Selected = False
        Next
        For Each gridCol As GridColumn In Me.Columns
            gridCol.Selected = False
        Next

        ' Passing the full column and row counts makes GetSpannedCells reach every cell of the
        ' grid.
        Dim allCells As ArrayList = GetSpannedCells(0, 0, ColumnCount, RowCount)
        For Each cellItem As GridCell In allCells
            cellItem.Selected = False
            cellItem.ClearSelectedTag()
        Next

    End Sub

    ''' <summary>
    ''' Selects the block that GetSpannedCells returns for the given range. Selection is rewritten
    ''' only when that block differs from the current selected set, so calling again with the same
    ''' range keeps any tag already selected inside the cells.
    ''' </summary>
    Public Sub SetSpannedCellSelected(ByVal fromCol As Integer, ByVal fromRow As Integer, ByVal numOfCol As Integer, ByVal numOfRow As Integer)
        Dim selectedCells As ArrayList = Me.GetSpannedCells(fromCol, fromRow, numOfCol, numOfRow)
        Dim existingSelectedCells As ArrayList = Me.GetSelectedCells()
        Dim isDiff As Boolean = False
        ' With equal counts, containment of each existing cell in the new block means the sets
        ' match; a different count alone is enough to rebuild.
        If selectedCells.Count = existingSelectedCells.Count Then
            For Each existingCell As GridCell In existingSelectedCells
                If Not selectedCells.Contains(existingCell) Then
                    isDiff = True
                    Exit For
                End If
            Next
        Else
            isDiff = True
        End If

        If isDiff Then
            Me.ClearAllSelection()
            For Each cell As GridCell In selectedCells
                cell.Selected = True
                ' A freshly selected cell starts with no tag chosen inside it.
                cell.ClearSelectedTag()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selects columns fromCol through fromCol+numOfCol-1, which must exist or the indexer throws;
    ''' a numOfCol of 0 only clears the selection.
    ''' </summary>
    Public Sub SetColumnSelected(ByVal fromCol As Integer, ByVal numOfCol As Integer)
        Me.ClearAllSelection()
        Dim gridCol As GridColumn
        Dim i As Integer
        For i = 0 To numOfCol - 1
            gridCol = Me.Columns(i + fromCol)
            gridCol.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Selects rows fromRow through fromRow+numOfRow-1 after clearing; the same range rules as
    ''' SetColumnSelected apply.
    ''' </summary>
    Public Sub SetRowSelected(ByVal fromRow As Integer, ByVal numOfRow As Integer)
        Me.ClearAllSelection()
        Dim rowItem As GridRow
        Dim i As Integer
        For i = 0 To numOfRow - 1
            rowItem = Me.Rows(i + fromRow)
            rowItem.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' When no list is given, scans every cell of the grid; it stops at the first cell that has a
    ''' selected tag.
    ''' </summary>
    Public Function HasSelectedTag(Optional ByVal cells As ArrayList = Nothing) As Boolean
        If cells Is Nothing Then
            cells = Me.GetCells(0, 0, Me.RowCount, Me.ColumnCount)
        End If

        For Each cel As GridCell In cells
            If cel.HasSelectedTags Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region "Insert related functions"
    ''' <summary>
    ''' Finds the line boundary nearest the mouse inside the cell's text. The line height is the
    ''' content height divided by the line count, and the Y offset is rounded to a boundary. For
    ''' example, height 60 with 3 lines gives 20, and Y 35 gives 1.75, which rounds to 2. Math.Round
    ''' rounds halves to even, so Y 30 gives 2 and Y 10 gives 0. The pointer lying right of the text
    ''' forces an append.
    ''' </summary>
    Private Function GetInsertIndex(ByVal hit As HitTestInfo, _
            ByVal mousePos As Point) As Integer

        ' Return a value from 0 to (total number of the lines) 
        ' The index represent where the new line should be inserted


        Dim insertIndex As Integer
        Dim alignTo As Integer
        Dim lineWidth As Single


        Dim cellRect As Rectangle = GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, False)
        Dim contentRect As Rectangle = Me.Rows(hit.RowIndex).Cells(hit.ColumnIndex).ContentBounds
        Dim cell As GridCell = GetCell(hit)
        ' The lines come from the root of the span, so a covered cell sees the same text as its
        ' root; with no lines the only possible index is 0.
        Dim buffer As String() = cell.SpannedBy.FormattedValueArray()
        If buffer.Length = 0 Then
            Return 0
        End If
        ' Determine the line distance
        alignTo = Math.Max(contentRect.Height \ buffer.Length, 1)

        ' A hit on a cell covered by another root always appends after the root's last line.
        If cell.SpannedBy IsNot cell Then
            Return buffer.Length
        End If

        ' contentRect is relative to its cell, so adding cellRect.Top turns it into grid
        ' coordinates to compare with the mouse.
        Dim relativeY As Integer = mousePos.Y - (cellRect.Top + contentRect.Top)
        ' As in GridCell.GetTagIndexUnderMouse, X is measured from where the text is painted.
        Dim relativeX As Integer = mousePos.X - (cellRect.Left + cell.Style.Padding.Left + 1)

        ' Inside the content band the offset is rounded to a boundary; above the band gives 0 and
        ' below it gives the line count.
        If (relativeY > 0) AndAlso (relativeY < contentRect.Height) Then
            insertIndex = Math.Round(relativeY / alignTo)
        ElseIf relativeY <= 0 Then
            insertIndex = 0
        ElseIf relativeY >= contentRect.Height Then
            insertIndex = buffer.Length
        End If

        If insertIndex < 0 Then
            insertIndex = 0
        End If
        ' Rounding the last pixels of a height that is no multiple of the line count can pass the
        ' last line.
        If insertIndex > buffer.Length Then
            insertIndex = buffer.Length
        End If

        ' If the pointer is past the painted end of the line above the boundary, the insert
        ' becomes an append. For example, with lines "ab" and "abcdef", a pointer at boundary 1
        ' but right of "ab" returns 2.
        If insertIndex > 0 Then
            lineWidth = Utils.MeasureDisplayStringWidth(_graphics, buffer(insertIndex - 1), cell.Style.Font)
            If relativeX > lineWidth Then
                Return buffer.Length
            End If
        End If

        ' The same check against the line below the boundary, so a mid-text index needs the
        ' pointer within the width of both neighbouring lines.
        If buffer.Length > insertIndex Then
            lineWidth = Utils.MeasureDisplayStringWidth(_graphics, buffer(insertIndex), cell.Style.Font)
            If relativeX > lineWidth Then
                Return buffer.Length
            End If
        End If

        Return insertIndex
    End Function

#End Region

    ''' <summary>
    ''' The Graphics that GetInsertIndex measures line widths with.
    ''' </summary>
    Public ReadOnly Property Graphic() As Graphics
        Get
            Return _graphics
        End Get
    End Property

    Public ReadOnly Property LayoutManager() As BaseLayout
        Get
            Return _layoutMgr
        End Get
    End Property

    Public Function IsShiftKeyDown() As Boolean
        ' ModifierKeys holds the modifier keys down at this moment, either Shift key giving Shift.
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsCtrlKeyDown() As Boolean
        Return SharedUtils.IsCtrlKeyDown()
    End Function

    ''' <summary>
    ''' Records a pending change as cell → (key → value), creating the inner table on first use.
    ''' Writing the same key again overwrites it, so the last write wins. The keys read back by
    ''' ProcessNewValueHT are "spannedby", "value", "rowspan" and "cellspan".
    ''' </summary>
    Public Sub UpdateNewValueHashtable(ByVal ht As Hashtable, ByVal cell As GridCell, ByVal key As String, ByVal val As Object)
        If Not ht.Contains(cell) Then
            ht.Add(cell, New Hashtable)
        End If

        Dim cellValues As Hashtable = DirectCast(ht(cell), Hashtable)
        If cellValues.Contains(key) Then
            cellValues(key) = val
        Else
            cellValues.Add(key, val)
        End If
    End Sub

    ''' <summary>
    ''' Applies the pending changes. Every value was computed from the grid before any change, so no
    ''' update sees another half-applied. Cells are visited in Hashtable order; within a cell,
    ''' SpannedBy and Value are set before the spans.
    ''' </summary>
    Public Sub ProcessNewValueHT(ByVal ht As Hashtable)

        Dim dictEnumerator As IDictionaryEnumerator = ht.GetEnumerator()
        While dictEnumerator.MoveNext()
            Dim valHT As Hashtable = DirectCast(dictEnumerator.Value, Hashtable)
            Dim cell As GridCell = DirectCast(dictEnumerator.Key, GridCell)

            If valHT.Contains("spannedby") Then : cell.SpannedBy = DirectCast(valHT("spannedby"), GridCell) : End If
            If valHT.Contains("value") Then : cell.Value = DirectCast(valHT("value"), String) : End If
            If valHT.Contains("spannedby") Then : cell.SpannedBy = DirectCast(valHT("spannedby"), GridCell) : End If
            If valHT.Contains("rowspan") Then : cell.RowSpan = DirectCast(valHT("rowspan"), Integer) : End If
            If valHT.Contains("cellspan") Then : cell.CellSpan = DirectCast(valHT("cellspan"), Integer) : End If
        End While
    End Sub

    ''' <summary>
    ''' With deleteCells False, only the rows' cells are passed to RemoveCells and the rows stay.
    ''' Otherwise each row in turn has its tags and ids collected, its spans re-rooted or shrunk,
    ''' and is then removed. A single RemoveFromGrid event reports everything at the end.
    ''' </summary>
    Public Sub RemoveRows(ByVal rowsToRemove As ArrayList, ByVal raiseTagRemoveEvent As Boolean, ByVal deleteCells As Boolean)
        Dim cells As New ArrayList

        If Not deleteCells Then ' just clear the value
            For Each row As GridRow In rowsToRemove
                cells.AddRange(row.Cells)
            Next
            Me.RemoveCells(cells, raiseTagRemoveEvent)
            Return
        End If

        ' Deleting
        Dim removedTags As New Hashtable
        Dim removedIds As New ArrayList
        For Each row As GridRow In rowsToRemove
            For Each cell As GridCell In row.Cells
                ' Only root cells with both Border.Top and Border.Bottom set contribute their tags
                ' and ids.
                If (cell.SpannedBy Is cell AndAlso cell.Border.Top AndAlso cell.Border.Bottom) Then
                    If cell.StringValue <> "" Then
                        Dim tags As ArrayList = cell.GetGenAndASPXTagsInAllDomLevel()
                        For Each tag As Parser.Tag In tags
                            If tag.HasIdentifier Then
                                ' removedTags is keyed by identifier, so Hashtable.Add throws if
                                ' two deleted cells yield the same identifier.
                                removedTags.Add(tag.Identifier, tag)
                            End If
                        Next
                    End If

                    If AttributeType.HasAttribute(cell.Attributes, "id") Then
                        removedIds.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                    End If
                End If
            Next

            Dim ht As New Hashtable
            For Each cell As GridCell In row.Cells
                ' A root spanning further down hands its role to the cell below: each covered cell
                ' points to newRoot, which takes the text, one row less and the same CellSpan. For
                ' example, a root at row 4 with RowSpan 3 and CellSpan 2 gives newRoot at row 5
                ' RowSpan 2 and CellSpan 2.
                If cell.SpannedBy Is cell AndAlso cell.RowSpan > 1 Then
                    Dim spannedCells As ArrayList = Me.GetSpannedCells(cell.ColumnIndex, cell.RowIndex, 1, 1)
                    Dim newRoot As GridCell = Me.GetCell(cell.RowIndex + 1, cell.ColumnIndex)
                    For Each spannedCell As GridCell In spannedCells
                        UpdateNewValueHashtable(ht, spannedCell, "spannedby", newRoot)
                        UpdateNewValueHashtable(ht, newRoot, "value", cell.StringValue)
                    Next
                    UpdateNewValueHashtable(ht, newRoot, "rowspan", cell.RowSpan - 1)
                    UpdateNewValueHashtable(ht, newRoot, "cellspan", cell.CellSpan)

                    ' newRoot.SpannedBy still returns the old root here, because ht has not been
                    ' applied yet.
                    UpdateNewValueHashtable(ht, newRoot.SpannedBy, "rowspan", newRoot.SpannedBy.RowSpan - 1)
                Else
                    ' Every other cell shrinks its root's RowSpan by one. When a span covers
                    ' several columns of this row, each covered cell writes the same value
                    ' computed from the unchanged RowSpan, so the root loses only one. For
                    ' example, RowSpan 3 is written as 2 twice.
                    UpdateNewValueHashtable(ht, cell.SpannedBy, "rowspan", cell.SpannedBy.RowSpan - 1)
                End If
            Next
            ' Applied before removal so the cells below already carry the moved spans when the row
            ' disappears.
            ProcessNewValueHT(ht)

            ' Rows are removed by object, not by index, so the index shift after each removal
            ' does not affect the remaining entries of rowsToRemove.
            Me.Rows.Remove(row)
            ' The removed row object is still readable, so its id is taken after removal.
            If AttributeType.HasAttribute(row.Attributes, "id") Then
                removedIds.Add(AttributeType.GetAttributeValue(row.Attributes, "id"))
            End If
        Next

        ' One event covers the whole batch.
        If raiseTagRemoveEvent Then
            Dim tagList As New ArrayList(removedTags.Values)
            RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(tagList, removedIds))
        End If
    End Sub

    ''' <summary>
    ''' Column counterpart of RemoveRows. Contributing roots need Border.Left and Border.Right and
    ''' must not be section headers. A root hands its role rightward when its right border is not
    ''' set.
    ''' </summary>
    Public Sub RemoveColumns(ByVal colsToRemove As ArrayList, ByVal raiseTagRemoveEvent As Boolean, ByVal deleteCells As Boolean)
        Dim cells As New ArrayList

        If Not deleteCells Then ' just clear the value
            For Each col As GridColumn In colsToRemove
                cells.AddRange(col.GetCells())
            Next
            Me.RemoveCells(cells, raiseTagRemoveEvent)
            Return
        End If

        ' Deleting
        Dim removedTags As New Hashtable
        Dim removedIds As New ArrayList
        For Each col As GridColumn In colsToRemove
            For Each row As GridRow In Me.Rows
                Dim cell As GridCell = row.Cells(col.Index)
                If cell.SpannedBy Is cell AndAlso cell.Border.Left AndAlso cell.Border.Right AndAlso Not cell.IsSectionHeader Then
                    If cell.StringValue <> "" Then
                        Dim tags As ArrayList = cell.GetGenAndASPXTagsInAllDomLevel()
                        For Each tag As Parser.Tag In tags
                            If tag.HasIdentifier Then
                                removedTags.Add(tag.Identifier, tag)
                            End If
                        Next
                    End If

                    If AttributeType.HasAttribute(cell.Attributes, "id") Then
                        removedIds.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                    End If
                End If
            Next

            Dim ht As New Hashtable
            For Each row As GridRow In Me.Rows
                Dim cell As GridCell = row.Cells(col.Index)
                ' The new root is the cell to the right; it takes the text, the same RowSpan and
                ' one column less. For example, a root at column 2 with CellSpan 3 gives newRoot
                ' at column 3 CellSpan 2.
                If Not cell.Border.Right AndAlso cell.SpannedBy Is cell Then
                    Dim spannedCells As ArrayList = Me.GetSpannedCells(cell.ColumnIndex, cell.RowIndex, 1, 1)
                    Dim newRoot As GridCell = Me.GetCell(cell.RowIndex, cell.ColumnIndex + 1)
                    For Each spannedCell As GridCell In spannedCells
                        UpdateNewValueHashtable(ht, spannedCell, "spannedby", newRoot)
                        UpdateNewValueHashtable(ht, newRoot, "value", cell.StringValue)
                    Next
                    UpdateNewValueHashtable(ht, newRoot, "rowspan", cell.RowSpan)
                    UpdateNewValueHashtable(ht, newRoot, "cellspan", cell.CellSpan - 1)

                    ' Because ht is not applied yet, newRoot.SpannedBy still reads the old root
                    ' here.
                    UpdateNewValueHashtable(ht, newRoot.SpannedBy, "cellspan", newRoot.SpannedBy.CellSpan - 1)
                Else
                    ' Other cells shrink their root's CellSpan by one; repeated entries for the
                    ' same root carry the same value.
                    UpdateNewValueHashtable(ht, cell.SpannedBy, "cellspan", cell.SpannedBy.CellSpan - 1)
                End If
            Next
            ProcessNewValueHT(ht)

            ' col.Index is read fresh on each pass, so after earlier removals it still gives the
            ' column's current position.
            Me.Columns.Remove(col)
        Next
        If raiseTagRemoveEvent Then
            Dim tagList As New ArrayList(removedTags.Values)
            RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(tagList, removedIds))
        End If
    End Sub

    ''' <summary>
    ''' The current tag is the explicitly selected tag, or else the only identified tag of the
    ''' current cell's root. CurrentTagChanged is raised when the identifier differs from
    ''' _currentTagId, with Nothing when the tag goes away, or every time when enforced is True. For
    ''' example, reporting the same tag twice raises nothing the second time.
    ''' </summary>
    Public Sub RaiseCurrentTagChangedIfNecessary(Optional ByVal enforced As Boolean = False)
        Dim curTag As Parser.Tag
        Dim selectedTag As Parser.Tag = Me.GetSelectedTag()
        curTag = Nothing
        If selectedTag IsNot Nothing Then
            curTag = selectedTag
        ElseIf Not CurrentCell Is Nothing Then
            Dim rootCell As GridCell = DirectCast(CurrentCell, GridCell).SpannedBy
            If rootCell.SpannedBy.TagsWithIdentifiers().Length = 1 Then
                curTag = rootCell.SpannedBy.TagsWithIdentifiers()(0)
            End If
        End If

        ' An empty _currentTagId stands for "no current tag", so a tag-less state is reported only
        ' once.
        If curTag Is Nothing AndAlso _currentTagId <> "" Then
            _currentTagId = ""
            RaiseEvent CurrentTagChanged(Nothing)
        ElseIf curTag IsNot Nothing AndAlso curTag.Identifier <> _currentTagId Then
            _currentTagId = curTag.Identifier
            RaiseEvent CurrentTagChanged(curTag)
        ElseIf enforced Then
            RaiseEvent CurrentTagChanged(curTag)
        End If
    End Sub


#Region "IDEPaneResizable implementation"

    ''' <summary>
    ''' Fills the selected column and row from CurrentCell and the left column and upper row from
    ''' FirstDisplayedCell, using -1 when either is absent. RightColumn, BottomRow and LayoutName
    ''' are always -1, -1 and "".
    ''' </summary>
    Overloads Public ReadOnly Property Position() As Position
        Get
            Dim p As New Position(-1, -1, -1, -1, -1, -1, "")

            If CurrentCell Is Nothing Then
                p.SelectedColumn = -1
                p.SelectedRow = -1
            Else
                p.SelectedColumn = CurrentCell.ColumnIndex
                p.SelectedRow = CurrentCell.RowIndex
            End If

            If FirstDisplayedCell Is Nothing Then
                p.LeftColumn = -1
                p.UpperRow = -1
            Else
                p.LeftColumn = FirstDisplayedCell.ColumnIndex
                p.UpperRow = FirstDisplayedCell.RowIndex
            End If

            p.LayoutName = ""
            p.RightColumn = -1
            p.BottomRow = -1

            Return p
        End Get
    End Property

    ''' <summary>
    ''' The identifier last reported by RaiseCurrentTagChangedIfNecessary; "" when there is none.
    ''' </summary>
    Public ReadOnly Property CurrentTagID() As String
        Get
            Return _currentTagId
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Finds the used extent of the grid, widened so that no span crosses its edge, and walks the
    ''' rows in sections split at section-header rows. A section is kept only if one of its cells
    ''' has text, and each kept row becomes a RowControl of its root cells' ColumnControls. The rows
    ''' and cloned table attributes are set on a Clone of the layout manager's DataLayout.
    ''' </summary>
    Public Function GetDataLayout(Optional ByVal includeEmptyRowsAndCols As Boolean = False, Optional ByVal getSelectedOnly As Boolean = False) As DataLayout
        Dim res As DataLayout
        Dim rows, finalResultRows As New ArrayList
        Dim skip As Boolean = True
        Dim latestColumn As Integer = 0
        Dim latestRow As Integer = 0
        Dim i As Integer
        If includeEmptyRowsAndCols Then
            latestColumn = Me.ColumnCount - 1
            latestRow = Me.RowCount - 1
        Else
            ' Determine lastest Row
            For i = Me.RowCount - 1 To 0 Step -1
                ' Scans upward to the last row whose cells' roots hold text; if every row is
                ' empty, latestRow ends at 0.
                Dim curRow As GridRow = Me.GetRow(i)
                Dim cells As ArrayList = curRow.GetCells()
                skip = Not Me.HasNonEmptyCell(cells)
                latestRow = i
                If Not skip Then
                    Exit For
                End If
            Next

            ' Checking for the right most column.
            ' Right most column = column with at least one non empty & un spanned by cell.
            ' And all the cells to the left need not necessarily be non empty.
            ' Useful when sectional headers are present. 
            For i = Me.ColumnCount - 1 To 0 Step -1
                ' Same scan for columns; latestColumn ends at 0 when all columns are empty.
                Dim curColumn As GridColumn = Me.GetColumn(i)
                Dim cells As ArrayList = curColumn.GetCells()
                skip = Not Me.HasNonEmptyCell(cells)
                latestColumn = i
                If Not skip Then
                    Exit For
                End If
            Next

            Dim r As Integer
            Dim c As Integer

            Dim nextIteration As Boolean
            ' Grows the extent while a span crosses it, one row and one column per pass. For
            ' example, with latestRow 5 and a root at row 4 with RowSpan 3, 4+3-1 = 6 > 5 gives 6;
            ' the next pass is stable.
            Do
                nextIteration = False
                Dim nextIterationByRow As Boolean = False
                ' We have to look at all the cells in the latestRow and latestColumn
                For r = 0 To latestRow
                    For c = 0 To latestColumn
                        Dim cell As GridCell = Me.GetCell(r, c)
                        Dim parent As GridCell = cell.SpannedBy
                        If cell.RowIndex = latestRow Then
                            If parent.RowIndex + parent.RowSpan - 1 > latestRow Then
                                nextIterationByRow = True
                            End If
                        End If

                        If cell.ColumnIndex = latestColumn Then
                            If parent.ColumnIndex + parent.CellSpan - 1 > latestColumn Then : nextIteration = True : End If
                        End If
                    Next
                Next
                If nextIterationByRow Then : latestRow += 1 : End If
                If nextIteration Then : latestColumn += 1 : End If

                If Not nextIterationByRow AndAlso Not nextIteration Then
                    Exit Do
                End If
            Loop
        End If

        'Construct Result
        Dim layoutRowControl As RowControl
        Dim layoutRow As GridRow
        skip = True
        For i = 0 To latestRow
            layoutRow = Me.GetRow(i)
            ' skip enters this loop True, so the rows before the first header are kept only if
            ' one of their cells has a value, as a section's are.
            If layoutRow.IsSectionHeader Then
                '
                ' Add all the valid rows to the finalResultRow arraylist
                '
                If Not skip Then
                    ' The previous section's rows are kept only if one of its cells had text.
                    finalResultRows.AddRange(DirectCast(rows.ToArray(GetType(RowControl)), RowControl()))
                End If
                rows = New ArrayList
                skip = True
            End If

            If Not layoutRow.IsSectionHeader Then
                Dim validCol As ArrayList = New ArrayList
                Dim cell As GridCell
                Dim j As Integer
                For j = 0 To latestColumn
                    cell = Me.GetCell(i, j)
                    ' Covered cells add no column, but the jump lands on the text check, so their
                    ' own StringValue still counts toward keeping the section.
                    If cell.SpannedBy IsNot cell Then
                        GoTo SkipColumn
                    End If
                    ' In selected-only mode a root qualifies when it, its row or its column is
                    ' selected.
                    If getSelectedOnly Then
                        If (cell.Selected OrElse _
                         cell.Row.Selected OrElse _
                         cell.Column.Selected) Then
                            validCol.Add(cell.GetColumnControl)
                        End If
                    Else
                        validCol.Add(cell.GetColumnControl)
                    End If
SkipColumn:
                    If cell.StringValue <> "" Then
                        skip = False
                    End If
                Next
                ' Rows with no qualifying cells, such as unselected rows in selected-only mode,
                ' are left out.
                If validCol.Count > 0 Then
                    layoutRowControl = layoutRow.GetRowControl()
                    layoutRowControl.Cell = DirectCast(validCol.ToArray(GetType(ColumnControl)), ColumnControl())
                    rows.Add(layoutRowControl)
                End If
            End If
        Next

        ' Flushes the last section. includeEmptyRowsAndCols keeps it even when empty, but earlier
        ' empty sections are still dropped.
        If Not skip OrElse includeEmptyRowsAndCols Then
            '
            ' Add all the valid rows to the finalResultRow arraylist
            '
            finalResultRows.AddRange(DirectCast(rows.ToArray(GetType(RowControl)), RowControl()))
        End If

        res = LayoutManager.DataLayout.Clone()
        res.Row = DirectCast(finalResultRows.ToArray(GetType(RowControl)), RowControl())
        res.TableAttributes = AttributeType.Clone(_tableAttributes)

        Return res
    End Function

    ''' <summary>
    ''' Each column's header text comes from GetColumnName for its current index.
    ''' </summary>
    Private Sub UpdateColumnHeaderText()
        Dim col As GridColumn
        For Each col In Me.Columns
            col.HeaderText = Me.GetColumnName(col.Index)
        Next
    End Sub

    ''' <summary>
    ''' Numbers only non-section rows, from 1. For example, rows [section, data, data, section,
    ''' data] get no text, 1, 2, no text and 3.
    ''' </summary>
    Private Sub UpdateRowHeaderText()
        Dim i As Integer = 1
        Dim rowItem As GridRow
        For Each rowItem In Me.Rows
            If Me.GetCell(rowItem.Index, 0).IsSectionHeader Then
                DirectCast(rowItem.HeaderCell, RowHeaderCell).HeaderText = Nothing
            Else
                DirectCast(rowItem.HeaderCell, RowHeaderCell).HeaderText = Convert.ToString(i)
                i += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads each cell's root, so a covered cell counts as non-empty when its root has text; an
    ''' empty list gives False.
    ''' </summary>
    Public Function HasNonEmptyCell(ByVal cells As ArrayList) As Boolean
        For Each c As GridCell In cells
            If c.SpannedBy.StringValue <> "" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' False as soon as GetFirstCellInSection finds a cell in any section; with no sections the
    ''' result is True.
    ''' </summary>
    Public Function IsAllSectionEmpty() As Boolean
        Dim i, sectionRowSize As Integer
        For i = 0 To _layoutMgr.RowSections.Length - 1
            sectionRowSize = Me.GetSectionRowSize(i)
            If GetFirstCellInSection(i) IsNot Nothing Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps only root cells; Nothing gives an empty list.
    ''' </summary>
    Public Shared Function FilterNonSpannedCell(ByVal cells As ArrayList) As ArrayList
        Dim finalresult As New ArrayList()
        If Not cells Is Nothing Then
            For Each cel As GridCell In cells
                If cel.SpannedBy Is cel Then
                    finalresult.Add(cel)
                End If
            Next
        End If
        Return finalresult
    End Function

    ''' <summary>
    ''' Cells without text are ignored, so an empty selection or one of blank cells gives True.
    ''' </summary>
    Private Function SelectedCellHasTabContainer() As Boolean
        For Each cell As GridCell In Me.GetSelectedCells
            If cell.StringValue <> "" AndAlso Not cell.HasTabContainer Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The menu comes from whoever handles SendCommand, through cmd.ReturnObj. Tags named "gen:…"
    ''' in any case send their Name attribute and local name; anything else sends two empty strings.
    ''' </summary>
    Public Function GetPropertyMenuMI(ByVal selectedTag As Parser.Tag) As ToolStripMenuItem
        If selectedTag IsNot Nothing AndAlso selectedTag.Name.StartsWith("gen:", StringComparison.InvariantCultureIgnoreCase) Then
            Dim cmd As New DataGridCommand(CommandType.GetPropertyMenu, New Object() {selectedTag.GetAttribute("Name"), selectedTag.LocalName})
            RaiseEvent SendCommand(cmd)
            Return DirectCast(cmd.ReturnObj, ToolStripMenuItem)
        Else
            Dim cmd As New DataGridCommand(CommandType.GetPropertyMenu, New Object() {"", ""})
            RaiseEvent SendCommand(cmd)
            Return DirectCast(cmd.ReturnObj, ToolStripMenuItem)
        End If
    End Function

    ''' <summary>
    ''' Identifiers sent: the panel control name when set, then either the selected tag's identifier
    ''' or, without one, those of all tags in the selected cells.
    ''' </summary>
    Public Function GetQueryMenuMI() As ToolStripMenuItem
        Dim ids As New ArrayList
        If _layoutMgr.DataLayout.PanelControlName <> "" Then
            ids.Add(_layoutMgr.DataLayout.PanelControlName)
        End If

        Dim selectedTag As Parser.Tag = GetSelectedTag()
        Dim tags As ArrayList = GetTagsInSelectedCells()

        If selectedTag IsNot Nothing Then
            ids.Add(selectedTag.Identifier)
        ElseIf tags.Count > 0 Then
            Dim t As Parser.Tag
            For Each t In tags
                ids.Add(t.Identifier)
            Next
        End If

        Dim cmd As New DataGridCommand(CommandType.GetQueryMenu, New Object() {DirectCast(ids.ToArray(GetType(String)), String())})
        RaiseEvent SendCommand(cmd)
        Return DirectCast(cmd.ReturnObj, ToolStripMenuItem)
    End Function

    ''' <summary>
    ''' Signatures of the events the grid raises.
    ''' </summary>
    Public Delegate Sub CellChangedEventHandler()
    Public Delegate Sub CurrentTagChangedEventHandler(ByVal tag As Parser.Tag)
    Public Delegate Sub ExistingControlDragAndMovedEventHandler()
    Public Delegate Sub LayoutChangedEventHandler(ByVal e As LayoutChangedArgs)
    Public Delegate Sub NewControlDroppingEventHandler(ByVal e As DropEventArgs)
    Public Delegate Sub RemoveFromGridEventHandler(ByVal e As RemoveFromGridEventArgs)

End Class
