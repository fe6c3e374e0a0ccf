' Supplies the grid's drag-and-drop, keyboard, double-click and scroll behaviour, plus the cut
' query for the edit interface. OnDragOver runs on every pointer move while dragging: it may first
' auto-scroll the view near the edges, then it picks the drop effect and updates the drop targets
' in _dragDropCellInfo, _dragDropRowInfo or _dragDropColInfo, repainting only when a target
' changes so the insertion markers follow the pointer. OnDragDrop picks DropInCells,
' DropInRowHeaders or DropInColumnHeaders by hit-test area and raises LayoutChanged when one
' reports a change; it and OnDragLeave both clear all drag state. OnKeyDown moves the selected
' cells, rows or columns, skipping section headers and growing the grid at its bottom or right
' edge, and records the new anchor in _selectStartInfo, which OnDragOver later compares against.
' Zoom, double-click and the cut query are sent outward through the SendCommand event for handlers
' to act on.
#Region " Imports namespace "
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik
#End Region

Partial Public Class Grid
    Inherits System.Windows.Forms.DataGridView
    Implements CSharpUtilities.MenuManagers.ISupportsEdit

    ' Implement ISupportsEdit to be able to transfer selected cell text between custom data grid views

#Region " Class members "

    'VARIABLES RELATED TO THE DRAG-DROP IMPLEMENTATION

    'the DataGridView.SetPrivateScrollPosition method has been removed in preview release 6
    'SetDataGridViewScrollPosition is the only workaround so far

    'used to support column switching

#End Region

    'DRAG AND DROP HANDLERS

    Protected Overrides Sub OnDragOver(ByVal e As System.Windows.Forms.DragEventArgs)
        DisplayDebugMessage("OnDragOver is called")

        MyBase.OnDragOver(e)

        'this code scrolls the scroll bar horizontally and vertically when a dragged item is dragged close to the borders of this data grid view
        Dim clientPoint As Point = Me.PointToClient(New Point(e.X, e.Y))
        ' The hit test uses client coordinates, while the edge tests below compare the raw screen
        ' coordinates in e.X and e.Y against screen points of the control's corners.
        Dim infoUnderMouse As HitTestInfo = Me.HitTest(clientPoint.X, clientPoint.Y)
        Dim scrolled As Boolean = False

        ' _autoScrollCounter cycles 0, 1, 2, so the view scrolls on at most one DragOver call in
        ' three. The other two calls re-check the same edge conditions only to keep scrolled True,
        ' which stops the reference point from moving while an edge scroll is under way.
        If Me._autoScrollCounter = 0 Then

            ' _autoScrollPoint is the last pointer position where no scroll happened. After
            ' OnDragLeave or OnDragDrop sets it to Nothing, it is (0,0), so the first DragOver
            ' never scrolls and just records a fresh reference point.
            If Me._autoScrollPoint.X > 0 AndAlso Me._autoScrollPoint.Y > 0 Then
                'IM THROTTLING THE DRAW OPERATION BY A FACTOR OF 3.
                'I BELIEVE THIS DOESN'T SLOW DOWN IN ANY PERCEIVABLE MANNER AND IMPROVES DRAW SPEED A GREAT DEAL
                If Me.GetSelectedColumns().Count = 0 Then
                    ' Scrolls up one row when the pointer is within the column-header height of
                    ' the top edge, a row above is hidden, and the pointer is higher than the
                    ' reference point. Vertical scrolling is skipped while whole columns are being
                    ' dragged. Example: reference Y=30, pointer Y=10 inside the header band, first
                    ' row 5: every third call the first row steps 5, 4, 3, and so on.
                    If e.Y <= Me.PointToScreen(New Point(0, 0)).Y + Me.Columns(0).HeaderCell.Size.Height AndAlso Me.FirstDisplayedScrollingRowIndex > 0 AndAlso clientPoint.Y < Me._autoScrollPoint.Y Then
                        Me.FirstDisplayedScrollingRowIndex = Me.FirstDisplayedScrollingRowIndex - 1
                        scrolled = True
                    End If
                    ' The bottom band is 20 pixels tall, and the pointer must also be lower than
                    ' the reference point, so a pointer that rests in the band keeps scrolling
                    ' only while it stays below where scrolling began.
                    If e.Y >= Me.PointToScreen(New Point(Me.Width, Me.Height)).Y - 20 AndAlso Me.FirstDisplayedScrollingRowIndex < Me.RowCount - 1 AndAlso clientPoint.Y > Me._autoScrollPoint.Y Then
                        Me.FirstDisplayedScrollingRowIndex = Me.FirstDisplayedScrollingRowIndex + 1
                        scrolled = True
                    End If
                End If

                If Me.GetSelectedRows().Count = 0 Then
                    ' The left band is as wide as the row headers, and horizontal scrolling is
                    ' skipped while whole rows are being dragged.
                    If e.X <= Me.PointToScreen(New Point(0, 0)).X + Me.Rows(0).HeaderCell.Size.Width AndAlso Me.FirstDisplayedScrollingColumnIndex >= 0 AndAlso clientPoint.X < Me._autoScrollPoint.X Then
                        ' When column 0 is already first but partly scrolled out of view, as the
                        ' offset recorded by OnScroll shows, setting the first column to 1 and
                        ' then back to 0 makes the grid show column 0 in full.
                        If Me.FirstDisplayedScrollingColumnIndex = 0 AndAlso Me.ColumnCount > 1 AndAlso Me.ScrollPosition > 0 Then
                            Me.FirstDisplayedScrollingColumnIndex = 1
                            Me.FirstDisplayedScrollingColumnIndex = 0
                        ElseIf Me.FirstDisplayedScrollingColumnIndex > 0 Then
                            Me.FirstDisplayedScrollingColumnIndex = Me.FirstDisplayedScrollingColumnIndex - 1
                        End If

                        scrolled = True
                    End If
                    ' The right band is 20 pixels wide and only scrolls while a column to the
                    ' right of the first displayed one exists.
                    If e.X >= Me.PointToScreen(New Point(Me.Width, Me.Height)).X - 20 AndAlso Me.FirstDisplayedScrollingColumnIndex < Me.ColumnCount - 1 AndAlso clientPoint.X > Me._autoScrollPoint.X Then
                        Me.FirstDisplayedScrollingColumnIndex = Me.FirstDisplayedScrollingColumnIndex + 1
                        scrolled = True
                    End If
                End If
            End If

        Else

            ' These are the same edge tests without scrolling. A true result keeps the reference
            ' point in place until the next scrolling call.
            If Me._autoScrollPoint.X > 0 AndAlso Me._autoScrollPoint.Y > 0 Then
                If Me.GetSelectedColumns().Count = 0 Then
                    If e.Y <= Me.PointToScreen(New Point(0, 0)).Y + Me.Columns(0).HeaderCell.Size.Height AndAlso Me.FirstDisplayedScrollingRowIndex > 0 AndAlso clientPoint.Y < Me._autoScrollPoint.Y Then
                        scrolled = True
                    End If
                    If e.Y >= Me.PointToScreen(New Point(Me.Width, Me.Height)).Y - 20 AndAlso Me.FirstDisplayedScrollingRowIndex < Me.RowCount - 1 AndAlso clientPoint.Y > Me._autoScrollPoint.Y Then
                        scrolled = True
                    End If
                End If

                If Me.GetSelectedRows().Count = 0 Then
                    If e.X <= Me.PointToScreen(New Point(0, 0)).X + Me.Rows(0).HeaderCell.Size.Width AndAlso Me.FirstDisplayedScrollingColumnIndex > 0 AndAlso clientPoint.X < Me._autoScrollPoint.X Then
                        scrolled = True
                    End If
                    If e.X >= Me.PointToScreen(New Point(Me.Width, Me.Height)).X - 20 AndAlso Me.FirstDisplayedScrollingColumnIndex < Me.ColumnCount - 1 AndAlso clientPoint.X > Me._autoScrollPoint.X Then
                        scrolled = True
                    End If
                End If
            End If
        End If

        ' The reference point moves only on calls that did not scroll, so pulling the pointer back
        ' toward the centre re-arms the edge test from the new position.
        If Not scrolled Then
            Me._autoScrollPoint = clientPoint
        End If

        ' The counter wraps after 2, giving the one-in-three scroll rate.
        Me._autoScrollCounter += 1
        If Me._autoScrollCounter > 2 Then Me._autoScrollCounter = 0
        'END

        If infoUnderMouse.RowIndex >= 0 AndAlso infoUnderMouse.ColumnIndex >= 0 Then
            Dim cellUnderMouse As GridCell = Me.GetCell(infoUnderMouse)

            ' Drops are judged in this order: section header, then tree-view node, then a drag
            ' from inside this grid (only while it has focus). In the inner case, an empty
            ' _draggedGenTagName means whole cells, rows or columns are being dragged, and
            ' anything else means a tag is being moved within a cell.
            If cellUnderMouse.IsSectionHeader Then 'dropping an item into a section header is never allowed
                e.Effect = DragDropEffects.None
            ElseIf e.Data.GetDataPresent("System.Windows.Forms.TreeNode") Then  'dropping from the tree view
                Dim node As TreeNode = e.Data.GetData("System.Windows.Forms.TreeNode")

                If node Is Nothing Then
                    e.Effect = DragDropEffects.None
                Else
                    ' The node's Tag is cast to IDragNDropObject with no type check, so a tree
                    ' node dragged in must carry such an object in its Tag.
                    Dim dragObject As GalvaVik.DesignerUI.IDragNDropObject = node.Tag

                    ' A copy is allowed only if the dragged object accepts the section of the
                    ' target cell and GetInsertIndex finds a valid insertion slot, meaning 0 or
                    ' more, at the pointer.
                    If dragObject.CanDrop(Me.GetCellSection(cellUnderMouse)) AndAlso Me.GetInsertIndex(infoUnderMouse, clientPoint) >= 0 Then
                        e.Effect = DragDropEffects.Copy
                    Else
                        e.Effect = DragDropEffects.None
                    End If
                End If
            ElseIf Me.Focused Then

                ' A row or column drag that reaches the cell area is refused. Its target index is
                ' set back to -1 and the grid repaints once so the old insertion line disappears.
                If Me._draggedGenTagName = "" Then  'drag and drop remaining cells
                    If Me._dragDropRowInfo IsNot Nothing Then  'we are moving a row header
                        e.Effect = DragDropEffects.None
                        If Me._dragDropRowInfo.RowIndexToDrop <> -1 Then   'refresh to show no more insertion marker line
                            Me._dragDropRowInfo.RowIndexToDrop = -1
                            Me.Refresh()
                        End If
                    ElseIf Me._dragDropColInfo IsNot Nothing Then

                        e.Effect = DragDropEffects.None
                        If Me._dragDropColInfo.ColumnIndexToDrop <> -1 Then   'refresh to show no more insertion marker line
                            Me._dragDropColInfo.ColumnIndexToDrop = -1
                            Me.Refresh()
                        End If
                    Else
                        'moving a cell (or multiple cells) around
                        Dim oldTopRowIndexToDrop As Int32 = Me._dragDropCellInfo.TopRowIndexToDrop
                        Dim oldBottomRowIndexToDrop As Int32 = Me._dragDropCellInfo.BottomRowIndexToDrop
                        Dim oldLeftColIndexToDrop As Int32 = Me._dragDropCellInfo.LeftColumnIndexToDrop
                        Dim oldRightColIndexToDrop As Int32 = Me._dragDropCellInfo.RightColumnIndexToDrop

                        ' In _draggingCellOffset, X holds a row offset and Y a column offset, as
                        ' the subtraction shows. The target top-left cell is the cell under the
                        ' pointer minus the offset of the grab point within the dragged block.
                        Dim dropTopLeftCell As GridCell = Me.GetCell(infoUnderMouse.RowIndex - Me._draggingCellOffset.X, infoUnderMouse.ColumnIndex - Me._draggingCellOffset.Y) 'gets the top/left cell we are dragging over
                        Dim draggedTopLeftCell As GridCell = Me.GetCell(Me._dragDropCellInfo.TopRowIndexDragging, Me._dragDropCellInfo.LeftColumnIndexDragging) 'gets the top/left cell of the dragged section
                        e.Effect = DragDropEffects.Move

                        ' The target rectangle keeps the size of the dragged block. Example:
                        ' offset (1,2), pointer on row 5, column 7, block 3 rows by 2 columns:
                        ' target rows 4 to 6 and columns 5 to 6.
                        Me._dragDropCellInfo.TopRowIndexToDrop = infoUnderMouse.RowIndex - Me._draggingCellOffset.X
                        Me._dragDropCellInfo.BottomRowIndexToDrop = infoUnderMouse.RowIndex - Me._draggingCellOffset.X + Me._dragDropCellInfo.DraggingRowSize - 1
                        Me._dragDropCellInfo.LeftColumnIndexToDrop = infoUnderMouse.ColumnIndex - Me._draggingCellOffset.Y
                        Me._dragDropCellInfo.RightColumnIndexToDrop = infoUnderMouse.ColumnIndex - Me._draggingCellOffset.Y + Me._dragDropCellInfo.DraggingColumnSize - 1

                        Try
                            ' Each refusal below uses Exit Sub, but the Finally block still runs,
                            ' so a refused target is reset to -1 and the grid repaints if the
                            ' marker moved. If every check passes, the effect stays Move from
                            ' above.
                            If dropTopLeftCell Is Nothing Then 'invalid drop location
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            'dragging on the same cell... do nothing
                            If dropTopLeftCell Is draggedTopLeftCell Then
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            ' Cells may only move within their own section.
                            If Me.GetCellSection(draggedTopLeftCell) <> Me.GetCellSection(dropTopLeftCell) Then
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            'make sure the dragged section does not go over any section header
                            If Me.HasSectionHeader(Me._dragDropCellInfo.TopRowIndexToDrop, Me._dragDropCellInfo.DraggingRowSize) Then
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                            'make sure there is still one single cell on each row of the dragging section in the section to be dropped into
                            'because the spanning cells' section is always the same section...
                            Dim dropSpannedCells As ArrayList = Me.GetSpannedCells(Me._dragDropCellInfo.LeftColumnIndexToDrop, Me._dragDropCellInfo.TopRowIndexToDrop, Me._dragDropCellInfo.DraggingColumnSize, Me._dragDropCellInfo.DraggingRowSize)
                            ' The drop is refused when the target area covers a different number
                            ' of spanned cells than the dragged block, so merged cells are never
                            ' split or overlapped by the move.
                            Dim draggedSpannedCells As ArrayList = Me.GetSpannedCells(Me._dragDropCellInfo.LeftColumnIndexDragging, Me._dragDropCellInfo.TopRowIndexDragging, Me._dragDropCellInfo.DraggingColumnSize, Me._dragDropCellInfo.DraggingRowSize)

                            If dropSpannedCells.Count <> draggedSpannedCells.Count Then
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If

                        Catch
                        Finally
                            ' Any refusal, including one caused by a null target, stores -1 in all
                            ' four target indexes, which means no drop marker is drawn.
                            If e.Effect = DragDropEffects.None Then
                                Me._dragDropCellInfo.TopRowIndexToDrop = -1
                                Me._dragDropCellInfo.BottomRowIndexToDrop = -1
                                Me._dragDropCellInfo.LeftColumnIndexToDrop = -1
                                Me._dragDropCellInfo.RightColumnIndexToDrop = -1
                            End If

                            ' Repaints only when the target rectangle actually changed, since
                            ' DragOver fires on every pointer move.
                            If Me._dragDropCellInfo.TopRowIndexToDrop <> oldTopRowIndexToDrop OrElse Me._dragDropCellInfo.BottomRowIndexToDrop <> oldBottomRowIndexToDrop OrElse Me._dragDropCellInfo.LeftColumnIndexToDrop <> oldLeftColIndexToDrop OrElse Me._dragDropCellInfo.RightColumnIndexToDrop <> oldRightColIndexToDrop Then
                                Me.Refresh()
                            End If
                        End Try
                    End If
                ElseIf Me.GetCellSection(Me.GetCell(Me._selectStartInfo)) <> Me.GetCellSection(cellUnderMouse) Then        ' not moving the same section
                    e.Effect = DragDropEffects.None
                Else
                    ' A negative insert index means the pointer is over an empty cell, so nothing
                    ' can be moved there.
                    Dim insIx As Int32 = Me.GetInsertIndex(infoUnderMouse, clientPoint)
                    Dim isMoving As Boolean = True  ' assume moving to start with...
                    If insIx < 0 Then   ' over an empty cell
                        isMoving = False
                    Else
                        Dim movingIndex As Int32 = -1
                        Dim foundIndex As Int32
                        Dim vals As String() = cellUnderMouse.FormattedValueArray()
                        ' The loop runs through every value, so if the dragged name appears more
                        ' than once, movingIndex ends on its last position.
                        For foundIndex = 0 To vals.Length - 1        ' find the moving element (if any)
                            If vals(foundIndex) = Me._draggedGenTagName Then movingIndex = foundIndex
                        Next
                        ' Inserting just before or just after the dragged element would leave the
                        ' order unchanged, so no move is offered. Example: values A, B, C with B
                        ' dragged (index 1): insert slots 1 and 2 give None, while slots 0 and 3
                        ' give Move unless the element before the slot is selected.
                        If movingIndex >= 0 Then        ' if found, test if moving to same location...
                            If movingIndex = insIx Then isMoving = False
                            If movingIndex + 1 = insIx Then isMoving = False
                            If insIx > 0 Then
                                If insIx - 1 < vals.Length Then
                                    ' The element just before the insert slot is checked only when
                                    ' the slot is past the start of the list and inside the value
                                    ' count. A selected neighbour there also turns the move off.
                                    If cellUnderMouse.IsSelectedCtrl(insIx - 1) Then isMoving = False
                                End If
                            End If
                        End If
                    End If
                    If isMoving Then
                        e.Effect = DragDropEffects.Move
                    Else
                        e.Effect = DragDropEffects.None
                    End If
                End If

            End If
        ElseIf infoUnderMouse.ColumnIndex >= 0 Then 'moving a column around
            ' Column-header drag. The previous target index is saved so Finally can repaint only
            ' when the insertion line actually moves. The target is cleared first, so every
            ' refusal below leaves it at -1.
            Dim idx As Int32 = Me._dragDropColInfo.ColumnIndexToDrop

            Try
                Me._dragDropColInfo.ColumnIndexToDrop = -1

                ' This branch reads _dragDropColInfo directly, so a column-header drag needs it
                ' set. An exception in any check is swallowed and Finally still runs.
                If Me.IsAllSectionEmpty Then    'move to an empty section.... not allowed at this time
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                Dim list As ArrayList = Me.GetSelectedColumns
                If list.Count = 0 Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' GetSelectedColumns is taken here to list the selected columns from left to
                ' right, so the first and last entries are the edges of the dragged block. A block
                ' whose edge is merged with a column outside it cannot be moved.
                Dim firstCol As GridColumn = CType(list.Item(0), GridColumn)
                Dim lastCol As GridColumn = CType(list.Item(list.Count - 1), GridColumn)
                Me._dragDropColInfo.ColumnIndexToDrop = -1

                If firstCol.HasCellMergeToLeft OrElse lastCol.HasCellMergeToRight Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' colIx is the gap the pointer is nearest: the drop goes between column colIx - 1
                ' and column colIx. Either may be Nothing at the grid's edges.
                Dim colIx As Int32 = Me.GetColumnInsertIndexUnderMouse(infoUnderMouse, clientPoint)
                Dim colDropAfter As GridColumn = Me.GetColumn(colIx - 1)
                Dim colDropBefore As GridColumn = Me.GetColumn(colIx)

                ' AndAlso binds tighter than OrElse, so this reads (after merges right) or (before
                ' merges left). It refuses a gap that lies inside a merged cell.
                If Not colDropAfter Is Nothing AndAlso colDropAfter.HasCellMergeToRight OrElse Not colDropBefore Is Nothing AndAlso colDropBefore.HasCellMergeToLeft Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' A gap next to a selected column would leave the block where it is, so it is
                ' refused.
                If Not colDropAfter Is Nothing AndAlso colDropAfter.Selected OrElse Not colDropBefore Is Nothing AndAlso colDropBefore.Selected Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                e.Effect = DragDropEffects.Move
                Me._dragDropColInfo.ColumnIndexToDrop = colIx
            Catch
            Finally
                ' Repaints only when the insertion line moved, including when it was cleared by a
                ' refusal.
                If idx <> Me._dragDropColInfo.ColumnIndexToDrop Then
                    Me.Refresh()
                End If
            End Try
        ElseIf infoUnderMouse.RowIndex >= 0 Then 'moving a row around
            ' Row-header drag, following the same pattern as columns. The saved index drives the
            ' repaint in Finally, and _dragDropRowInfo must be set.
            Dim idx As Int32 = Me._dragDropRowInfo.RowIndexToDrop

            Try
                Dim list As ArrayList = Me.GetSelectedRows()
                Me._dragDropRowInfo.RowIndexToDrop = -1

                If list.Count = 0 Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                Dim firstRow As GridRow = CType(list.Item(0), GridRow)
                Dim lastRow As GridRow = CType(list.Item(list.Count - 1), GridRow)

                ' The selected rows are taken as running top to bottom. A block whose top or
                ' bottom row is merged with a row outside it cannot be moved.
                If firstRow.HasCellMergeToTop OrElse lastRow.HasCellMergeToBottom Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' The drop goes between row rowIx - 1 and row rowIx. At the top, rowDropAfter is
                ' Nothing, and below the last row, rowDropBefore is Nothing.
                Dim rowIx As Int32 = Me.GetRowInsertIndexUnderMouse(infoUnderMouse, clientPoint)
                Dim rowDropAfter As GridRow = Me.GetRow(rowIx - 1)
                Dim rowDropBefore As GridRow = Me.GetRow(rowIx)

                If Not rowDropAfter Is Nothing AndAlso rowDropAfter.HasCellMergeToBottom OrElse Not rowDropBefore Is Nothing AndAlso rowDropBefore.HasCellMergeToTop Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                If Not rowDropAfter Is Nothing AndAlso rowDropAfter.Selected OrElse Not rowDropBefore Is Nothing AndAlso rowDropBefore.Selected Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                'Don't let drag a row with section header to other location within the same section
                Dim hasSectionHeader As Boolean = False
                ' Top of the grid: dropping above a first row that begins with a section header is
                ' refused. When the row lies below the selection, the range checked runs from the
                ' last selected row down to the row above the gap. Example: rows 3 to 4 moved to
                ' gap 8 gives start 4, count 4, covering rows 4 to 7.
                If rowDropAfter Is Nothing AndAlso CType(rowDropBefore.Cells(0), GridCell).IsSectionHeader Then
                    hasSectionHeader = True
                ElseIf Not rowDropAfter Is Nothing AndAlso rowDropAfter.Index > lastRow.Index Then
                    hasSectionHeader = Me.HasSectionHeader(lastRow.Index, rowDropAfter.Index - lastRow.Index + 1)
                Else
                    ' The drop is above the selection: the range checked runs from the row below
                    ' the gap up to the row just above the selection. Example: rows 6 to 7 moved
                    ' to gap 2 gives start 2, count 4, covering rows 2 to 5. A section header in
                    ' between would mean the rows change section.
                    hasSectionHeader = Me.HasSectionHeader(rowDropBefore.Index, firstRow.Index - rowDropBefore.Index)
                End If

                If hasSectionHeader Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                Me._dragDropRowInfo.RowIndexToDrop = rowIx
                e.Effect = DragDropEffects.Move
            Catch
            Finally
                If idx <> Me._dragDropRowInfo.RowIndexToDrop Then
                    Me.Refresh()
                End If
            End Try
        Else
            ' Outside cells and headers, for example the top-left corner or empty space, nothing
            ' can be dropped.
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
        DisplayDebugMessage("OnDragLeave is called")
        MyBase.OnDragLeave(e)
        ' Resetting the reference point to (0,0) makes the next drag start with no auto-scroll
        ' until a new point is recorded.
        Me._autoScrollPoint = Nothing

        ' Clearing all three drag-info objects removes every insertion marker, and the Refresh
        ' repaints without them.
        Me._dragDropColInfo = Nothing
        Me._dragDropRowInfo = Nothing
        Me._dragDropCellInfo = Nothing
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim layoutChanged As Boolean

        Try
            ' On a proforma page nothing is dropped: the grid asks to recreate the page and
            ' leaves. The Finally block still clears the drag state.
            If Utils.IsProforma(Me) Then
                Me.RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
                Exit Sub
            End If

            DisplayDebugMessage("OnDragDrop is called")
            MyBase.OnDragDrop(e)

            Me._autoScrollPoint = Nothing

            Dim clientPoint As Point = Me.PointToClient(New Point(e.X, e.Y))
            Dim inf As HitTestInfo = Me.HitTest(clientPoint.X, clientPoint.Y)

            ' The area under the drop point picks the handler. Each handler returns whether the
            ' layout changed, and layoutChanged stays False for any other area.
            If inf.RowIndex >= 0 AndAlso inf.ColumnIndex >= 0 Then  'drop over a cell
                layoutChanged = Me.DropInCells(inf, clientPoint, e)
            ElseIf inf.RowIndex >= 0 Then   'drag over a row header to move the row
                layoutChanged = Me.DropInRowHeaders()
            ElseIf inf.ColumnIndex >= 0 Then    'drag over a column header to move a column
                layoutChanged = Me.DropInColumnHeaders()
            End If

            ' The event carries the layout from GetDataLayout(False, False), the current cell and
            ' the first displayed cell.
            If layoutChanged Then
                RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False), Me.CurrentCell, Me.FirstDisplayedCell))
            End If

            Me.RaiseCurrentTagChangedIfNecessary(False)
        Catch ex As Exception
        Finally
            ' Runs whether the drop succeeded, was skipped or threw, so no stale drop targets or
            ' markers carry over to the next drag.
            Me._dragDropCellInfo = Nothing
            Me._dragDropRowInfo = Nothing
            Me._dragDropColInfo = Nothing
            Me.Refresh()
        End Try
    End Sub

    'DRAG AND DROP HANDLERS OVER

#Region " KeyDown "
    ''' <summary>
    ''' Tab and Enter, with or without Shift, go to OnKeyDown as the arrows do. Mono's DataGridView
    ''' would otherwise take them as dialog keys and move its own current cell past the selection.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Only the Shift bit is masked off, so combinations such as Ctrl+Tab or Alt+Enter don't
        ' match here and go to the base class.
        If (keyData And Not Keys.Shift) = Keys.Tab OrElse (keyData And Not Keys.Shift) = Keys.Enter Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The BeginInit and SuspendLayout bracket is closed at the end of the method after every
        ' branch. MyBase.OnKeyDown is never called, so only the navigation coded here takes place.
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        ' Selected cells take priority over selected rows, and rows over columns. Only one of the
        ' three blocks runs for a key.
        Dim cells As ArrayList = Me.GetSelectedCells
        Dim rows As ArrayList = Me.GetSelectedRows
        Dim cols As ArrayList = Me.GetSelectedColumns

        If cells.Count > 0 Then
            Dim cellToSelect As GridCell = Nothing

            ' Shift+Enter is tested before plain Enter in the next branch, so it moves up while
            ' Enter moves down.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Enter AndAlso Me.IsShiftKeyDown) Then       'up arrow to select the cell above the current one
                Dim upCellToSelectAbove As Int32 = 1
                Dim infCurrentCell As GridCell = Me.GetUpperLeftSelectedCell
                Dim infCellToSelectAbove As GridCell = Nothing

                Do
                    ' Steps up from the upper-left selected cell, one row at a time past section
                    ' headers. Example: current row 5 with a header on row 4 looks at row 3.
                    ' Nothing is selected when the top is reached.
                    infCellToSelectAbove = Me.GetCell(infCurrentCell.RowIndex - upCellToSelectAbove, infCurrentCell.ColumnIndex)
                    If infCellToSelectAbove Is Nothing Then 'we are at the top of the grid
                        Exit Do
                    ElseIf infCellToSelectAbove.IsSectionHeader Then
                        upCellToSelectAbove = upCellToSelectAbove + 1
                        'ignore section header while navigating the grid
                    Else
                        ' SpannedBy resolves a cell hidden under a merge to the cell that owns the
                        ' merge, so the selection lands on a visible cell.
                        cellToSelect = infCellToSelectAbove.SpannedBy
                        Exit Do
                    End If
                Loop
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then       'down arrow to select the cell below the current one
                Dim downCellToSelectBelow As Int32 = 1
                Dim infCurrentCell As GridCell = Me.GetLowerLeftSelectedCell
                ' On the last row a new row is appended first, so Down or Enter always has a row
                ' to move into.
                If infCurrentCell.RowIndex = Me.RowCount - 1 Then  'At the bottom of the grid, insert another row below
                    InsertRowBelow(Me.RowCount, 1)
                End If
                Dim infCellToSelectBelow As GridCell = Nothing

                Do
                    infCellToSelectBelow = Me.GetCell(infCurrentCell.RowIndex + downCellToSelectBelow, infCurrentCell.ColumnIndex)

                    If infCellToSelectBelow Is Nothing Then 'we are at the bottom of the grid
                        Exit Do
                    ElseIf infCellToSelectBelow.IsSectionHeader Then
                        downCellToSelectBelow = downCellToSelectBelow + 1
                        'ignore section header while navigating the grid
                    Else
                        cellToSelect = infCellToSelectBelow.SpannedBy
                        Exit Do
                    End If
                Loop
            ElseIf e.KeyCode = Keys.Left OrElse (e.KeyCode = Keys.Tab AndAlso Me.IsShiftKeyDown) Then       'left arrow to select the cell to the left of the current one
                Dim infCurrentCell As GridCell = Me.GetUpperLeftSelectedCell
                Dim infCellToSelectLeft As GridCell = Me.GetCell(infCurrentCell.RowIndex, infCurrentCell.ColumnIndex - 1)
                If Not infCellToSelectLeft Is Nothing AndAlso Not infCellToSelectLeft.IsSectionHeader Then
                    cellToSelect = infCellToSelectLeft.SpannedBy
                End If
            ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Tab Then       'right arrow to select the cell to the right of the current one
                ' Right and Tab start from the upper-right selected cell. On the last column a
                ' column is added first, so there is always a cell to move to.
                Dim infCurrentCell As GridCell = Me.GetUpperRightSelectedCell
                Dim bInsertedNewCol As Boolean = False

                'HANDLING DOTNET-381 HERE
                If infCurrentCell.ColumnIndex = Me.ColumnCount - 1 Then    'at the last column of the grid
                    'insert a column to the right
                    Me.InsertColRight(Me.ColumnCount, 1)
                    bInsertedNewCol = True
                End If

                Dim infCellToSelectRight As GridCell = Me.GetCell(infCurrentCell.RowIndex, infCurrentCell.ColumnIndex + 1)
                If Not infCellToSelectRight Is Nothing AndAlso Not infCellToSelectRight.IsSectionHeader Then
                    cellToSelect = infCellToSelectRight.SpannedBy
                End If

                ' Scrolls the newly added column into view. Any exception from this is swallowed
                ' so the key handling goes on.
                Try
                    'THE BELOW IN A TRY-CATCH BLOCK BECAUSE APPARENTLY WHILE ADDING A SPAN THROUGH THE PROPERTIES WINDOW
                    'KEYDOWN NEVER FIRES SO I SEE THE BELOW CODE AFFECTING THOSE SCENARIOS AND THROWING EXCEPTIONS
                    If bInsertedNewCol Then Me.FirstDisplayedScrollingColumnIndex = Me.ColumnCount - 1
                Catch
                    'eat up all exceptions
                End Try
                'END
            ElseIf e.KeyCode = Keys.End AndAlso Me.IsCtrlKeyDown Then
                ' Ctrl+End goes to the cell at the last row and last column that hold data, and
                ' only when both exist.
                Dim lastDataRow As GridRow = Me.GetLastRowWithData
                Dim lastDataColumn As GridColumn = Me.GetLastColumnWithData
                If Not lastDataRow Is Nothing AndAlso Not lastDataColumn Is Nothing Then
                    cellToSelect = Me.GetCell(lastDataRow.Index, lastDataColumn.Index).SpannedBy
                End If
            ElseIf e.KeyCode = Keys.End Then
                ' End stays on the row of the first selected cell and jumps to the last column
                ' with data.
                Dim lastDataColumn As GridColumn = Me.GetLastColumnWithData
                Dim leftCell As GridCell = Me.GetFirstSelectedCell
                If Not leftCell Is Nothing AndAlso Not lastDataColumn Is Nothing Then
                    cellToSelect = Me.GetCell(leftCell.RowIndex, lastDataColumn.Index).SpannedBy
                End If
            ElseIf e.KeyCode = Keys.Home AndAlso Me.IsCtrlKeyDown Then
                cellToSelect = Me.GetFirstCellInGrid
            ElseIf e.KeyCode = Keys.Home Then
                ' Home goes to column 0 of the first selected cell's row.
                Dim leftCell As GridCell = Me.GetFirstSelectedCell
                cellToSelect = Me.GetCell(leftCell.RowIndex, 0)
            ElseIf e.KeyCode = Keys.Oemplus OrElse e.KeyCode = Keys.Add Then
                Dim tag As GalvaVik.Parser.Tag = Me.GetSelectedTag()
                Dim gridCommand As New DataGridCommand(CommandType.ZoomIn, tag)
                RaiseEvent SendCommand(gridCommand)
            ElseIf e.KeyCode = Keys.OemMinus OrElse e.KeyCode = Keys.Subtract Then
                Dim gridCommand As New DataGridCommand(CommandType.ZoomOut)
                RaiseEvent SendCommand(gridCommand)
            End If

            ' The new cell becomes a 1 by 1 selection and the current cell. The anchor in
            ' _selectStartInfo is taken from the hit test at the cell's top-left corner and is
            ' used by OnDragOver's section check.
            If Not cellToSelect Is Nothing Then
                Me.SetSpannedCellSelected(cellToSelect.ColumnIndex, cellToSelect.RowIndex, 1, 1)
                ' Setting CurrentCell lets the DataGridView scroll the cell into view before its
                ' display rectangle is read on the next line.
                Me.CurrentCell = cellToSelect
                Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(cellToSelect.ColumnIndex, cellToSelect.RowIndex, True).X, Me.GetCellDisplayRectangle(cellToSelect.ColumnIndex, cellToSelect.RowIndex, True).Y)
            End If
            'ELSE PART OF CANCDATAGRIDVIEW IMPLEMENTATION ADDED BELOW ON NOV 19
        ElseIf rows.Count > 0 Then
            'process selected rows here.
            Dim rowToSelect As GridRow = Nothing

            ' In row mode Up and Down move a one-row selection past section-header rows. Up does
            ' nothing at the top.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Enter AndAlso Me.IsShiftKeyDown) Then
                Dim TopSelRow As GridRow = Me.GetSelectedTopRow
                rowToSelect = TopSelRow.AboveRow
                While rowToSelect IsNot Nothing AndAlso rowToSelect.IsSectionHeader
                    rowToSelect = rowToSelect.AboveRow
                End While
                If rowToSelect IsNot Nothing Then
                    Me.SetRowSelected(rowToSelect.Index, 1)
                End If
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then
                Dim BottomSelRow As GridRow = Me.GetSelectedBottomRow
                rowToSelect = BottomSelRow.BelowRow
                While rowToSelect IsNot Nothing AndAlso rowToSelect.IsSectionHeader
                    rowToSelect = rowToSelect.BelowRow
                End While
                ' Running past the last row appends a row and selects it.
                If rowToSelect Is Nothing Then  'past the bottom of the grid, create a new row
                    Me.InsertRowBelow(Me.RowCount, 1)
                    rowToSelect = Me.GetRow(Me.RowCount - 1)
                End If
                Me.SetRowSelected(rowToSelect.Index, 1)
            ElseIf e.KeyCode = Keys.Right Then
                ' Right leaves row mode: the cell covering the first cell of the top selected row
                ' is selected with its full span and becomes current.
                Dim TopSelRow As GridRow = Me.GetSelectedTopRow
                Dim TopLeftCell As GridCell = CType(TopSelRow.GetCells()(0), GridCell).SpannedBy
                Me.SetSpannedCellSelected(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, TopLeftCell.CellSpan, TopLeftCell.RowSpan)
                Me.CurrentCell = TopLeftCell
                Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, True).X, Me.GetCellDisplayRectangle(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, True).Y)

            End If

            ' The anchor is the row header, column -1. The view then scrolls one row at a time
            ' toward the target until it is displayed, and any exception stops the loop.
            If rowToSelect IsNot Nothing Then
                Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(-1, rowToSelect.Index, True).X, Me.GetCellDisplayRectangle(-1, rowToSelect.Index, True).Y)
                Try
                    'Below piece is copied from having a cell selected.
                    While Not rowToSelect.Displayed
                        If Me.FirstDisplayedScrollingRowIndex > rowToSelect.Index Then
                            Me.FirstDisplayedScrollingRowIndex = Me.FirstDisplayedScrollingRowIndex - 1
                        Else
                            Me.FirstDisplayedScrollingRowIndex = Me.FirstDisplayedScrollingRowIndex + 1
                        End If
                    End While
                Catch ex As Exception

                End Try
            End If
        ElseIf cols.Count > 0 Then  'first column
            Dim colToSelect As GridColumn = Nothing

            If e.KeyCode = Keys.Left OrElse (e.KeyCode = Keys.Tab AndAlso Me.IsShiftKeyDown) Then
                Dim selColumnLeft As GridColumn = Me.GetSelectedLeftColumn
                colToSelect = selColumnLeft.LeftColumn
                If Not colToSelect Is Nothing Then
                    Me.SetColumnSelected(colToSelect.Index, 1)
                End If
            ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Tab Then
                ' Right or Tab past the last column appends a column, so there is always one to
                ' select.
                Dim selColumnRight As GridColumn = Me.GetSelectedRightColumn
                colToSelect = selColumnRight.RightColumn

                'IF THERE IS NO NEXT COLUMN THEN ADD A COLUMN
                If colToSelect Is Nothing Then   'add a new column to the right
                    Me.InsertColRight(Me.ColumnCount, 1)
                    colToSelect = Me.GetColumn(Me.ColumnCount - 1)
                End If
                'END

                'THIS CODE SORTA LOOKS LIKE BLOATY, BUT SINCE IT WORKS (DOTNET-634), IM OK WITH IT
                Me.SetColumnSelected(colToSelect.Index, 1)
                'END
            ElseIf e.KeyCode = Keys.Down Then
                ' Down leaves column mode: starting at the first cell of the leftmost selected
                ' column, it walks down past section headers. A column with only headers selects
                ' nothing.
                Dim selColumn As GridColumn = Me.GetSelectedLeftColumn
                Dim TopLeftCell As GridCell = CType(selColumn.GetCells()(0), GridCell).SpannedBy
                While Not TopLeftCell Is Nothing AndAlso TopLeftCell.IsSectionHeader
                    If TopLeftCell.BelowCell Is Nothing Then
                        Exit While
                    End If

                    TopLeftCell = TopLeftCell.BelowCell.SpannedBy
                End While

                If Not TopLeftCell Is Nothing AndAlso Not TopLeftCell.IsSectionHeader Then
                    Me.SetSpannedCellSelected(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, TopLeftCell.CellSpan, TopLeftCell.RowSpan)
                    Me.CurrentCell = TopLeftCell
                    Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, True).X, Me.GetCellDisplayRectangle(TopLeftCell.ColumnIndex, TopLeftCell.RowIndex, True).Y)
                End If
            End If

            ' The anchor is the column header, row -1. Down never sets colToSelect, so the
            ' scrolling below only follows Left, Right and Tab.
            If Not colToSelect Is Nothing Then
                Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(colToSelect.Index, -1, True).X, Me.GetCellDisplayRectangle(colToSelect.Index, -1, True).Y)

                ' Scrolls one column at a time toward the target until it is displayed. An
                ' exception ends the attempt quietly.
                Try
                    If Not colToSelect.Displayed Then
                        While Not colToSelect.Displayed
                            If Me.FirstDisplayedScrollingColumnIndex > colToSelect.Index Then
                                Me.FirstDisplayedScrollingColumnIndex = Me.FirstDisplayedScrollingColumnIndex - 1
                            Else
                                Me.FirstDisplayedScrollingColumnIndex = Me.FirstDisplayedScrollingColumnIndex + 1
                            End If
                        End While
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        Me.ResumeLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        ' Repaints after every key, even an unhandled one, and then lets listeners know if the
        ' current tag changed.
        Me.Refresh()

        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub
#End Region

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)

        Dim inf As HitTestInfo = Me.HitTest(e.X, e.Y)

        ' Only a double-click on a real cell sends DoubleClickTag. Header, corner and empty-area
        ' clicks send nothing.
        If inf.RowIndex <> -1 AndAlso inf.ColumnIndex <> -1 Then
            Dim tag As GalvaVik.Parser.Tag = Me.GetDoubleClickProcessTag()
            Dim command As New DataGridCommand(CommandType.DoubleClickTag, tag)
            RaiseEvent SendCommand(command)
        End If
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnScroll(ByVal e As System.Windows.Forms.ScrollEventArgs)
        ' Records the new offset before the base handler runs. No orientation is checked, so the
        ' last vertical or horizontal scroll both overwrite it.
        Me._scrollPosition = e.NewValue
        MyBase.OnScroll(e)
    End Sub

#Region " ISupportsEdit implementation "

    'THIS IS MY ATTEMPT TO CHANGE THIS PROPERTY TO ALSO COVER THE SCENARIO WHEN MULTIPLE COLUMNS ARE SELECTED
    Public ReadOnly Property CanCut() As Boolean Implements CSharpUtilities.MenuManagers.ISupportsEdit.CanCut
        Get
            ' The answer comes from whichever SendCommand handler fills ReturnObj during the call.
            ' With no handler, ReturnObj stays Nothing and Convert.ToBoolean turns that into
            ' False.
            Dim gridCommand As New DataGridCommand(CommandType.CanCut, Me)
            RaiseEvent SendCommand(gridCommand)
            Return Convert.ToBoolean(gridCommand.ReturnObj)
        End Get
    End Property

#End Region

End Class
