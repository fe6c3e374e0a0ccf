Imports GalvaVik.DesignerUI
Imports System.Drawing
Imports System.Windows.Forms
Imports GalvaVik.CSharpUtilities.CellBorder
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports CSCodeParser

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

#Region "   Class level variable      "

    'Drag indicators

#End Region

#Region "    Events      "

#End Region

#Region "      Properties     "

    '
    ' ======= ISupportsEdit Interface ================
    ' 

    Public ReadOnly Property CanCopy() As Boolean Implements ISupportsEdit.CanCopy
        Get
            ' The grid does not decide this itself. The answer is whatever a SendCommand
            ' handler stores in ReturnObj.
            Dim command As New DataGridCommand(CommandType.CanEditCopy, New Object() {Me})
            RaiseEvent SendCommand(command)
            Return Convert.ToBoolean(command.ReturnObj)
        End Get
    End Property

    Public ReadOnly Property CanPaste() As Boolean Implements ISupportsEdit.CanPaste
        Get
            Dim command As New DataGridCommand(CommandType.CanEditPaste, New Object() {Me})
            RaiseEvent SendCommand(command)
            Return Convert.ToBoolean(command.ReturnObj)
        End Get
    End Property

    Public ReadOnly Property CanDelete() As Boolean Implements ISupportsEdit.CanDelete
        Get
            ' Delete is offered when the selected rows or columns cut no merged cell (or none are
            ' selected) and at least one selected cell holds text.
            If Not IsEntireColumnsOrRowSelected() Then
                Return False
            End If

            Dim cells As ArrayList = GetCellsInSelectedRegion()
            Dim cell As GridCell
            For Each cell In cells
                If cell.StringValue <> "" Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Undo, redo, select all and properties are never offered, and Undo and Redo below do
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property CanUndo() As Boolean Implements ISupportsEdit.CanUndo
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean Implements ISupportsEdit.CanRedo
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanSelectAll() As Boolean Implements ISupportsEdit.CanSelectAll
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanShowProperties() As Boolean Implements ISupportsEdit.CanShowProperties
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property RedoVisible() As Boolean Implements ISupportsEdit.RedoVisible
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property UndoVisible() As Boolean Implements ISupportsEdit.UndoVisible
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ScrollPosition() As Integer
        Get
            Return _scrollPosition
        End Get
    End Property

    Public ReadOnly Property DragDropColumnInfo() As DragDropColumnInfo
        Get
            Return _dragDropColInfo
        End Get
    End Property

    Public ReadOnly Property DragDropRowInfo() As DragDropRowInfo
        Get
            Return _dragDropRowInfo
        End Get
    End Property

    Public ReadOnly Property DragDropCellInfo() As DragDropCellInfo
        Get
            Return _dragDropCellInfo
        End Get
    End Property

    '----------------------------------
    'To signify if only one cell is selected. But this cell could merge several cells.
    '----------------------------------
    Public ReadOnly Property IsOnlyOneCellSelected() As Boolean
        Get
            ' True only when the first selected cell is a primary and every selected cell,
            ' itself included, points to it. An empty selection gives False.
            Dim result As Boolean = True

            Dim selectedCells As ArrayList = GetSelectedCells()
            Dim firstCell As GridCell
            Dim cell As GridCell
            If (selectedCells.Count = 0) Then
                result = False
            Else
                firstCell = DirectCast(selectedCells.Item(0), GridCell)
                For Each cell In selectedCells
                    If (cell.SpannedBy IsNot firstCell) Then
                        result = False
                    End If
                Next

            End If

            Return result
        End Get
    End Property

#End Region

#Region "    Public methods       "

    '
    ' ======= EditInterface ================
    ' 
    Public Sub Copy() Implements ISupportsEdit.Copy
        'copy behind the scene, the html contents are in htmlContent global variables
        Dim htmlContent As Parser.Tag = GetSelectedTag()

        Dim currentCellList As ArrayList = GetSelectedCells()
        Dim currentRowList As ArrayList = GetSelectedRows()
        Dim currentColList As ArrayList = GetSelectedColumns()

        Dim command As New DataGridCommand(CommandType.CopyCells, New Object() {Me})
        RaiseEvent SendCommand(command)
        Refresh()
    End Sub

    Public Sub Cut() Implements ISupportsEdit.Cut
        ' Cut copies through the same CopyCells command as Copy before it removes the
        ' selection.
        Dim command As New DataGridCommand(CommandType.CopyCells, New Object() {Me})
        RaiseEvent SendCommand(command)
        RemoveFromSelection(True)
        ' Cutting whole rows or columns can leave the grid empty. The prototype layout is then
        ' reloaded, so the grid always has cells.
        If (Me.RowCount = 0 OrElse Me.ColumnCount = 0) Then
            'For the case when an entire rows or columns are selected and get deleted
            LoadLayout(_layoutMgr.GetPrototype(), True)
        End If
        ' Listeners get the new layout together with the current cell and the first displayed
        ' cell.
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        Refresh()
    End Sub

    Public Sub Paste() Implements ISupportsEdit.Paste
        Dim command As New DataGridCommand(CommandType.PasteCells, New Object() {Me})
        RaiseEvent SendCommand(command)

        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        Refresh()
    End Sub

    Public Sub Delete() Implements ISupportsEdit.Delete
        ' On a proforma page, cells are not removed; a PromptRecreatePage command is sent
        ' instead.
        If Utils.IsProforma(Me) Then
            RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
        Else
            RemoveFromSelection(False)

            'change the current cell on the layoutChanged
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
            Refresh()

            RaiseCurrentTagChangedIfNecessary(False)
        End If
    End Sub

    Public Sub Redo() Implements ISupportsEdit.Redo
    End Sub

    Public Sub Undo() Implements ISupportsEdit.Undo
    End Sub

#End Region

    '----------------------------------
    '    Method for merging cells , rows and columns
    '----------------------------------
    Public Sub MergeCells(ByVal cells As ArrayList)
        ' store removed attributes so they can be added back
        ' when pasted
        Dim removedAttributes As New ArrayList()

        Dim oldCell As GridCell = CurrentCell
        ' No cell is current while values and spans are rewritten, and the previous current
        ' cell is not restored.
        CurrentCell = Nothing

        'cell to merge into, the first cell
        Dim primaryCell As GridCell
        Dim htmlContent As String = ""
        ' The bounds start at seeds that the first cell replaces.
        Dim leftColumn As Integer = 1000
        Dim rightColumn As Integer = -1
        Dim topRow As Integer = 1000
        Dim bottomRow As Integer = -1

        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim cell As GridCell
        primaryCell = Nothing

        For Each cell In cells
            rowIndex = cell.RowIndex
            colIndex = cell.ColumnIndex
            If rowIndex < topRow Then
                topRow = rowIndex
            End If
            If rowIndex > bottomRow Then
                bottomRow = rowIndex
            End If
            If colIndex < leftColumn Then
                leftColumn = colIndex
            End If
            If colIndex > rightColumn Then
                rightColumn = colIndex
            End If

            'the first cell takes all the properties
            If primaryCell Is Nothing Then
                primaryCell = cell
            Else
                'if the cell is not primary, handle the gen tag case
                If AttributeType.HasAttribute(cell.Attributes, "id") Then
                    removedAttributes.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                End If
                cell.SetAttributes(Nothing, False)
            End If

            ' remove the border
            Dim emptyBorder As Border = New Border(False)
            'when merge , put a new line to seperate
            htmlContent = htmlContent + " " + vbCrLf + cell.StringValue
            htmlContent = htmlContent.TrimEnd()
            cell.Value = ""
            'set the point to the primary cell
            cell.SpannedBy = primaryCell
        Next

        ' raise the fact that these are no longer in the indexers

        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, removedAttributes))

        primaryCell.Value = htmlContent.Trim()
        ' Example: cells in rows 2 to 3 and columns 1 to 3 give RowSpan 3 - 2 + 1 = 2 and
        ' CellSpan 3 - 1 + 1 = 3.
        primaryCell.RowSpan = bottomRow - topRow + 1
        primaryCell.CellSpan = rightColumn - leftColumn + 1
    End Sub


    Public Sub MergeRows(ByVal rows As ArrayList)
        If rows.Count = 0 Then
            Exit Sub
        End If

        ' Only cells of the first row start merges. Each primary there grows down to
        ' rows.Count rows at its own width, so the rows are taken as consecutive from rows(0).
        ' Section headers and cells covered by another span are skipped.
        Dim row As GridRow = DirectCast(rows.Item(0), GridRow)
        Dim cell As GridCell
        'loop through each cell in the first row
        For Each cell In row.Cells
            If Not cell.IsSectionHeader Then
                ' check if spanned, if so skip
                ' if not merge toward the bottom i.e.:  (rows.count > 1)
                If cell.SpannedBy Is cell Then
                    ' Merge toward the bottom rows
                    Dim spannedCells As ArrayList = GetSpannedCells( _
                        cell.ColumnIndex, cell.RowIndex, cell.CellSpan, rows.Count)

                    MergeCells(spannedCells)
                End If
            End If
        Next
    End Sub

    Public Sub MergeColumns(ByVal index As Integer, ByVal colCount As Integer)
        Dim row As GridRow
        Dim cell As GridCell

        For Each row In Rows
            cell = GetCell(row.Index, index)
            If Not cell.IsSectionHeader Then
                ' Only the top row of a span starts a merge, so a tall span is merged once.
                ' The height comes from its primary's RowSpan and the width is colCount
                ' columns from index.
                If cell.SpannedBy.RowIndex = cell.RowIndex Then
                    'merge with right
                    Dim spannedCells As ArrayList = GetSpannedCells(cell.ColumnIndex, cell.RowIndex, colCount, cell.SpannedBy.RowSpan)
                    MergeCells(spannedCells)
                End If
            End If
        Next
    End Sub

    '----------------------------------
    '{Method to do all the unmerging logic}
    ' we wanted to unmerge with right
    ' so
    ' 1. find the left most ie the cell that we got passed, find it's spannedby to get the true start
    ' 2. for each row, we need to get cell in this col and using the spannedby co-rd get this cell
    ' 3. start the span with for each cell for the snnaedBy rowspan get a cell and for each of these
    '    cell reset their point2span parent to the 1st incremented col after the cell span ie next col
    '       not 2nd col check if the pointerSpan cell is the same as 1

    '----------------------------------
    Public Sub UnmergeWithRight(ByVal colIndex As Integer)
        If colIndex + 1 >= ColumnCount Then
            'already the rightmost cell, there is no right cell to go with
            Exit Sub
        End If

        Dim prev As GridCell
        Dim defPrimary As GridCell 'the boder for the default primary
        Dim hasChanged As Boolean
        Dim br As Integer
        Dim bc As Integer
        Dim checkCell As GridCell

        'we dont want to get confused if they passed in
        ' an unmerged right cell that we get the real
        ' left cell
        Dim c As GridCell
        Dim row As GridRow
        Dim mergedRightCellArray As New Hashtable()
        For Each row In Rows
            c = GetCell(row.Index, colIndex)
            prev = c.SpannedBy
            ' A tall span is met once for each row it covers, and the hashtable keeps an
            ' already split primary from being split again. Primaries whose span does not
            ' cross the boundary are not recorded; each later row rechecks them with no
            ' effect.
            If Not mergedRightCellArray.Contains(prev) Then
                hasChanged = False
                ' The cell just right of the boundary, in the primary's top row, becomes the
                ' primary of the right-hand part. It is only used when some cell of the span
                ' lies past colIndex.
                defPrimary = GetCell(prev.RowIndex, colIndex + 1)
                ' check for invalid selection, if the start end splits
                ' a spanbrach of cells
                For bc = 0 To prev.CellSpan - 1
                    For br = 0 To prev.RowSpan - 1
                        checkCell = GetCell(prev.RowIndex + br, bc + prev.ColumnIndex)
                        If checkCell.ColumnIndex > colIndex Then
                            checkCell.SpannedBy = defPrimary
                            hasChanged = True
                        End If
                    Next
                Next

                If hasChanged Then
                    ' Both new spans are computed from prev.CellSpan before it is cut back, so
                    ' this line must stay above that assignment. Example: prev at column 1
                    ' with CellSpan 4 and colIndex 2 gives defPrimary at column 3 with
                    ' CellSpan 4 - 3 + 1 = 2, and prev keeps 3 - 1 = 2.
                    defPrimary.CellSpan = prev.CellSpan - defPrimary.ColumnIndex + prev.ColumnIndex
                    defPrimary.RowSpan = prev.RowSpan
                    prev.CellSpan = defPrimary.ColumnIndex - prev.ColumnIndex
                    mergedRightCellArray.Add(prev, "")
                End If
            End If
        Next row
    End Sub

    '----------------------------------
    '{term} 
    ' we wanted to unmerge with below
    ' so
    ' 1. find the left most ie the cell that we got passed, find it's spannedby to get the true start
    ' 2. for each column, we need to get cell in this row and using the spannedby co-rd get this cell
    ' 3. start the span with for each cell for the snnaedBy rowspan get a cell and for each of these
    '    cell reset their point2span parent to the 1st incremented col after the cell span ie next col
    '       not 2nd col check if the pointerSpan cell is the same as 1
    '----------------------------------
    Public Sub UnmergeWithBelow(ByVal rowIndex As Integer)
        If rowIndex + 1 >= RowCount Then
            'already the bottom, no cell below to unmerge with
            Exit Sub
        End If

        Dim prev As GridCell
        Dim defPrimary As GridCell
        Dim hasChanged As Boolean
        Dim br As Integer ' border row       
        Dim bc As Integer ' border column
        Dim checkCell As GridCell

        ' we dont want to get confused if they passed in
        ' an unmerged bottom cell that we get the real
        ' top cell
        Dim c As GridCell
        Dim col As GridColumn
        Dim mergedTopCellArray As New Hashtable()
        For Each col In Columns
            c = GetCell(rowIndex, col.Index)
            prev = c.SpannedBy
            ' A wide span is met once for each column it covers, and the hashtable keeps it
            ' from being split twice.
            If Not mergedTopCellArray.Contains(prev) Then
                hasChanged = False
                ' The cell just below the boundary, in the primary's left column, becomes the
                ' primary of the lower part. Every cell of the span below rowIndex is
                ' repointed to it.
                defPrimary = GetCell(rowIndex + 1, prev.ColumnIndex)

                For br = 0 To prev.RowSpan - 1
                    For bc = 0 To prev.CellSpan - 1
                        checkCell = GetCell(br + prev.RowIndex, bc + prev.ColumnIndex)
                        If checkCell.RowIndex > rowIndex Then
                            checkCell.SpannedBy = defPrimary
                            hasChanged = True
                        End If
                    Next
                Next

                If hasChanged Then
                    ' Same order rule as in UnmergeWithRight: read prev.RowSpan before
                    ' shrinking it. Example: prev at row 0 with RowSpan 3 and rowIndex 0 gives
                    ' defPrimary at row 1 with RowSpan 3 - 1 + 0 = 2, and prev keeps 1.
                    defPrimary.RowSpan = prev.RowSpan - defPrimary.RowIndex + prev.RowIndex
                    defPrimary.CellSpan = prev.CellSpan
                    prev.RowSpan = defPrimary.RowIndex - prev.RowIndex
                    mergedTopCellArray.Add(prev, "")
                End If
            End If
        Next
    End Sub

    Public Sub UnmergeCells(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal rowCount As Integer, ByVal colCount As Integer)
        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim curCell As GridCell
        Dim attributes As AttributeType()

        ' Only selected cells in the rectangle are freed. A primary keeps its old RowSpan and
        ' CellSpan unless it is selected too.
        For y = 0 To rowCount - 1
            For x = 0 To colCount - 1
                curCell = GetCell(rowIndex + y, colIndex + x)
                'only unmerge the ones selected by the user
                If curCell.Selected Then
                    ' Attributes are read from the old primary before SpannedBy is reset
                    ' below, so each freed cell takes the attributes of the span it leaves.
                    attributes = AttributeType.Clone(curCell.SpannedBy.Attributes)

                    If AttributeType.HasAttribute(attributes, "id") Then
                        ' remove id since it's associated with a particular tag 
                        attributes = AttributeType.RemoveAttribute(attributes, "id")
                    End If

                    curCell.SetAttributes(attributes, True)
                    curCell.SpannedBy = curCell
                    curCell.RowSpan = 1
                    curCell.CellSpan = 1
                    ' De-select if any selected tag(s) on the cell
                    curCell.ClearSelectedTag()
                End If
            Next
        Next
    End Sub

    Sub UnmergeRows(ByVal rowIndex As Integer, ByVal rowCount As Integer)
        Dim x As Integer
        ' A block of rowCount rows has rowCount - 1 inner boundaries, and rowCount of 1 or
        ' less does nothing. Example: rowIndex 2 with rowCount 3 splits below rows 2 and 3.
        For x = 0 To rowCount - 2
            UnmergeWithBelow(x + rowIndex)
        Next
    End Sub

    Sub UnmergeColumns(ByVal colIndex As Integer, ByVal colCount As Integer)
        Dim x As Integer
        ' A block of colCount columns has colCount - 1 inner boundaries, and colCount of 1 or
        ' less does nothing.
        For x = 0 To colCount - 2
            UnmergeWithRight(x + colIndex)
        Next
    End Sub

    '----------------------------------
    '{Cut and paste html content}
    '----------------------------------
    Public Sub CopyAndPasteCell(ByVal fromCell As GridCell, _
                                ByVal toCell As GridCell, _
                                ByVal cutRowCount As Integer, _
                                ByVal cutColCount As Integer)

        'we run our copy and paste algorithm here
        Dim sourceRows As ArrayList = GetCellsInRowAndCol(fromCell.RowIndex, fromCell.ColumnIndex, cutRowCount, cutColCount)

        Dim r As Integer
        Dim ci As Integer
        Dim x As Integer
        Dim y As Integer
        Dim sourceRowCells As GridCell()
        Dim targetCell As GridCell

        Dim gentagsList As New ArrayList
        Dim removedAttributesId As New ArrayList

        ' sourceRows holds one ArrayList of GridCell per source row. The target block at toCell
        ' must already have as many rows, and as many columns as each source row.
        For r = 0 To sourceRows.Count - 1
            sourceRowCells = DirectCast(sourceRows(r), ArrayList).ToArray(GetType(GridCell))
            For ci = 0 To sourceRowCells.Length - 1
                y = r + toCell.RowIndex
                x = ci + toCell.ColumnIndex
                targetCell = GetCell(y, x)
                ' Content about to be overwritten is collected only from primaries that hold
                ' text. Their gen and ASPX tags and cell ids are reported together through
                ' RemoveFromGrid after the loop.
                If targetCell.SpannedBy Is targetCell And targetCell.StringValue <> "" Then
                    gentagsList.AddRange(targetCell.GetGenAndASPXTagsInAllDomLevel())

                    If AttributeType.HasAttribute(targetCell.Attributes, "id") Then
                        removedAttributesId.Add(AttributeType.GetAttributeValue(targetCell.Attributes, "id"))
                    End If
                End If
                targetCell.SetColumnControl(sourceRowCells(ci).GetColumnControl())
            Next
        Next

        Dim e As New RemoveFromGridEventArgs(gentagsList, removedAttributesId)
        RaiseEvent RemoveFromGrid(e)
    End Sub

    Public Sub CopyRows(ByVal fromRow As Integer, ByVal toRow As Integer, ByVal rowCount As Integer)
        'only copy rows if the currentCell (mouse click ) is row header
        Dim index As Integer = 0
        Dim selectedCell As GridCell = GetUpperLeftSelectedCell()

        Dim selectedRow As GridRow = GetSelectedTopRow()

        ' Nothing is copied unless a cell or a row is selected.
        If Not selectedCell Is Nothing Then
            index = selectedCell.RowIndex
        ElseIf Not selectedRow Is Nothing Then
            index = selectedRow.Index()
        Else
            Exit Sub
        End If

        ' Whole rows are copied, from column 0 across every column.
        CopyAndPasteCell(GetCell(fromRow, 0), GetCell(toRow, 0), rowCount, Me.ColumnCount)

        Dim attributes As New ArrayList()
        Dim fromRows As ArrayList

        '     remove the attributes of every row (bug# 3193)
        '     only remove the attributes for the rows that we copy from (and excluding the "id" attributes)
        ' Bug# 4303 -sections - copy a section without ID.
        fromRows = GetRows(fromRow, rowCount)
        Dim row As GridRow
        ' Source rows give up their attributes, ids included, so no id ends up on both a
        ' source and a target row. attributes(i) is applied to target row i.
        For Each row In fromRows
            attributes.Add(AttributeType.Clone(row.Attributes)) '保存原来的属性.
            row.SetAttributes(Nothing, False)
        Next

        Dim toRows As ArrayList = GetRows(toRow, rowCount)
        Dim i As Integer
        For i = 0 To rowCount - 1
            ' 设置属性.
            DirectCast(toRows(i), GridRow).SetAttributes(DirectCast(attributes(i), AttributeType()), False)
        Next i
    End Sub

    Public Sub CopyColumns(ByVal fromCol As Integer, ByVal toCol As Integer, ByVal colCount As Integer)
        'If there is any cell currently selected then use the selected cell as the point of the copy
        Dim index As Integer = 0
        Dim selectedCell As GridCell = GetUpperLeftSelectedCell()

        Dim selectedColumn As GridColumn = GetSelectedLeftColumn()
        ' Nothing is copied unless a cell or a column is selected. index comes from that
        ' selection, not from toCol, and decides where the new column selection is placed.
        If Not selectedCell Is Nothing Then
            index = selectedCell.ColumnIndex
        ElseIf Not selectedColumn Is Nothing Then
            index = selectedColumn.Index()
        Else
            Exit Sub
        End If

        Dim colList As ArrayList = GetColumns(fromCol, colCount)
        Dim startCol As Integer = DirectCast(colList.Item(0), GridColumn).Index

        Dim sectionIndex As Integer
        Dim sectionSize As Integer
        Dim sectionFirstCell As GridCell
        Dim fromCell As GridCell
        Dim toCell As GridCell
        ' Columns are copied one row section at a time, from the section's first cell over its
        ' row count. Sections without a first cell are skipped.
        For sectionIndex = 0 To _layoutMgr.RowSections.Length - 1
            sectionSize = GetSectionRowSize(sectionIndex)
            sectionFirstCell = GetFirstCellInSection(sectionIndex)
            If Not sectionFirstCell Is Nothing Then
                fromCell = GetCell(sectionFirstCell.RowIndex, fromCol)
                toCell = GetCell(sectionFirstCell.RowIndex, toCol)
                CopyAndPasteCell(fromCell, toCell, sectionSize, colCount)
            End If
        Next

        'Set the current cell pointer to a wrong position, so it will not
        ' mess with the unwanted merging behaviors in SetColumnSelected method.
        CurrentCell = Nothing
        'Set the selection 
        SetColumnSelected(index, colList.Count)
    End Sub

    ''' <summary>
    ''' This function insert a cell contained in clippoard to the specified column. 
    ''' Sometimes, infoOfEndCell = Nothing with the meaning that the source row of the dragged items (if the draged 
    '''  items is a collection of cells ) is in other position that the current position. 
    ''' </summary>
    ''' <param name="clientPoint"></param>
    ''' <remarks></remarks>
    Public Function DropInCells(ByVal infoOfEndCell As DataGridView.HitTestInfo, ByVal clientPoint As System.Drawing.Point, ByVal e As DragEventArgs) As Boolean
        'Get the position of the cell on which the items will be droped
        Dim endCell As GridCell = Nothing
        Dim row As DataGridViewRow = Nothing
        ' infoOfEndCell must point at a real cell; a negative row or column index fails here
        ' before any other check.
        row = Me.Rows(infoOfEndCell.RowIndex)
        endCell = DirectCast(row.Cells(infoOfEndCell.ColumnIndex), GridCell)
        If endCell.IsSectionHeader Then
            'drop is useless if entcell is in the gridview
            Return False
        End If

        Dim itemsDragged As TreeNode

        ' A TreeNode in the drag data means a new control. Otherwise cells or an existing tag
        ' are being moved.
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode") Then
            'A tree node has been draged if a tree node is passed through the dragged and dropped operation
            itemsDragged = DirectCast(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)

            ' bug# 4490 fix - indicates that it's impossible to drop a html content to the grid.
            If itemsDragged Is Nothing Then
                Return False
            End If

            If Not row Is Nothing AndAlso Not endCell Is Nothing Then       ' Bug# 5064 - do nothing if unable to get the row or cell under
                Dim insertIndex As Integer = GetInsertIndex(infoOfEndCell, clientPoint)

                ' A negative insertIndex leaves the cell unchanged, and the drop returns
                ' False.
                If insertIndex >= 0 Then
                    ' Get the value and renew it to put the inserted content to the correct insert point
                    Dim scriptList() As String = endCell.FormattedValueArray()
                    Dim source As DesignerUI.IDragNDropObject = DirectCast(itemsDragged.Tag, DesignerUI.IDragNDropObject)
                    'drop box and obain the content in the html foramt
                    Dim dropArgs As DropEventArgs = New DropEventArgs(itemsDragged, GetCellSection(endCell))

                    ' NewControlDropping handlers return markup in HTMLReturn. Element 0 goes
                    ' into the target cell, and each further element goes into the next cell
                    ' to the right.
                    RaiseEvent NewControlDropping(dropArgs)
                    If Not dropArgs.HTMLReturn Is Nothing AndAlso dropArgs.HTMLReturn.Length > 0 Then
                        Dim htmlContent As String = dropArgs.HTMLReturn(0)
                        If htmlContent <> "" Then
                            ' update the page prolog/epilog (if any)
                            If dropArgs.PrologVal.Trim() <> "" Then
                                Me.LayoutManager.DataLayout.Prolog.Value = dropArgs.PrologVal
                            End If
                            If dropArgs.EpilogVal.Trim() <> "" Then
                                Me.LayoutManager.DataLayout.Epilog.Value = dropArgs.EpilogVal
                            End If

                            'get the string before inserting to cell
                            Dim aspxParser As New Parser.ASPXParser
                            Dim doc As New Parser.Document(htmlContent, aspxParser)

                            ' If The Click Is The Last Cell
                            Dim tagList As ArrayList = DirectCast(doc, Parser.Tag).ChildTags.ToArrayList
                            ' insertIndex was measured against endCell's own tag list, which
                            ' matches the content only when endCell is its own primary.
                            ' Otherwise, or past the last tag, the markup is appended.
                            If insertIndex >= scriptList.Length OrElse Not endCell.SpannedBy Is endCell Then
                                'check if index is greater than the possible end click
                                endCell.SpannedBy.AddTag(htmlContent)
                            Else
                                endCell.SpannedBy.InsertTagBefore(scriptList(insertIndex), htmlContent)
                            End If
                            ' If More Than One Element In ArrayList
                            ' In sequence add contents to cells, if there are contents more than those
                            ' contained in the current supanned cell
                            Dim currentCol As Integer, spannedCellList As ArrayList
                            Dim ptrLastSpannedCell As GridCell, currentSpannedCell As GridCell, tempScript As String
                            If dropArgs.HTMLReturn.Length > 1 Then
                                currentCol = endCell.ColumnIndex
                                Dim i As Integer
                                For i = 1 To dropArgs.HTMLReturn.Length - 1
                                    ' With size 1 x 1 this returns the cells of the span
                                    ' holding currentCol. Its last cell marks the span's right
                                    ' edge, and the next column starts the following cell.
                                    spannedCellList = Me.GetSpannedCells(currentCol, endCell.SpannedBy.RowIndex, 1, 1)
                                    ptrLastSpannedCell = DirectCast(spannedCellList(spannedCellList.Count - 1), GridCell)
                                    tempScript = dropArgs.HTMLReturn(i)
                                    ' When that edge is the last column, a column is added on
                                    ' the right so the next element gets its own cell.
                                    If ptrLastSpannedCell.ColumnIndex = ColumnCount - 1 Then
                                        'Inserts as the last column and doesn't slip the tag into the next cell, bug 1808
                                        InsertColRight(ColumnCount)
                                    End If
                                    currentSpannedCell = Me.GetCell(endCell.SpannedBy.RowIndex, ptrLastSpannedCell.ColumnIndex + 1).SpannedBy
                                    ' Text is appended with the same space and line break that
                                    ' MergeCells uses. A blank cell takes the markup as it is.
                                    If currentSpannedCell.Value Is Nothing Then
                                        currentSpannedCell.Value = tempScript
                                    Else
                                        currentSpannedCell.Value = currentSpannedCell.StringValue.TrimEnd()
                                        If currentSpannedCell.StringValue = "" Then
                                            currentSpannedCell.Value = tempScript
                                        Else
                                            currentSpannedCell.Value = currentSpannedCell.StringValue + " " + vbCrLf + tempScript
                                        End If
                                    End If
                                    currentCol = currentSpannedCell.ColumnIndex
                                Next i
                            End If
                            SetSpannedCellSelected( _
                                 endCell.ColumnIndex, endCell.RowIndex, _
                                 endCell.CellSpan, endCell.RowSpan)

                            CurrentCell = endCell.SpannedBy
                            Dim firstTag As Parser.Tag = DirectCast(tagList(0), Parser.Tag)

                            ' Need To Mark First Gen Or Asp Tag Inserted
                            endCell.SpannedBy.SetSelectedTag(insertIndex)

                            'select the tag just inserted and make it the first cell
                            _selectStartInfo = Me.HitTest(clientPoint.X, clientPoint.Y)
                            Me.Focus()
                            Me.Refresh()
                            Return True
                        End If
                    End If
                End If
            End If

        ElseIf Not row Is Nothing AndAlso Not endCell Is Nothing Then
            'dragging cells or existing control
            If _draggedGenTagName = "" Then
                'cells are moved on the grid
                Dim oldPrimaryCell As GridCell = GetCell(_dragDropCellInfo.TopRowIndexToDrop, _dragDropCellInfo.LeftColumnIndexToDrop)
                Dim cellsToReplace As New ArrayList()
                Dim cellsToFill As New ArrayList()

                'find the cell to replace with after the drop

                ' Get a list of all the cells involved in the drag/drop operation:
                '  cellsToFill: cells to be filled with empty value
                '  cellsToReplace: cells to be replaced with dragged content
                Dim allCells As ArrayList = GetCells(_dragDropCellInfo.TopRowIndexToDrop, _
                                _dragDropCellInfo.LeftColumnIndexToDrop, _
                                _dragDropCellInfo.DraggingRowSize, _
                                _dragDropCellInfo.DraggingColumnSize)
                Dim draggingCells As ArrayList = GetCells(_dragDropCellInfo.TopRowIndexDragging, _
                              _dragDropCellInfo.LeftColumnIndexDragging, _
                              _dragDropCellInfo.DraggingRowSize, _
                              _dragDropCellInfo.DraggingColumnSize)

                Dim cell As GridCell
                ' allCells is the drop rectangle and draggingCells the source rectangle of the
                ' same size. Cells in both go into neither list and are left to ReplaceCells.
                ' Example: a 2 x 2 block moved from columns 1-2 to 2-3 gives cellsToReplace in
                ' column 3, cellsToFill in column 1, and column 2 in neither.
                For Each cell In allCells
                    If Not draggingCells.Contains(cell) Then
                        cellsToReplace.Add(cell)
                    End If
                Next

                For Each cell In draggingCells
                    If Not allCells.Contains(cell) Then
                        cellsToFill.Add(cell)
                    End If
                Next

                'leave the original slot empty add the dragged cell
                RemoveCells(cellsToReplace, True)
                RemoveCells(cellsToFill, False)

                ' Both removals must run before ReplaceCells. cellsToReplace lie inside the
                ' drop rectangle, so clearing them afterwards would wipe the content just
                ' dropped.
                ReplaceCells(_dragDropCellInfo.DraggedLayout, oldPrimaryCell, False, False)
                SetSpannedCellSelected( _
                        _dragDropCellInfo.LeftColumnIndexToDrop, _
                        _dragDropCellInfo.TopRowIndexToDrop, _
                        _dragDropCellInfo.DraggingColumnSize, _
                        _dragDropCellInfo.DraggingRowSize)

                'Set the current cell as the cell blow the same relative position that the first click cell is
                CurrentCell = _dragDropCellInfo.GetLeftClickCellAfterDrop()
                _selectStartInfo = _dragDropCellInfo.GetSelectStartInfoAfterDrop()

                'requires a double click to edit the cell
                Return True
            Else
                'getting the source infomation of the dragging row from the desktop
                Dim sourceHitInfo As DataGridView.HitTestInfo = _
                   DirectCast(e.Data.GetData(GetType(DataGridView.HitTestInfo)), DataGridView.HitTestInfo)
                If sourceHitInfo Is Nothing Then
                    ' In this Boolean function, Nothing returns False.
                    Return Nothing
                End If

                Dim htmlContent As String
                ' Both hit tests need real cell indexes, so header hits with -1 drop nothing.
                If sourceHitInfo.RowIndex >= 0 AndAlso sourceHitInfo.ColumnIndex >= 0 AndAlso _
                   infoOfEndCell.RowIndex >= 0 AndAlso infoOfEndCell.ColumnIndex >= 0 Then
                    htmlContent = GetCell(sourceHitInfo.RowIndex, sourceHitInfo.ColumnIndex).StringValue
                    If Not htmlContent Is Nothing Then
                        _movingTag = True
                        Dim currentGridCell As GridCell = GetCell(sourceHitInfo)
                        Dim currentGenTag As Parser.Tag = currentGridCell.GetTagByName(_draggedGenTagName)
                        'insertIndex = the tag before witch the current tag will be inserted
                        Dim insertIndex As Integer = GetInsertIndex(infoOfEndCell, clientPoint)

                        ' The tag is looked up and scriptList is read before the tag is
                        ' removed from its source. When source and target are the same cell,
                        ' insertIndex counts the tag still in place.
                        Dim scriptList() As String = endCell.FormattedValueArray()

                        If insertIndex >= scriptList.Length OrElse Not endCell.SpannedBy Is endCell Then
                            currentGridCell.RemoveTag(_draggedGenTagName)
                            endCell.SpannedBy.AddTag(currentGenTag.GetFullTagValueWithChild())
                        Else
                            currentGridCell.RemoveTag(_draggedGenTagName)
                            endCell.SpannedBy.InsertTagBefore(scriptList(insertIndex), currentGenTag.GetFullTagValueWithChild())
                        End If

                        CurrentCell = endCell.SpannedBy
                        'refresh the currentcell of the rearranged cell

                        SetSpannedCellSelected( _
                             endCell.ColumnIndex, endCell.RowIndex, _
                             endCell.CellSpan, endCell.RowSpan)

                        endCell.SpannedBy.SetSelectedTag(insertIndex)
                        ' In Visual Basic a Nothing string compares equal to "", so after this
                        ' move the next drop on the grid is handled as a cell move, not a tag
                        ' move.
                        _draggedGenTagName = Nothing
                        _movingTag = False

                        RaiseEvent ExistingControlDragAndMoved()
                        Me.Focus()
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function


    ''' <summary>
    ''' drop in row headers.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DropInRowHeaders() As Boolean
        Dim draggedRows As ArrayList = _dragDropRowInfo.DraggedRows
        Dim insRows As ArrayList

        'getting new row list if the row is dragged below the last row
        If _dragDropRowInfo.RowIndexToDrop >= Me.RowCount Then
            ' Rows are inserted first and copied before the originals are removed. draggedRows
            ' holds row objects, so reading their Index after the insertion gives the shifted
            ' position. Copying from draggedRows(0) assumes the dragged rows are consecutive.
            insRows = InsertRowBelow(Me.RowCount, draggedRows.Count)
        Else
            ' Example: dropping 2 rows at index 1 inserts 2 empty rows there and shifts the
            ' dragged rows 2 places down.
            insRows = InsertRowAbove(_dragDropRowInfo.RowIndexToDrop, draggedRows.Count)
        End If

        'now copy from original rows to the inserted rows
        CopyRows(DirectCast(draggedRows(0), GridRow).Index, DirectCast(insRows(0), GridRow).Index, draggedRows.Count)
        'delete the original rows
        RemoveRows(draggedRows, False, True)

        SetRowSelected(DirectCast(insRows(0), GridRow).Index, draggedRows.Count)

        UpdateRowHeaderText()

        _selectStartInfo = _dragDropRowInfo.GetSelectStartInfoAfterDrop(Me.GetSelectedTopRow())

        Return True
    End Function

    ''' <summary>
    ''' drop in column headers
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DropInColumnHeaders() As Boolean
        Dim draggedColumns As ArrayList = _dragDropColInfo.DraggedColumns
        Dim insCols As ArrayList

        'getting new column list if the column is dragged outside of the last column
        If _dragDropColInfo.ColumnIndexToDrop >= Me.ColumnCount Then
            'no need to check other leftColumns/rightColumns since there is no other cell 
            insCols = InsertColRight(Me.ColumnCount, draggedColumns.Count)
        Else
            ' Drops past the last column go through InsertColRight, because InsertColLeft
            ' needs an existing column to the right of insertIndex.
            insCols = InsertColLeft(_dragDropColInfo.ColumnIndexToDrop, draggedColumns.Count)
        End If

        'now copy from original columns to the inserted columns
        CopyColumns(DirectCast(draggedColumns(0), GridColumn).Index, DirectCast(insCols(0), GridColumn).Index, draggedColumns.Count)
        'delete the original columns
        RemoveColumns(draggedColumns, False, True)

        SetColumnSelected(DirectCast(insCols(0), GridColumn).Index, draggedColumns.Count)

        UpdateColumnHeaderText()

        _selectStartInfo = _dragDropColInfo.GetSelectStartInfoAfterDrop(Me.GetSelectedLeftColumn())

        Return True
    End Function

    '----------------------------------
    '{Insert column method}
    '  add new columns to the left
    '----------------------------------
    Public Function InsertColLeft(ByVal insertIndex As Integer, Optional ByVal numOfCol As Integer = 1) As ArrayList
        Dim list As New ArrayList
        Dim colIndex As Integer
        Dim spannedColumns As Hashtable
        Dim rightCell As GridCell
        Dim newCell As GridCell

        Dim currentAttributes As AttributeType()
        Dim rowIndex As Integer
        Dim cellCommand As DataGridCommand

        For colIndex = 0 To numOfCol - 1
            ' Each column goes in at the same index and pushes the previous one right.
            ' Inserting at the front of list keeps list in left-to-right order. Example:
            ' numOfCol 2 at index 3 fills columns 3 and 4, and list holds column 3 then column
            ' 4.
            Me.Columns.Insert(insertIndex, New GridColumn)
            list.Insert(0, Me.Columns(insertIndex))

            '-- to keep track of the cell added this column
            'so in the following forLoop, we do not increase
            'the CellSpan more then needed. the special case is
            'when the inserted column is at the rightmost side
            spannedColumns = New Hashtable

            For rowIndex = 0 To Me.Rows.Count - 1
                ' rightCell is the cell to the right of the new one and newCell is the new
                ' one. insertIndex must be below the old ColumnCount so that rightCell exists.
                rightCell = GetCell(rowIndex, insertIndex + 1)
                newCell = GetCell(rowIndex, insertIndex)

                If rightCell.Border.Left Then
                    '-- has a border on the left, so it cannot be
                    'a merged cell for sure.. in that case make it
                    'un-merged
                    newCell.SpannedBy = newCell
                Else
                    '-- just copy the calculated value : border property
                    newCell.Border.Top = rightCell.Border.Top
                    newCell.Border.Bottom = rightCell.Border.Bottom
                    newCell.Border.Left = False
                    newCell.Border.Right = False

                    '-- indicate that this grid is part of the above
                    'spanner
                    newCell.SpannedBy = rightCell.SpannedBy

                    'increase the spanned cell count, if it got merged
                    If Not spannedColumns.Contains(newCell.SpannedBy) Then
                        newCell.SpannedBy.CellSpan += 1
                        spannedColumns.Add(newCell.SpannedBy, newCell.SpannedBy)
                    End If
                End If 'if rightCell.Border.Left

                ' A section header cell copies its neighbour's value and its attributes are
                ' not touched. Other cells take the attributes of the neighbouring span's
                ' primary.
                If rightCell.IsSectionHeader Then
                    newCell.Value = rightCell.Value
                Else
                    ' Remove the span attributes
                    currentAttributes = AttributeType.Clone(rightCell.SpannedBy.Attributes) '获得旧的attributes. getting the attributes of the cell's parent (DIV tags)
                    ' Bug# 2734 - Assign new GUID to the new added cell
                    If AttributeType.HasAttribute(currentAttributes, "id") Then
                        ' ReturnObj is used as the new id, so a SendCommand handler must fill
                        ' it.
                        cellCommand = New DataGridCommand(CommandType.NewGUID, New Object() {AttributeType.GetAttributeValue(currentAttributes, "id")})
                        RaiseEvent SendCommand(cellCommand) '产生新的guid.
                        'see if the above attributes contains an ID value. If so
                        '  assign a new GUID
                        currentAttributes = AttributeType.AddOrUpdateAttribute(currentAttributes, "id", cellCommand.ReturnObj.ToString())
                    End If

                    newCell.SetAttributes(currentAttributes, True)
                End If
            Next
        Next

        UpdateColumnHeaderText()
        Return list
    End Function
End Class
