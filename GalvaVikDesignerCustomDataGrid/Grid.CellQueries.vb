Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports System.ComponentModel
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.CSharpUtilities
Imports GalvaVik.Designer.CustomDataGrid.GridLayout
Imports GalvaVik.CSharpUtilities.HTML
Imports ActiproSoftware.Expressions
Imports ActiproSoftware.SyntaxEditor.Addons.DotNet
Imports ActiproSoftware.SyntaxEditor.Addons.CSharp
Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports ASPXParser

Partial Public Class Grid
    Inherits System.Windows.Forms.DataGridView
    Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit

#Region "Section/Row/Column API"
    ''' <summary>
    ''' Returns the number of content rows, not section header row, in the given section
    ''' </summary>
    ''' <param name="sectionNum">section number</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSectionRowSize(ByVal sectionNum As Integer) As Integer
        'Find the section header row
        Dim currentSec As Integer = -1
        Dim row As Integer = 0
        ' If the first row is not a section header, the grid is treated as a single section, and
        ' every row counts as content.
        If GetCell(0, 0).IsSectionHeader Then
            ' Ends with row one past the sectionNum-th header (zero-based). For example, with
            ' headers at rows 0 and 4 and sectionNum 1, row ends at 5.
            While currentSec < sectionNum
                If GetCell(row, 0).IsSectionHeader Then
                    currentSec += 1
                End If
                row += 1
            End While
        Else
            Return RowCount
        End If
        'Now that we have found the section header row and the first content row
        'Find the # of content rows till the next section header row
        Dim count As Integer = 0
        ' Counting stops at the next header or past the last row, where GetRow returns Nothing.
        While Not GetRow(row) Is Nothing AndAlso _
              Not (GetCell(row, 0).IsSectionHeader)
            row += 1
            count += 1
        End While
        Return count
    End Function

    Public Function GetRowSections() As RowSectionType()
        Return _layoutMgr.RowSections
    End Function

    Public Function GetCellSection(ByVal cell As GridCell) As RowSectionType
        ' The index counts header rows from the top, so it lines up with RowSections only while
        ' header rows appear in the same order as that array.
        Dim index As Integer = GetSectionIndex(cell.RowIndex)
        Return _layoutMgr.RowSections(index)
    End Function

    Public Function GetSectionHeaderRow(ByVal section As RowSectionType) As GridRow
        For Each gridrow As GridRow In Rows
            If gridrow.IsSectionHeader AndAlso (GetRowSection(gridrow) = section) Then
                Return gridrow
            End If
        Next
        Return Nothing
    End Function

    Public Function GetRowSection(ByVal row As GridRow) As RowSectionType
        Return GetCellSection(row.Cells(0))
    End Function

    ''' <summary>
    ''' Return the index of the section that the row belongs to
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSectionIndex(ByVal rowIndex As Integer) As Integer
        Dim index As Integer = -1
        If Rows.Count = 0 OrElse Columns.Count = 0 Then
            Throw New Exception("Unable to determine cell section")
        Else
            ' With one section there may be no header rows, so the walk below is skipped.
            If _layoutMgr.RowSections.Length = 1 Then
                Return 0
            End If
        End If

        ' Rows above the first header keep index -1.
        For Each row As GridRow In Rows
            If row.IsSectionHeader Then
                index += 1
            End If
            If rowIndex = row.Index Then
                Return index
            End If
        Next
        Throw New Exception("Unable to determine cell section")
    End Function

    Public Function GetFirstSelectedCellLocation() As Point
        For row As Integer = 0 To Rows.Count - 1
            For col As Integer = 0 To Rows(row).Cells.Count - 1
                If CType(Rows(row).Cells(col), GridCell).Selected Then
                    Return New Point(col, row)
                End If
            Next
        Next
        ' Nothing for a Point structure is Point.Empty, which is (0,0).
        Return Nothing
    End Function

    Public Function GetRowsInSection(ByVal section As RowSectionType) As ArrayList
        Dim sectionRows As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            ' Collects only the first contiguous run of content rows for the section. The header
            ' row itself is excluded.
            If GetRowSection(row) = section AndAlso Not row.IsSectionHeader Then
                sectionRows.Add(row)
            ElseIf sectionRows.Count > 0 Then
                Exit For
            End If
        Next
        Return sectionRows
    End Function
#End Region 'End Section/Row/Column API

#Region "Drag and drop"
    Public Function GetColumnInsertIndexUnderMouse(ByVal hit As DataGridView.HitTestInfo, ByVal mousePos As Point) As Integer
        Dim col As GridColumn = GetColumn(hit.ColumnIndex)
        ' ColumnIndex is -1 or out of range when the hit is not over a column, for example on the
        ' row header.
        If col Is Nothing Then
            Return -1
        End If
        Dim colBounds As Rectangle = GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, False)
        Dim cellLoc As Integer = mousePos.X - colBounds.Left
        ' VB "/" divides as Double, so the test is exact. For a 81 px wide cell, 41 px from the
        ' left returns the next index and 40 px returns this one.
        If cellLoc > (colBounds.Width / 2) Then
            Return hit.ColumnIndex + 1
        End If
        Return hit.ColumnIndex
    End Function

    Public Function GetRowInsertIndexUnderMouse(ByVal hit As DataGridView.HitTestInfo, ByVal mousePos As Point) As Integer
        Dim row As GridRow = GetRow(hit.RowIndex)
        If row Is Nothing Then
            Return -1
        End If
        Dim rowBounds As Rectangle = GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, False)
        Dim cellLoc As Integer = mousePos.Y - rowBounds.Top
        ' Same rule as for columns: below the vertical midpoint inserts after this row.
        If cellLoc > (rowBounds.Height / 2) Then
            Return hit.RowIndex + 1
        End If
        Return hit.RowIndex
    End Function
#End Region 'Drag Drop Related

#Region "Cell/Rows/Column API"
    ''' <summary>
    ''' Given an area defined by starting column, starting row and the number of columns, and rows,
    ''' return all the cells that intersects with the user specified rectangle.  The only exception
    ''' is if all the cells that intersects with the user specified rectangle have burdered cells
    ''' outside of the user specified rectangle.  In that case, this routine should return the
    ''' smallest bordered rectangle that includes the user specified rectangle.  But there are 
    ''' exception to the exception.
    ''' 
    ''' Exception to exception: if the the smallest bordered rectangle is the same as the
    '''                          the smallest logical rectangle (spanned by cells), then we
    '''                          return the logical rectangle.  The purpose of not returning
    '''                          bordered cells if the logical rectangle is the same as the
    '''                          bordered cells is that we don't want style cells being added
    '''                          granularly when users want to apply formatting to the logical cells.
    ''' 
    '''                          One way to illustrate this point is to think in terms of fruit bowl and
    '''                          apple, orange and mango fruits.  Suppose selection is Granny Smith (apple)
    '''                          and all we have their the bowl is the apple and orange fruits.  In this 
    '''                          situation, even though all the selected cells are bordered, I should
    '''                          only return the apple cells as apple formatting is not within orange
    '''                          cells.
    ''' </summary>
    ''' <param name="fromCol"></param>
    ''' <param name="fromRow"></param>
    ''' <param name="numOfCol"></param>
    ''' <param name="numOfRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSpannedCells(ByVal fromCol As Integer, ByVal fromRow As Integer, _
                                    ByVal numOfCol As Integer, ByVal numOfRow As Integer) As ArrayList
        ' The bounds start at sentinels (1000 / -1), and the "to" values are exclusive. If every
        ' cell in the range is a section header or off the grid, they stay at the sentinels, both
        ' later loops are skipped and an empty list is returned. This assumes the grid has fewer
        ' than 1000 columns and rows.
        Dim fromSelCellCol As Integer = 1000
        Dim toSelCellCol As Integer = -1
        Dim fromSelCellRow As Integer = 1000
        Dim toSelCellRow As Integer = -1
        Dim borderRegionChanged As Boolean = False
        Dim returnCells As New ArrayList

        'row & col index values are relative to the grid's top-left origin
        '   0, 0, 1, 2      0, 1, 2, 2
        '   1, 0, 1, 2      0, 1, 2, 2
        '   2, 1, 2, 2      0, 1, 2, 2
        'Scan Range to determine the bounds of the section we intersects with the bordered range
        'Note: we only need to scan the specific range instead of the whole grid. The rationale for 
        '      scanning the whole grid is so that the smallest bordered region logic is gated by the
        '      border itself, and if there are cell overlap in the specified range, we can't make 
        '      the assumption that there is no other bordered cell that's outside of the user
        '      specified range.  For instance, if the user specified range is (1,1,2,2) and there
        '      is no cell overlap with the range (1,1,2,2) (if there is cell overlap, then other
        '      cells that overlap in the range would cover the range that the user initially
        '      selected, in that case we would want to return the logical boundary that contains
        '      the entire overlap), then we can assume there is no bordered cells outside the
        '      range.  However, if we expand the scan range to the entire grid, then the left most
        '      bordered region, right most, top most, bot most borderred region may be optiomal
        '      even though the code execution path does not lead us to the realization that
        '      there are cell overlap outside the range.
        Dim row As Integer
        ' Widens the box to cover the owner span of every cell touched. For example, a range
        ' holding only (row 2, col 1), owned by (1,1) with CellSpan 2 and RowSpan 2, gives cols
        ' 1..3 and rows 1..3, exclusive.
        For row = fromRow To fromRow + numOfRow - 1
            Dim col As Integer
            For col = fromCol To fromCol + numOfCol - 1
                Dim cell As GridCell = GetCell(row, col)
                If Not cell Is Nothing AndAlso Not cell.IsSectionHeader Then
                    If cell.SpannedBy.ColumnIndex < fromSelCellCol Then
                        fromSelCellCol = cell.SpannedBy.ColumnIndex
                    End If
                    If cell.SpannedBy.ColumnIndex + cell.SpannedBy.CellSpan > toSelCellCol Then
                        toSelCellCol = cell.SpannedBy.ColumnIndex + cell.SpannedBy.CellSpan
                    End If
                    If cell.SpannedBy.RowIndex < fromSelCellRow Then
                        fromSelCellRow = cell.SpannedBy.RowIndex
                    End If
                    If cell.SpannedBy.RowIndex + cell.SpannedBy.RowSpan > toSelCellRow Then
                        toSelCellRow = cell.SpannedBy.RowIndex + cell.SpannedBy.RowSpan
                    End If
                End If 'End if header tag
            Next col 'End for column
        Next row 'End for row
        'Scan the bounded region and build a list of cells that makes up the spanned cells
        '1. First Phase: Determine if there are cells that falls outside of the border.
        ' If there is, rescan the border with the change of border size and return those
        ' cells as selected cells
        '2. Second Phase: create an array list of cells that make up the region
        borderRegionChanged = False
        ' Inspects only the outer ring of the box, and only the border side that faces outward on
        ' each edge.
        For row = fromSelCellRow To toSelCellRow - 1
            Dim col As Integer
            For col = fromSelCellCol To toSelCellCol - 1
                Dim cell As GridCell = GetCell(row, col)
                If Not cell.IsSectionHeader Then
                    If row = fromSelCellRow AndAlso Not cell.Border.Top Then
                        borderRegionChanged = True
                    End If
                    If row = toSelCellRow - 1 AndAlso Not cell.Border.Bottom Then
                        borderRegionChanged = True
                    End If
                    If col = fromSelCellCol AndAlso Not cell.Border.Left Then
                        borderRegionChanged = True
                    End If
                    If col = toSelCellCol - 1 AndAlso Not cell.Border.Right Then
                        borderRegionChanged = True
                    End If
                End If
            Next
        Next
        ' Recurses with the enlarged rectangle. The new scan covers every cell of the old one, so
        ' the bounds can only grow between passes. Only a box whose edge cells all carry an outer
        ' border is returned without another pass.
        If borderRegionChanged Then
            Return GetSpannedCells(fromSelCellCol, fromSelCellRow, _
                                   toSelCellCol - fromSelCellCol, _
                                   toSelCellRow - fromSelCellRow)
        End If
        ' Header cells inside the box are dropped, so the result can hold fewer cells than the box
        ' area.
        For row = fromSelCellRow To toSelCellRow - 1
            Dim col As Integer
            For col = fromSelCellCol To toSelCellCol - 1
                Dim cell As GridCell = GetCell(row, col)
                If Not cell.IsSectionHeader Then
                    returnCells.Add(cell)
                End If
            Next
        Next
        Return returnCells
    End Function

    Public Function GetSpannedColumns(ByVal fromCol As Integer, ByVal numOfCol As Integer) As ArrayList
        ' Scans every row, so a span reaching in from any row widens the column set. Columns come
        ' back in Columns order, each at most once.
        Dim cells As ArrayList = GetSpannedCells(fromCol, 0, numOfCol, RowCount)
        Dim columns As New ArrayList
        For Each column As GridColumn In Me.Columns
            For Each cell As GridCell In cells
                If cell.ColumnIndex = column.Index Then
                    columns.Add(column)
                    Exit For
                End If
            Next
        Next
        Return columns
    End Function

    Public Function GetSpannedRows(ByVal fromRow As Integer, ByVal numOfRow As Integer) As ArrayList
        ' Scans every column. Rows come back in Rows order, each at most once.
        Dim cells As ArrayList = GetSpannedCells(0, fromRow, ColumnCount, numOfRow)
        Dim rows As New ArrayList
        For Each gridRow As GridRow In Me.Rows
            For Each cell As GridCell In cells
                If cell.RowIndex = gridRow.Index Then
                    rows.Add(gridRow)
                    Exit For
                End If
            Next
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Get all the individually selected cells (and not the spanned logical cells.)
    ''' 
    ''' If there are individually selected cells (cells selected by the user, likely
    ''' by clicking and dragging), then return all those selected cells.  If there are
    ''' no explicitly selected cells, but there are rows that are selected, then those
    ''' selected rows are returned.  Similarly, if there are no rows selected but there
    ''' are columns selected instead, then all the cells that makes up the selected
    ''' columns are returned.
    ''' 
    ''' If there are no explicitly selected cells (cells that are not part of a
    ''' selected column or row), but there are selected rows then all the cells
    ''' in the rows will be returned. Likewise, if and only if there are no cells
    ''' individually selected and no rows selected will selected columns (and
    ''' their cells) be returned.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCellsInSelectedRegion() As ArrayList
        Dim cells As ArrayList = GetSelectedCells()
        Dim selColumns As ArrayList
        Dim selRows As ArrayList = GetSelectedRows()
        selColumns = GetSelectedColumns()
        ' Individually selected cells take precedence over selected rows, and selected rows take
        ' precedence over selected columns. Column cells are returned without section headers,
        ' while row cells include them.
        If cells.Count > 0 Then
            Return cells
        End If
        If selRows.Count > 0 Then
            Return GetCellsInSelectedRows()
        End If
        If selColumns.Count > 0 Then
            Return GetCellsInSelectedColumns(False)
        End If
        Return New ArrayList
    End Function

    Public Function GetSelectedCells() As ArrayList
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            For Each cell As GridCell In row.Cells
                If cell.Selected Then
                    cells.Add(cell)
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetFirstSelectedCell() As GridCell
        For Each row As GridRow In Rows
            For Each cell As GridCell In row.Cells
                If cell.Selected Then
                    Return cell
                End If
            Next
        Next
        Return Nothing
    End Function

    Public Function GetSelectedSpannedCells() As ArrayList
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            For Each cell As GridCell In row.Cells
                If cell.Selected _
                  AndAlso cell.SpannedBy Is cell Then
                    cells.Add(cell)
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetTagsInSelectedRows() As ArrayList
        Dim tags As ArrayList = New ArrayList
        For Each row As GridRow In GetSelectedRows()
            ' Cells of every selected row are gathered in row order, so a tag can appear more than
            ' once if a cell is reached through several rows.
            For Each cell As GridCell In row.GetCells
                tags.AddRange(cell.TagsWithIdentifiers)
            Next
        Next
        Return tags
    End Function

    Public Function GetTagsInSelectedColumns() As ArrayList
        Dim tags As ArrayList = New ArrayList
        For Each column As GridColumn In GetSelectedColumns()
            For Each cell As GridCell In column.GetCells
                tags.AddRange(cell.TagsWithIdentifiers)
            Next
        Next
        Return tags
    End Function

    Public Function GetTagsInSelectedCells() As ArrayList
        Dim tags As ArrayList = New ArrayList
        For Each cell As GridCell In GetSelectedCells()
            tags.AddRange(cell.TagsWithIdentifiers)
        Next
        Return tags
    End Function

    Public Function GetSelectedTag() As Parser.Tag
        For Each row As GridRow In Rows
            For Each cell As GridCell In row.Cells
                ' Returns the selected tag of the first cell, in row-major order, that has one.
                If cell.HasSelectedTags Then
                    Return cell.GetSelectedTag
                End If
            Next
        Next
        Return Nothing
    End Function

    Public Function GetSelectedColumns() As ArrayList
        Dim columns As ArrayList = New ArrayList
        For Each column As GridColumn In Me.Columns
            If column.Selected Then
                columns.Add(column)
            End If
        Next
        Return columns
    End Function

    Public Function GetSelectedRows() As ArrayList
        Dim rows As ArrayList = New ArrayList
        For Each row As GridRow In Me.Rows
            If row.Selected Then
                rows.Add(row)
            End If
        Next
        Return rows
    End Function

    Public Function GetCellsInSelectedRows() As ArrayList
        Dim rows As ArrayList = GetSelectedRows()
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In rows
            For Each column As GridColumn In Columns
                cells.Add(GetCell(row.Index, column.Index))
            Next
        Next
        Return cells
    End Function

    Public Function GetSpannedCellsInSelectedRows() As ArrayList
        Dim rows As ArrayList = GetSelectedRows()
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In rows
            For Each column As GridColumn In Columns
                Dim gridCell As GridCell = GetCell(row.Index, column.Index)
                ' Keeps span owners only. Unlike GetCellsInSelectedColumns, this does not filter
                ' header cells.
                If gridCell.SpannedBy Is gridCell Then
                    cells.Add(gridCell)
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetSelectedLeftColumn() As GridColumn
        ' GetSelectedColumns returns columns in Columns collection order, so the first entry is
        ' the lowest Index, not necessarily the leftmost displayed column.
        Dim columns As ArrayList = GetSelectedColumns()
        If columns.Count > 0 Then
            Return CType(columns(0), GridColumn)
        End If
        Return Nothing
    End Function

    Public Function GetSelectedRightColumn() As GridColumn
        Dim columns As ArrayList = GetSelectedColumns()
        If columns.Count > 0 Then
            Return CType(columns(columns.Count - 1), GridColumn)
        End If
        Return Nothing
    End Function

    Public Function GetSelectedTopRow() As GridRow
        ' Rows come back in Rows order, so the first entry is the lowest index.
        Dim rows As ArrayList = GetSelectedRows()
        If rows.Count > 0 Then
            Return CType(rows(0), GridRow)
        End If
        Return Nothing
    End Function

    Public Function GetSelectedBottomRow() As GridRow
        Dim rows As ArrayList = GetSelectedRows()
        If rows.Count > 0 Then
            Return CType(rows(rows.Count - 1), GridRow)
        End If
        Return Nothing
    End Function

    Public Function GetCellsInSelectedColumns(Optional ByVal includeSectionHeader As Boolean = True) As ArrayList
        Dim columns As ArrayList = GetSelectedColumns()
        Dim cells As ArrayList = New ArrayList
        ' Rows form the outer loop, so the cells come back row by row, not column by column.
        For Each row As GridRow In Rows
            For Each column As GridColumn In columns
                Dim cell As GridCell = GetCell(row.Index, column.Index)
                If includeSectionHeader Then
                    cells.Add(GetCell(row.Index, column.Index))
                Else
                    If Not cell.IsSectionHeader Then
                        cells.Add(GetCell(row.Index, column.Index))
                    End If
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetSpannedCellsInSelectedColumns() As ArrayList
        Dim columns As ArrayList = GetSelectedColumns()
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            For Each column As GridColumn In columns
                Dim cell As GridCell = GetCell(row.Index, column.Index)
                ' Span owners outside headers only, in row-major order.
                If Not cell.IsSectionHeader AndAlso cell.SpannedBy Is cell Then
                    cells.Add(GetCell(row.Index, column.Index))
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetUpperLeftSelectedCell() As GridCell
        Dim cells As ArrayList = GetSelectedCells()
        Return GetUpperLeftCell(cells)
    End Function

    Public Function GetUpperRightSelectedCell() As GridCell
        Dim cells As ArrayList = GetSelectedCells()
        Return GetUpperRightCell(cells)
    End Function

    Public Function GetLowerLeftSelectedCell() As GridCell
        Dim cells As ArrayList = GetSelectedCells()
        Return GetLowerLeftCell(cells)
    End Function

    Public Function GetLowerRightSelectedCell() As GridCell
        Dim cells As ArrayList = GetSelectedCells()
        Return GetLowerRightCell(cells)
    End Function

    ''' <summary>
    ''' Row and column are minimised separately, so the returned cell may not be in the list. On an
    ''' empty list the sentinels fall outside the grid, and GetCell returns Nothing.
    ''' </summary>
    Private Function GetUpperLeftCell(ByVal cells As ArrayList) As GridCell
        Dim colNum As Integer = 100000
        Dim rowNum As Integer = 100000
        For Each c As GridCell In cells
            If c.RowIndex < rowNum Then
                rowNum = c.RowIndex
            End If
            If c.ColumnIndex < colNum Then
                colNum = c.ColumnIndex
            End If
        Next
        Return GetCell(rowNum, colNum)
    End Function

    ''' <summary>
    ''' Minimum row with maximum column, each found separately. An empty list yields (100000, -1),
    ''' which is Nothing.
    ''' </summary>
    Private Function GetUpperRightCell(ByVal cells As ArrayList) As GridCell
        Dim colNum As Integer = -1
        Dim rowNum As Integer = 100000
        For Each c As GridCell In cells
            If c.RowIndex < rowNum Then
                rowNum = c.RowIndex
            End If
            If c.ColumnIndex > colNum Then
                colNum = c.ColumnIndex
            End If
        Next
        Return GetCell(rowNum, colNum)
    End Function

    ''' <summary>
    ''' Maximum row with minimum column, each found separately. An empty list yields (-1, 100000),
    ''' which is Nothing.
    ''' </summary>
    Private Function GetLowerLeftCell(ByVal cells As ArrayList) As GridCell
        Dim colNum As Integer = 100000
        Dim rowNum As Integer = -1
        For Each c As GridCell In cells
            If c.RowIndex > rowNum Then
                rowNum = c.RowIndex
            End If
            If c.ColumnIndex < colNum Then
                colNum = c.ColumnIndex
            End If
        Next
        Return GetCell(rowNum, colNum)
    End Function

    ''' <summary>
    ''' Maximum row and column, each found separately. An empty list leaves both at -100000, which
    ''' is Nothing.
    ''' </summary>
    Private Function GetLowerRightCell(ByVal cells As ArrayList) As GridCell
        Dim colNum As Integer = -100000
        Dim rowNum As Integer = -100000
        For Each c As GridCell In cells
            If c.RowIndex > rowNum Then
                rowNum = c.RowIndex
            End If
            If c.ColumnIndex > colNum Then
                colNum = c.ColumnIndex
            End If
        Next
        Return GetCell(rowNum, colNum)
    End Function

    ''' <summary>
    ''' Returns one inner ArrayList per row that has a selected cell. Rows without a selected cell
    ''' are left out.
    ''' </summary>
    Public Function GetSelectedCellsInRowAndCol() As ArrayList
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            Dim cols As ArrayList = New ArrayList
            For Each cell As GridCell In row.Cells
                If cell.Selected Then
                    cols.Add(cell)
                End If
            Next
            If cols.Count > 0 Then
                cells.Add(cols)
            End If
        Next
        Return cells
    End Function

    ''' <summary>
    ''' Given the first col and row index, returns the specific number of columns from that column, the specified number of rows in order of row then column
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="colIndex"></param>
    ''' <param name="rowCount"></param>
    ''' <param name="colCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCellsInRowAndCol(ByVal rowIndex As Integer, ByVal colIndex As Integer, _
                                        ByVal rowCount As Integer, ByVal colCount As Integer) As ArrayList

        ' Returns one inner ArrayList per row that intersects the region. A region partly off the
        ' grid is clipped, not rejected.
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            Dim cols As ArrayList = New ArrayList
            For Each cell As GridCell In row.Cells
                If cell.RowIndex >= rowIndex AndAlso cell.RowIndex < rowIndex + rowCount _
                AndAlso cell.ColumnIndex >= colIndex AndAlso cell.ColumnIndex < colIndex + colCount Then
                    cols.Add(cell)
                End If
            Next
            If cols.Count > 0 Then
                cells.Add(cols)
            End If
        Next
        Return cells
    End Function

    Public Function GetTagForContextMenu() As Parser.Tag
        'The tag to suggest if normal context menu selection is either:
        'a) a selected cell tag 
        '       if no cell tag is selected but a single cell is selected, then the tag in that cell
        '       if multiple spanned cells are selected, then there is no tag to suggest
        If HasSelectedTag(Nothing) Then
            Return GetSelectedTag()
        End If

        Dim selCells As ArrayList = GetSelectedCells()
        If selCells.Count = 0 Then
            Return Nothing
        End If
        ' Selection is read row-major, so the first cell is the top-left one. A tag is suggested
        ' only when that cell owns the span covering every selected cell.
        Dim cell As GridCell = CType(selCells(0), GridCell)
        For Each sel As GridCell In selCells
            If Not sel.SpannedBy Is cell Then
                Return Nothing
            End If
        Next
        ' Only an unambiguous single displayed tag is suggested.
        If cell.GetDisplayedTag.Length = 1 Then
            Return cell.GetDisplayedTag()(0)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetDoubleClickProcessTag() As Parser.Tag
        If GetCell(_selectStartInfo) Is Nothing Then
            Return Nothing
        End If
        ' Works on the span owner of the cell where the selection started, not the clicked cell
        ' itself.
        Dim cell As GridCell = GetCell(_selectStartInfo).SpannedBy
        If Not cell.IsSectionHeader Then
            Dim tags As Parser.Tag() = cell.TagsWithIdentifiers()
            ' A single tag is returned outright. With several tags, one must already be selected.
            If tags.Length = 1 Then
                Return tags(0)
            ElseIf cell.HasSelectedTags Then
                Return cell.GetSelectedTag()
            End If
        End If
        Return Nothing
    End Function

    Public Function GetCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As GridCell
        ' Out-of-range indexes return Nothing rather than throwing. GetSectionRowSize and the
        ' corner lookups rely on this.
        If rowIndex >= 0 AndAlso rowIndex < RowCount AndAlso colIndex >= 0 AndAlso colIndex < ColumnCount Then
            Return CType(Rows(rowIndex).Cells(colIndex), GridCell)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a list of cells that fall within the given region
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="colIndex"></param>
    ''' <param name="rowCount"></param>
    ''' <param name="colCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCells(ByVal rowIndex As Integer, ByVal colIndex As Integer, _
                                ByVal rowCount As Integer, ByVal colCount As Integer) As ArrayList
        ' Walks the whole grid rather than indexing the region, so any part of the region outside
        ' the grid is ignored.
        Dim cells As ArrayList = New ArrayList
        For Each row As GridRow In Rows
            For Each cell As GridCell In row.Cells
                If cell.RowIndex >= rowIndex AndAlso cell.ColumnIndex >= colIndex _
                AndAlso cell.RowIndex < rowIndex + rowCount AndAlso cell.ColumnIndex < colIndex + colCount Then
                    cells.Add(cell)
                End If
            Next
        Next
        Return cells
    End Function

    Public Function GetColumn(ByVal colIndex As Integer) As GridColumn
        If colIndex >= 0 AndAlso colIndex < ColumnCount Then
            Return CType(Columns(colIndex), GridColumn)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetColumns(ByVal colIndex As Integer, ByVal colCount As Integer) As ArrayList
        Dim cols As New ArrayList
        For i As Integer = colIndex To colIndex + colCount - 1
            If i >= 0 AndAlso i < ColumnCount Then
                cols.Add(Columns(i))
            End If
        Next
        Return cols
    End Function

    Public Function GetRow(ByVal rowIndex As Integer) As GridRow
        If rowIndex >= 0 AndAlso rowIndex < RowCount Then
            Return CType(Rows(rowIndex), GridRow)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetRows(ByVal rowIndex As Integer, ByVal rowCount As Integer) As ArrayList
        Dim rows As New ArrayList
        For i As Integer = rowIndex To rowIndex + rowCount - 1
            If i >= 0 AndAlso i < Me.RowCount Then
                rows.Add(Me.Rows(i))
            End If
        Next
        Return rows
    End Function

    Public Function GetCell(ByVal hit As DataGridView.HitTestInfo) As GridCell
        If hit Is Nothing Then
            Return Nothing
        End If
        ' A hit outside the cell area carries index -1, which GetCell maps to Nothing.
        Return GetCell(hit.RowIndex, hit.ColumnIndex)
    End Function
#End Region 'End Cell/Column/Row related

End Class
