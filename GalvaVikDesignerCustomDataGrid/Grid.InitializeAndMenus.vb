' Builds the grid's columns, rows and cell span links from a DataLayout, and answers position
' queries about sections and data. Layout cells are placed in row-major order into the first free
' slot of a block matrix, with GetFirstNonEmptyObj finding that slot and each placed cell clearing
' the slots its RowSpan and CellSpan cover. The same walk sizes the columns, sizes the rows and
' links each GridCell's SpannedBy to its anchor. Context-menu and alignment handlers edit cells or
' attributes and pass work to listeners through SendCommand. They report dropped ids through
' RemoveFromGrid and announce edits with LayoutChanged, which carries a fresh GetDataLayout
' snapshot. Rows must already exist before InitializeGridCells or ReplaceCells runs.
Imports GalvaVik.Designer.Commands.Layout
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.CSharpUtilities
Imports GalvaVik.LayoutDefinition
Imports GalvaVik.Parser
Imports GalvaVik.Designer.AttributeEditor
Imports GalvaVik.PropertyPages
Imports GalvaVik.DesignerWindow
Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

#Region "Members"

#Region "Private Members"

    '################################################################
    ' DESCRIPTION: 
    ' Problem: When clicking on tab of multiple Grid, the CurrentCell will be reset to cell in upper-right corner.
    ' Reason: In the DataGrid base class, it's implemented such that when the underlying dataSource is "reset", clear all cell selection and set CurrentCell to Nothing
    ' Solution: Set this variable to True when adding/deleting rows.  And in those methods, set CurrentCell back to whatever it was before adding/deleting rows
    '           In reality, what is happening is, the rows are being added twice: First, when the datasource is reset, and the second, when the rows' cells collection and 
    '                                                                             whatever attribute changed is reported

#End Region

#End Region

#Region "Get Required Width Height"

    ''' <summary>
    ''' Converts a zero-based column index to spreadsheet-style letters by recursion on base 26. For
    ''' example, 0 gives "A" and 25 gives "Z", while 26 gives first=1, second=0 and so "A"+"A" =
    ''' "AA". 27 gives "AB", and 702 gives first=27, whose name "AA" plus "A" yields "AAA".
    ''' </summary>
    Private Function GetColumnName(ByVal col As Integer) As String
        Dim first, second As Integer
        Dim columnName As String = ""
        first = col \ 26
        second = col Mod 26
        If first = 0 Then
            ' Below 26 the index maps directly to one letter, offset from the character code of
            ' "A".
            columnName = Convert.ToChar(Convert.ToInt32("A"c) + second).ToString
        Else
            ' The quotient is decremented because, once a prefix exists, prefix letter "A" stands
            ' for quotient 1, not 0.
            columnName = GetColumnName(first - 1) + GetColumnName(second)
        End If
        Return columnName
    End Function

    ''' <summary>
    ''' Adds one GridColumn per block column, headed "A", "B" and so on, with the width computed
    ''' from cell content. Nothing happens when the layout or its rows are missing.
    ''' </summary>
    Private Sub InitializeCols(ByVal layout As DataLayout)
        If Not layout Is Nothing Then
            Dim rowControls As RowControl() = layout.Row
            Dim wid As Integer() = GetRequiredColumnsWidth(layout)

            If Not rowControls Is Nothing AndAlso rowControls.Length > 0 Then
                Dim i As Integer
                Dim tmpGridCol As GridColumn
                Dim col As Integer = wid.Length
                Dim listOfGridCol As GridColumn() = New GridColumn(col - 1) {}
                ' Columns are only created on an empty grid, so calling this again leaves existing
                ' columns and their widths untouched.
                If ColumnCount = 0 Then
                    For i = 0 To col - 1
                        tmpGridCol = New GridColumn()
                        tmpGridCol.HeaderText = GetColumnName(i)
                        tmpGridCol.Width = wid(i)
                        listOfGridCol(i) = tmpGridCol
                    Next
                    Columns.AddRange(listOfGridCol)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Scans objs in row-major order from (startRow, startCol) and returns the first non-Nothing
    ''' slot as Point(row, column), so X is the row and Y the column. Callers null out each slot
    ''' they fill, so resuming from the previous result finds the next free slot.
    ''' </summary>
    Private Function GetFirstNonEmptyObj(ByVal objs As Object(,), ByVal startRow As Integer, ByVal startCol As Integer) As System.Drawing.Point
        Dim i, j As Integer
        Dim row As Integer = objs.GetLength(0)
        Dim col As Integer = objs.GetLength(1)
        For i = startRow To row - 1
            For j = startCol To col - 1
                If Not objs(i, j) Is Nothing Then
                    Return New Drawing.Point(i, j)
                End If
            Next
            ' Only the first scanned row begins at startCol; every later row starts from column 0.
            startCol = 0
        Next
    End Function

    ''' <summary>
    ''' Returns one pixel width per block column, or Nothing when the layout has no rows.
    ''' </summary>
    Private Function GetRequiredColumnsWidth(ByVal dataLayout As DataLayout) As Integer()
        Dim rowControls As RowControl() = dataLayout.Row
        Dim wid() As Integer
        If Not rowControls Is Nothing Then
            Dim i As Integer = 0
            Dim row, col As Integer
            row = dataLayout.GetNumOfBlockInRow()
            col = dataLayout.GetNumOfBlockInCol()
            ' colArr marks free slots (non-Nothing means free), while parseArr keeps a parser for
            ' every slot. Both start out referring to the same parser objects, so a slot stays
            ' free until it is claimed or covered.
            Dim colArr(row - 1, col - 1) As Parser.ASPXParser
            Dim parseArr(row - 1, col - 1) As Parser.ASPXParser

            Dim j, k As Integer
            For j = 0 To row - 1
                For k = 0 To col - 1
                    parseArr(j, k) = New ASPXParser()
                    colArr(j, k) = parseArr(j, k)
                Next
            Next

            Dim pointer As Drawing.Point = New Drawing.Point(0, 0)
            Dim ii, n, m As Integer
            Dim a, b As Integer
            Dim s As String
            For ii = 0 To dataLayout.Row.Length - 1
                For n = 0 To dataLayout.Row(ii).Cell.Length - 1
                    ' Each layout cell, in row-major order, lands in the next free slot, and slots
                    ' already covered by an earlier span are skipped. Example: in a 2x2 block
                    ' matrix, a first cell with RowSpan 2 claims (0,0) and covers (1,0), so the
                    ' second cell goes to (0,1) and the third to (1,1).
                    pointer = GetFirstNonEmptyObj(colArr, pointer.X, pointer.Y)
                    a = pointer.X
                    b = pointer.Y
                    s = rowControls(ii).Cell(n).Value
                    If s <> Nothing Then
                        ' Only the anchor slot's parser receives the cell value; covered slots
                        ' keep parsers that are never given text.
                        parseArr(a, b).Parse(s)
                    End If
                    ' The anchor slot is cleared here, and the loops below clear the rest of the
                    ' span while skipping the anchor.
                    colArr(a, b) = Nothing
                    ' With RowSpan 1 and CellSpan 1 the loops touch only the anchor, which the
                    ' inequality skips, so nothing more is cleared.
                    For m = a To rowControls(ii).Cell(n).RowSpan + a - 1
                        For i = b To rowControls(ii).Cell(n).CellSpan + b - 1
                            If m <> a OrElse i <> b Then
                                colArr(m, i) = Nothing
                            End If
                        Next
                    Next
                Next
            Next
            Dim tmpColParse As Parser.ASPXParser = New ASPXParser()

            ReDim wid(col - 1)
            Dim tmpWid As Integer
            For b = 0 To col - 1
                tmpWid = 100 'This 100 is to assure a minimum width for the column
                For a = 0 To row - 1
                    tmpColParse = parseArr(a, b)
                    Dim tags As System.Collections.ArrayList = tmpColParse.GenAndAspInCurrentDomLevel
                    Dim cellFont As Font
                    Dim textWidth As Integer
                    ' Each tag identifier at the parser's current DOM level is measured in a fixed
                    ' 8.25 point regular font. The widest one across all rows of the column wins.
                    For Each t As Parser.Tag In tags
                        cellFont = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                        textWidth = Convert.ToInt32(Graphic.MeasureString(t.Identifier, cellFont).Width)
                        cellFont.Dispose()
                        If tmpWid < textWidth Then
                            tmpWid = textWidth
                        End If
                    Next
                Next
                ' 14 pixels of padding are added, so a column whose identifiers all measure under
                ' 100 ends up 114 wide, and one whose widest identifier measures 180 ends up 194.
                wid(b) = tmpWid + 14
            Next
            Return wid
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same slot placement as GetRequiredColumnsWidth, limited to the rows of one section.
    ''' Returns one height per block row of that section, or Nothing when the section has no rows.
    ''' </summary>
    Private Function GetRequiredRowHeight(ByVal dataLayout As DataLayout, ByVal sectionType As RowSectionType) As Integer()
        Dim rowControls As RowControl() = dataLayout.GetRowsByType(sectionType)
        If Not rowControls Is Nothing Then
            Dim i As Integer = 0
            Dim row, col As Integer
            ' The row count comes from the section alone while the column count is layout-wide, so
            ' spans are tracked inside the section only.
            row = dataLayout.GetNumOfBlockInRowForSection(sectionType)
            col = dataLayout.GetNumOfBlockInCol()
            Dim colArr(row - 1, col - 1) As Parser.ASPXParser
            Dim parseArr(row - 1, col - 1) As Parser.ASPXParser

            Dim j, k As Integer
            For j = 0 To row - 1
                For k = 0 To col - 1
                    parseArr(j, k) = New ASPXParser()
                    colArr(j, k) = parseArr(j, k)
                Next
            Next

            Dim pointer As System.Drawing.Point = New System.Drawing.Point(0, 0)
            Dim ii, n, m As Integer
            Dim colNum, rowNum As Integer
            Dim s As String
            For ii = 0 To rowControls.Length - 1
                For n = 0 To rowControls(ii).Cell.Length - 1
                    pointer = GetFirstNonEmptyObj(colArr, pointer.X, pointer.Y)
                    rowNum = pointer.X
                    colNum = pointer.Y
                    s = rowControls(ii).Cell(n).Value
                    If s <> Nothing Then
                        parseArr(rowNum, colNum).Parse(s)
                    End If
                    colArr(rowNum, colNum) = Nothing
                    For m = rowNum To rowControls(ii).Cell(n).RowSpan + rowNum - 1
                        For i = colNum To rowControls(ii).Cell(n).CellSpan + colNum - 1
                            If m <> rowNum OrElse i <> colNum Then
                                colArr(m, i) = Nothing
                            End If
                        Next
                    Next
                Next
            Next
            Dim tmpColParse As Parser.ASPXParser = New ASPXParser()
            Dim heights() As Integer
            ReDim heights(row - 1)
            Dim tmpHeight As Integer
            Dim pixelsPerLine As Integer = 13
            For rowNum = 0 To row - 1
                tmpHeight = 0
                For colNum = 0 To col - 1
                    tmpColParse = parseArr(rowNum, colNum)
                    Dim tags As System.Collections.ArrayList = tmpColParse.GenAndAspInCurrentDomLevel
                    ' Height grows by 13 pixels for each tag at the slot's current DOM level, and
                    ' the tallest slot in the row sets the row height.
                    Dim requiredHeight As Integer = pixelsPerLine * tags.Count
                    If tmpHeight < requiredHeight Then
                        tmpHeight = requiredHeight
                    End If
                Next
                ' 17 pixels are added and the result is floored at 34. For example, three tags
                ' give 39 + 17 = 56, while one tag gives 30, which is raised to 34.
                heights(rowNum) = tmpHeight + 17

                'assure the default minimum size
                If heights(rowNum) < 34 Then
                    heights(rowNum) = 34
                End If
            Next
            Return heights
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Appends one GridRow per block row of the section, using the computed heights, and numbers
    ''' the row headers consecutively. rowStartHeaderNumber is ByRef, so numbering continues across
    ''' sections when the caller processes them in turn.
    ''' </summary>
    Private Sub InitializeRows(ByVal dataLayout As DataLayout, ByVal rowSection As RowSectionType, ByRef rowStartHeaderNumber As Integer)
        Dim rowControls As RowControl() = dataLayout.GetRowsByType(rowSection)
        Dim hei As Integer() = GetRequiredRowHeight(dataLayout, rowSection)
        If Not rowControls Is Nothing AndAlso rowControls.Length > 0 Then
            Dim tmpGridRow As GridRow
            Dim listOfGridRows As GridRow()
            Dim i As Integer = 0
            ' The row count follows the computed heights, one per block row, not the number of
            ' RowControls.
            Dim numRows As Integer = hei.Length

            listOfGridRows = New GridRow(numRows - 1) {}
            For i = 0 To numRows - 1
                tmpGridRow = New GridRow()
                tmpGridRow.Height = hei(i)
                listOfGridRows(i) = tmpGridRow

                CType(tmpGridRow.HeaderCell, RowHeaderCell).HeaderText = Convert.ToString(rowStartHeaderNumber)
                rowStartHeaderNumber += 1
            Next

            ' The flag brackets the AddRange so that this add is treated as a row add, as
            ' described in the Private Members note. It is cleared straight after so later resets
            ' behave normally.
            _stopResetCurrentCell = True
            Rows.AddRange(listOfGridRows)
            _stopResetCurrentCell = False
        End If
    End Sub

    ''' <summary>
    ''' Expects the section's rows to already be in the grid. Every grid cell of the section
    ''' ends up with SpannedBy set: anchors point to themselves and covered cells to their
    ''' anchor. cells is indexed relative to the section, and firstCell, the section's first cell,
    ''' converts absolute grid indexes back to it.
    ''' </summary>
    Private Sub InitializeGridCells(ByVal dataLayout As DataLayout, ByVal rowSection As RowSectionType, _
                                                                     ByRef rowStartHeaderNumber As Integer)
        Dim rowControls As RowControl() = dataLayout.GetRowsByType(rowSection)
        If Not rowControls Is Nothing AndAlso rowControls.Length > 0 Then
            Dim sectionRows As System.Collections.ArrayList = GetRowsInSection(rowSection)
            Dim firstCell As GridCell = CType(sectionRows(0), GridRow).Cells(0)
            ' The matrix is sized for the whole grid but only the section's rows are filled. Rows
            ' past the section stay Nothing, so the slot scan never lands on them.
            Dim cells As GridCell(,) = New GridCell(RowCount - 1, ColumnCount - 1) {}
            Dim i, j As Integer
            Dim rowControlIndex As Integer = 0

            For j = 0 To sectionRows.Count - 1
                Dim row As GridRow = sectionRows(j)
                For i = 0 To ColumnCount - 1
                    cells(j, i) = row.Cells(i)
                Next
            Next
            Dim tmpGridCell As GridCell
            Dim pointer As System.Drawing.Point = New System.Drawing.Point(0, 0)
            For rowControlIndex = 0 To rowControls.Length - 1
                For current As Integer = 0 To rowControls(rowControlIndex).Cell.Length - 1
                    ' Layout cells are matched to grid cells in the same row-major free-slot order
                    ' used for sizing. As a result, the n-th layout cell gets the slot whose
                    ' content decided the widths and heights.
                    pointer = GetFirstNonEmptyObj(cells, pointer.X, pointer.Y)
                    tmpGridCell = cells(pointer.X, pointer.Y)
                    tmpGridCell.SetColumnControl(rowControls(rowControlIndex).Cell(current))
                    tmpGridCell.SpannedBy = tmpGridCell
                    cells(pointer.X, pointer.Y) = Nothing
                    ' The first cell of each RowControl attaches that RowControl to its grid row.
                    If current = 0 Then
                        DirectCast(Rows(tmpGridCell.RowIndex), GridRow).SetRowControl(rowControls(rowControlIndex))
                    End If
                    ' Set SpannedBy
                    Dim spanRowIndex As Integer
                    Dim spanCellIndex As Integer
                    Dim nextCell As GridCell
                    For spanRowIndex = tmpGridCell.RowIndex To rowControls(rowControlIndex).Cell(current).RowSpan + tmpGridCell.RowIndex - 1
                        For spanCellIndex = tmpGridCell.ColumnIndex To rowControls(rowControlIndex).Cell(current).CellSpan + tmpGridCell.ColumnIndex - 1
                            If spanRowIndex <> tmpGridCell.RowIndex OrElse spanCellIndex <> tmpGridCell.ColumnIndex Then
                                ' Spanned positions are absolute grid indexes, fetched through
                                ' GetCell, while the matrix index subtracts the section's first
                                ' cell position. Clearing these slots keeps later layout cells
                                ' from landing on a covered cell.
                                nextCell = GetCell(spanRowIndex, spanCellIndex)
                                nextCell.SpannedBy = tmpGridCell
                                cells(spanRowIndex - firstCell.RowIndex, spanCellIndex - firstCell.ColumnIndex) = Nothing
                            End If
                        Next
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' When calling this function, should already remove/insert rows
    ''' </summary>
    ''' <param name="dataLayout"></param>
    ''' <param name="startFromCell"></param>
    ''' <remarks></remarks>
    Public Sub ReplaceCells(ByVal dataLayout As DataLayout, ByVal startFromCell As GridCell, Optional ByVal replaceRowAttribute As Boolean = False, Optional ByVal replaceCellAttribute As Boolean = False)
        Dim remainingCells As ArrayList
        Dim removedIDList As ArrayList
        Dim row, col As Integer
        Dim i As Integer = 0
        row = dataLayout.GetNumOfBlockInRow()
        col = dataLayout.GetNumOfBlockInCol()
        ' Collects the grid cells of the target region, starting at startFromCell and sized by the
        ' layout's block counts. The loop consumes them front to back, so the head of the list is
        ' always the next unclaimed cell.
        remainingCells = GetSpannedCells(startFromCell.ColumnIndex, startFromCell.RowIndex, col, row)
        removedIDList = New ArrayList()

        ' Set SpannedBy
        Dim rowControlIndex As Integer
        Dim currentGridCell As GridCell
        Dim currentSectionIndex As Integer
        Dim currentRow As GridRow
        Dim spanRowIndex As Integer
        Dim spanCellIndex As Integer
        Dim nextCell As GridCell
        For rowControlIndex = 0 To dataLayout.Row.Length - 1
            For current As Integer = 0 To dataLayout.Row(rowControlIndex).Cell.Length - 1
                currentGridCell = CType(remainingCells(0), GridCell)
                ' The id of each grid cell about to be overwritten as an anchor is gathered, so
                ' listeners can release it after the replacement.
                If AttributeType.HasAttribute(currentGridCell.Attributes, "id") Then
                    removedIDList.Add(AttributeType.GetAttributeValue(currentGridCell.Attributes, "id"))
                End If
                currentGridCell.SetColumnControl(dataLayout.Row(rowControlIndex).Cell(current))
                currentGridCell.SpannedBy = currentGridCell
                currentSectionIndex = GetSectionIndex(currentGridCell.RowIndex)

                remainingCells.RemoveAt(0)

                ' Row attributes are replaced only on request, and only from the first cell of
                ' each RowControl, whose grid row also contributes its old id.
                If current = 0 Then
                    If replaceRowAttribute Then
                        currentRow = GetRow(currentGridCell.RowIndex)
                        If AttributeType.HasAttribute(currentRow.Attributes, "id") Then
                            removedIDList.Add(AttributeType.GetAttributeValue(currentRow.Attributes, "id"))
                        End If
                        currentRow.SetRowControl(dataLayout.Row(rowControlIndex))
                    End If
                End If


                For spanRowIndex = currentGridCell.RowIndex To dataLayout.Row(rowControlIndex).Cell(current).RowSpan + currentGridCell.RowIndex - 1
                    For spanCellIndex = currentGridCell.ColumnIndex To dataLayout.Row(rowControlIndex).Cell(current).CellSpan _
                        + currentGridCell.ColumnIndex - 1
                        If spanRowIndex <> currentGridCell.RowIndex OrElse spanCellIndex <> currentGridCell.ColumnIndex Then

                            nextCell = GetCell(spanRowIndex, spanCellIndex)
                            nextCell.SpannedBy = currentGridCell
                            ' Covered cells leave the list so they are never used as the anchor
                            ' for a later layout cell.
                            remainingCells.Remove(nextCell)
                        End If
                    Next
                Next
            Next
        Next

        ' A single RemoveFromGrid event reports all collected ids at the end, even when the list
        ' is empty.
        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, removedIDList))
    End Sub

    ''' <summary>
    ''' Appends a row at the bottom and marks it as a section header. Each of its cells is made its
    ''' own anchor, so lookups through SpannedBy also work on header rows.
    ''' </summary>
    Private Sub InsertSectionHeader(ByVal headerName As String)
        Rows.Add(New GridRow)
        GetRow(RowCount - 1).SetAsSectionHeader(headerName)
        For Each c As GridCell In Rows(RowCount - 1).Cells
            c.SpannedBy = c
        Next
    End Sub

    ''' <summary>
    ''' Returns the first cell whose Value is Nothing, scanning rows top-down. The result is
    ''' Point(column, row), the reverse axis order of GetFirstNonEmptyObj, and a cell holding an
    ''' empty string does not count as empty here.
    ''' </summary>
    Public Function GetFirstEmptyCellLocation() As System.Drawing.Point
        Dim row As Integer
        Dim col As Integer
        For row = 0 To Rows.Count - 1
            For col = 0 To Rows(row).Cells.Count - 1
                If Rows(row).Cells.Item(col).Value Is Nothing Then
                    Return New System.Drawing.Point(col, row)
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' With more than one row section, sections are counted by their header rows, zero-based, and
    ''' the cell after the matching header is returned. Nothing comes back when that section has no
    ''' rows, either because its header is last in the grid or because another header follows
    ''' directly. With a single section, or when sectionNum exceeds the header count, the top-left
    ''' cell is returned.
    ''' </summary>
    Public Function GetFirstCellInSection(ByVal sectionNum As Integer) As GridCell
        Dim sectionIndex As Integer = 0
        If _layoutMgr.RowSections.Length > 1 Then
            Dim currentRow As Integer
            For currentRow = 0 To Rows.Count - 1
                If GetRow(currentRow).IsSectionHeader() Then
                    If sectionIndex = sectionNum Then
                        If currentRow + 1 = RowCount Then
                            Return Nothing
                        End If
                        If GetRow(currentRow + 1).IsSectionHeader Then
                            Return Nothing
                        End If
                        Return GetCell(currentRow + 1, 0)
                    Else
                        sectionIndex += 1
                    End If
                End If
            Next
        End If
        Return GetCell(0, 0)
    End Function

    ''' <summary>
    ''' Searches from the bottom for the last non-header row holding text. Each cell is judged by
    ''' its anchor's StringValue, so a row covered by a span from above counts as holding data when
    ''' that anchor has text.
    ''' </summary>
    Public Function GetLastRowWithData() As GridRow
        Dim i As Integer
        For i = RowCount - 1 To 0 Step -1
            Dim currentRow As GridRow = GetRow(i)
            If Not currentRow.IsSectionHeader Then
                For Each c As GridCell In currentRow.GetCells()
                    If c.SpannedBy.StringValue <> "" Then
                        Return currentRow
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Works like GetLastRowWithData for columns, scanning right to left and judging each cell by
    ''' its anchor's text. Cells in header rows are not excluded here.
    ''' </summary>
    Public Function GetLastColumnWithData() As GridColumn
        Dim i As Integer
        For i = ColumnCount - 1 To 0 Step -1
            Dim currentCol As GridColumn = GetColumn(i)
            For Each c As GridCell In currentCol.GetCells()
                If c.SpannedBy.StringValue <> "" Then
                    Return currentCol
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns column 0 of the first non-header row that directly follows a header row, or Nothing
    ''' if no such row is found.
    ''' </summary>
    Public Function GetFirstCellInGrid() As GridCell
        Dim row As Integer
        For row = 0 To Rows.Count - 1
            If GetRow(row).IsSectionHeader Then
                If GetRow(row + 1) IsNot Nothing AndAlso Not GetRow(row + 1).IsSectionHeader Then
                    Return GetCell(row + 1, 0)
                End If
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Method as Click event handlers"

#Region "Content Menu"

    ''' <summary>
    ''' Opens the shared attribute dialog for the table tag, creating it once and resetting it on
    ''' later uses. On OK, it compares the old and new id to decide whether to release the old one,
    ''' register a new one, or both when the id changed. It then stores the attributes and raises
    ''' LayoutChanged.
    ''' </summary>
    Public Sub tableAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If _htmlAttributeDlg Is Nothing Then
            _htmlAttributeDlg = New HTMLAttributeDialog()
            _htmlAttributeDlg.Grid = Me
        Else
            _htmlAttributeDlg.Reset()
        End If
        _htmlAttributeDlg.LoadAttributes(_tableAttributes, True)
        _htmlAttributeDlg.Text = "<table> Tag Attributes"
        _htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_table.asp"
        _htmlAttributeDlg.HelpURL = "http://help.example/Designer/" & SharedUtils.GetVersionMajorMinorBuild() & "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"

        If _htmlAttributeDlg.ShowDialog() = DialogResult.OK Then
            'Process ID
            Dim oldAttributes As AttributeType()
            Dim newAttributes As AttributeType()

            oldAttributes = _tableAttributes
            newAttributes = _htmlAttributeDlg.UpdateAttributes(oldAttributes)

            Dim isDeleteOldId As Boolean = False
            Dim isAddNewId As Boolean = False

            If AttributeType.HasAttribute(oldAttributes, "id") AndAlso AttributeType.HasAttribute(newAttributes, "id") Then
                If AttributeType.GetAttributeValue(oldAttributes, "id") <> AttributeType.GetAttributeValue(newAttributes, "id") Then
                    isDeleteOldId = True
                    isAddNewId = True
                End If
            ElseIf AttributeType.HasAttribute(oldAttributes, "id") AndAlso Not AttributeType.HasAttribute(newAttributes, "id") Then
                'Going to remove id
                isDeleteOldId = True
            ElseIf Not AttributeType.HasAttribute(oldAttributes, "id") AndAlso AttributeType.HasAttribute(newAttributes, "id") Then
                'Going to add id
                isAddNewId = True
            End If

            'Raise events to have id processed
            If isDeleteOldId Then
                Dim deletedGridCellArrayList As ArrayList = New ArrayList()
                deletedGridCellArrayList.Add(AttributeType.GetAttributeValue(oldAttributes, "id"))
                ' The old id is released through RemoveFromGrid with no cell, only the id list.
                RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, deletedGridCellArrayList))
            End If

            If isAddNewId Then
                ' The new id goes to a listener as a ProcessAttributeID command. The listener's
                ' ReturnObj, rather than the typed value, becomes the stored id.
                Dim cmd As DataGridCommand = New DataGridCommand(CommandType.ProcessAttributeID, AttributeType.GetAttributeValue(newAttributes, "id"))
                RaiseEvent SendCommand(cmd)
                newAttributes = AttributeType.AddOrUpdateAttribute(newAttributes, "id", cmd.ReturnObj.ToString)
            End If


            _tableAttributes = newAttributes
            ' Listeners receive a fresh layout snapshot plus the current cell and the first
            ' displayed cell.
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        ' The grid is repainted even when the dialog is cancelled.
        Refresh()
    End Sub

    Public Sub removeTabMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cellList As System.Collections.ArrayList = GetSelectedCells()

        ' For each selected cell holding a tab container, a listener is asked to remove it, given
        ' the cell text. When a value comes back, it replaces the cell text.
        For Each c As GridCell In cellList
            Dim cmd As DataGridCommand
            If c.HasTabContainer Then
                cmd = New DataGridCommand(CommandType.RemoveTabContainer, c.StringValue)
                RaiseEvent SendCommand(cmd)
                If Not (cmd.ReturnObj Is Nothing) Then
                    c.Value = cmd.ReturnObj.ToString
                End If
            End If
        Next
        ' LayoutChanged is raised even when no selected cell held a tab container.
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        Refresh()

        RaiseCurrentTagChangedIfNecessary(False)

    End Sub

    Public Sub insertTabContainerMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedCells As System.Collections.ArrayList = GetSelectedCells()
        ' A single selected blank cell gets a new empty tab container. Otherwise, each selected
        ' anchor cell with text is wrapped in its own container, with its text and section passed
        ' along.
        Dim isSingleEmptyCell As Boolean = (IsOnlyOneCellSelected AndAlso DirectCast(selectedCells(0), GridCell).StringValue.Trim() = "")
        If isSingleEmptyCell Then
            Dim c As GridCell = selectedCells(0)
            Dim cmd As DataGridCommand = New DataGridCommand(CommandType.CreateTabContainer, _
                                                                New Object() {"", GetCellSection(c)})
            RaiseEvent SendCommand(cmd)
            If Not cmd.ReturnObj Is Nothing Then
                c.Value = cmd.ReturnObj.ToString
            End If
        Else
            For Each c As GridCell In selectedCells
                ' Covered cells and blank cells in a multi-cell selection are skipped.
                If c.SpannedBy Is c AndAlso c.StringValue.Trim() <> "" Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.CreateTabContainer, _
                                                                        New Object() {c.StringValue, GetCellSection(c)})
                    RaiseEvent SendCommand(cmd)
                    If Not cmd.ReturnObj Is Nothing Then
                        c.Value = cmd.ReturnObj.ToString
                    End If
                End If
            Next
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        Refresh()

        RaiseCurrentTagChangedIfNecessary(False)

    End Sub

    ''' <summary>
    ''' Asks a listener for a blank panel and puts it in the first selected cell. It becomes the
    ''' whole value of a cell whose Value is Nothing, or otherwise is appended after the trimmed
    ''' existing text, a space and a line break.
    ''' </summary>
    Public Sub insertBlankPanelMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetSelectedCells().Count > 0 Then
            Dim c As GridCell = CType(GetSelectedCells()(0), GridCell)
            Dim cmd As DataGridCommand = New DataGridCommand(CommandType.CreateBlankPanel, New Object() {})
            RaiseEvent SendCommand(cmd)
            If Not cmd.ReturnObj Is Nothing Then
                If c.Value Is Nothing Then
                    c.Value = cmd.ReturnObj.ToString
                Else
                    c.Value = c.StringValue.Trim() & " " & vbCrLf & cmd.ReturnObj.ToString
                End If
                ' LayoutChanged fires only when the listener returned a panel.
                RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
            End If
        End If
        Refresh()

        RaiseCurrentTagChangedIfNecessary(False)

    End Sub

    Public Sub propertiesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowProperties()
        Refresh()
    End Sub

    Public Sub renameMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmd As DataGridCommand
        Dim result As Boolean
        Dim t As Parser.Tag = GetTagForContextMenu()

        ' A listener runs the rename dialog for the tag under the context menu, and its reply is
        ' read as a Boolean.
        cmd = New DataGridCommand(CommandType.OpenRenameTagDialog, t)
        RaiseEvent SendCommand(cmd)
        result = Convert.ToBoolean(cmd.ReturnObj)
        If result Then
            ' On success, the upper-left selected cell is rewritten from the text of the tag's
            ' parser.
            GetUpperLeftSelectedCell().Value = t.Parser.ToString
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()

        RaiseCurrentTagChangedIfNecessary(False)

    End Sub


    Public Sub pageDirMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A listener returns a DataLayout whose Prolog and Epilog replace those of the layout
        ' manager's layout. No LayoutChanged is raised here.
        Dim cmd As DataGridCommand = New DataGridCommand(CommandType.PageDirective, Nothing)
        RaiseEvent SendCommand(cmd)
        If Not cmd.ReturnObj Is Nothing Then
            Me.LayoutManager.DataLayout.Prolog = CType(cmd.ReturnObj, DataLayout).Prolog
            Me.LayoutManager.DataLayout.Epilog = CType(cmd.ReturnObj, DataLayout).Epilog
        End If
        Refresh()
    End Sub

    Public Sub deleteMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Delete()
    End Sub

#End Region

#Region "Align Menu"

    ''' <summary>
    ''' Each alignment handler passes the whole selected region to the shared setter and raises
    ''' LayoutChanged only when the setter reports a change. The grid is repainted either way.
    ''' </summary>
    Public Sub alignLeftMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetTextAlignment(GetCellsInSelectedRegion(), TextAlignmentType.Left) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    Public Sub alignCenterMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetTextAlignment(GetCellsInSelectedRegion(), TextAlignmentType.Center) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    Public Sub alignRightMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetTextAlignment(GetCellsInSelectedRegion(), TextAlignmentType.Right) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    Public Sub alignJustifyMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetTextAlignment(GetCellsInSelectedRegion(), TextAlignmentType.Justify) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    ''' <summary>
    ''' The vertical handlers use SetVerticalAlignment with the same change-only notification.
    ''' </summary>
    Public Sub alignTopMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetVerticalAlignment(GetCellsInSelectedRegion(), _
                                    VerticalAlignmentType.Top) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    Public Sub alignMiddleMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetVerticalAlignment(GetCellsInSelectedRegion(), _
                                    VerticalAlignmentType.Middle) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

    Public Sub alignBottomMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Designer.CustomDataGrid.Utils.SetVerticalAlignment(GetCellsInSelectedRegion(), _
                                    VerticalAlignmentType.Bottom) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False), CurrentCell, FirstDisplayedCell))
        End If
        Refresh()
    End Sub

#End Region

#End Region

#Region "Others"

    ''' <summary>
    ''' A VB event can only be raised inside its declaring class, so this lets other code send a
    ''' DataGridCommand through SendCommand. The listener's reply arrives in cmd.ReturnObj.
    ''' </summary>
    Public Sub RaiseSendCommand(ByVal cmd As DataGridCommand)
        RaiseEvent SendCommand(cmd)
    End Sub

    ''' <summary>
    ''' Stores the delegate in _updateQuickEditorFunc, replacing any earlier one; passing Nothing
    ''' clears it.
    ''' </summary>
    Public Sub SetUpdateQuickEditorFunc(ByVal updateQuickEditorFunc As UpdateQuickEditorDelegate)
        _updateQuickEditorFunc = updateQuickEditorFunc
    End Sub

#End Region

End Class
