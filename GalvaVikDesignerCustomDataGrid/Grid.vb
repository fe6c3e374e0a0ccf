Imports System.ComponentModel
Imports System.Web.UI
Imports GalvaVik.Layout
Imports GalvaVik.Field
Imports GalvaVik.Designer
Imports Parser = ASPXParser
Imports GalvaVik.SyntaxEditor
Imports GalvaVik.Designer.AttributeEditor

Partial Public Class Grid
    Inherits DataGridView
    Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit

#Region "Data members"
    Private _selectStartInfo As HitTestInfo = Nothing
    Private _autoScrollPoint As Point = Nothing
    Private _autoScrollCounter As Integer
    Private _rightMouseDownInfo As HitTestInfo = Nothing
    Private _rightMouseDownTag As Parser.Tag = Nothing
    Private _rightMouseDownPoint As Point = Nothing
    Private _draggedGenTagName As String
    Private _layoutMgr As BaseLayout
    Private _panelName As String
    Private _graphics As Graphics
    Private _scrollPosition As Integer
    Private _tableAttributes() As AttributeType

    Private components As IContainer
    Private _draggingCellOffset As New Point()
    Private _dragDropColInfo As DragDropColumnInfo
    Private _dragDropRowInfo As DragDropRowInfo
    Private _dragDropCellInfo As DragDropCellInfo
    Private _movingTag As Boolean = False
    Private _collapseSelectionOnMouseUp As Boolean = False
    Private _stopResetCurrentCell As Boolean = False
    Private _updateQuickEditorFunc As UpdateQuickEditorDelegate
    Private _htmlAttributeDlg As HTMLAttributeDialog

    Private _rows As ArrayList

    Private cellMenu As CellMenu
    Private sectionHeaderMenu As SectionHeaderMenu
    Private columnHeaderMenu As ColumnHeaderMenu
    Private rowHeaderMenu As RowHeaderMenu
#End Region

    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        Me.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None

        Me.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        Me.BackgroundColor = System.Drawing.Color.White
        Me.EnableHeadersVisualStyles = False
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public Sub New()
        InitializeComponent()
        _graphics = CreateGraphics()
    End Sub

    Public Sub Initialize(ByVal layoutMgr As BaseLayout, ByVal position As Position)
        _layoutMgr = layoutMgr
        _currentTagId = ""

        cellMenu = New CellMenu(Me)
        sectionHeaderMenu = New SectionHeaderMenu(Me)
        columnHeaderMenu = New ColumnHeaderMenu(Me)
        rowHeaderMenu = New RowHeaderMenu(Me)

        ' A stored layout is used only if its first row holds at least one cell. Otherwise the
        ' layout manager's prototype is loaded and the first cell is auto-selected.
        If Not layoutMgr.DataLayout Is Nothing AndAlso layoutMgr.DataLayout.Row IsNot Nothing AndAlso layoutMgr.DataLayout.Row.Length > 0 AndAlso layoutMgr.DataLayout.Row(0).Cell.Length > 0 Then
            LoadLayout(layoutMgr.DataLayout, False)
            _tableAttributes = AttributeType.Clone(layoutMgr.DataLayout.TableAttributes)
        Else
            LoadLayout(layoutMgr.GetPrototype, True)
            _tableAttributes = CType(New ArrayList().ToArray(GetType(AttributeType)), AttributeType())
        End If

        If Not position Is Nothing AndAlso position.UpperRow <> -1 AndAlso position.LeftColumn <> -1 Then
            ' The grid grows to at least SelectedRow + 1 rows and SelectedColumn + 1 columns,
            ' so a saved selection at row 30 needs 31 rows. A selection of -1 asks for no
            ' growth.
            EnsureMinSize(position.SelectedRow + 1, position.SelectedColumn + 1)

            Dim selectedCell As GridCell
            Dim upperLeftCell As GridCell = GetCell(position.UpperRow, position.LeftColumn)
            FirstDisplayedCell = upperLeftCell
            selectedCell = GetCell(position.SelectedRow, position.SelectedColumn)
            If position.SelectedRow = -1 OrElse position.SelectedColumn = -1 Then
                selectedCell = upperLeftCell
            End If

            ' A section header is not a selectable field cell, so the selection moves to the
            ' cell directly below it.
            If selectedCell.IsSectionHeader Then
                selectedCell = GetCell(selectedCell.RowIndex + 1, selectedCell.ColumnIndex)
            End If

            SetSpannedCellSelected(selectedCell.ColumnIndex, selectedCell.RowIndex, selectedCell.CellSpan, selectedCell.RowSpan)
            CurrentCell = selectedCell
        Else
            FirstDisplayedScrollingColumnIndex = layoutMgr.GetDefaultSelectedColumnIndex
            Dim defaultCell As GridCell = GetCell(GetFirstCellInSection(0).RowIndex, FirstDisplayedScrollingColumnIndex)
            SetSpannedCellSelected(defaultCell.ColumnIndex, defaultCell.RowIndex, defaultCell.CellSpan, defaultCell.RowSpan)
            CurrentCell = defaultCell
        End If
        ' The drag start point is set to the current cell's top-left corner, so a drag that
        ' begins without a new mouse-down starts from this cell.
        _selectStartInfo = HitTest(GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).X, _
                          GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).Y)
        RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    Private Shadows Sub LoadLayout(ByVal layout As DataLayout, Optional ByVal autoSelectFirstCell As Boolean = True)

        SuspendLayout()
        CurrentCell = Nothing
        Columns.Clear()
        ' Scroll bars stay hidden while rows and columns are rebuilt and are restored once the
        ' minimum size has been reached.
        ScrollBars = ScrollBars.None
        ' Rows are inserted while virtual mode is on. It is switched off again before the
        ' cells are filled from the layout.
        VirtualMode = True
        _selectStartInfo = Nothing ' Otherwise the  CurrentCellChanged event will be fired after the HitTestInfo is set
        _rightMouseDownInfo = Nothing
        _rightMouseDownTag = Nothing
        _rightMouseDownPoint = Nothing
        _draggedGenTagName = Nothing
        _currentTagId = ""

        Dim rowidx As Integer = 1
        InitializeCols(layout)

        Dim headerText As String
        For Each section As RowSectionType In _layoutMgr.RowSections
            headerText = _layoutMgr.GetSectionHeaderText(section)
            If headerText <> "" Then
                InsertSectionHeader(headerText)
            End If
            If layout.GetRowsByType(section).Length > 0 Then
                InitializeRows(layout, section, rowidx)
            Else
                ' A section with no rows in the layout still gets one empty row, so every
                ' section can be dropped into.
                InsertRowBelow(RowCount, 1)
            End If
        Next

        VirtualMode = False
        For Each section As RowSectionType In _layoutMgr.RowSections
            InitializeGridCells(layout, section, rowidx)
        Next

        ' Columns are ensured first, so the first-cell selection below always has at least 20
        ' columns. Rows are padded to 20 only afterwards.
        EnsureMinSize(0, 20)
        Focus()

        If autoSelectFirstCell Then
            CurrentCell = Nothing
            If RowCount > 0 AndAlso ColumnCount > 0 Then
                CurrentCell = GetFirstCellInSection(0)
                SetSpannedCellSelected(CurrentCell.ColumnIndex, CurrentCell.RowIndex, 1, 1)
                _selectStartInfo = HitTest(GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).X, _
                GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).Y)
            End If
        End If

        ' The row header is as wide as four "Z" characters in its font plus 14 pixels. If the
        ' text measures 40 pixels, the header is 54 pixels wide.
        RowHeadersWidth = Convert.ToInt32(_graphics.MeasureString("ZZZZ", RowHeaderCell.Font).Width) + 14

        EnsureMinSize(20, 0)
        ScrollBars = ScrollBars.Both

        RaiseCurrentTagChangedIfNecessary(True)

        ResumeLayout(False)

        Focus()
    End Sub

    Public Sub EnsureMinSize(ByVal rowSize As Integer, ByVal colSize As Integer)
        ' Make sure the layout meets the min. size requirement
        If ColumnCount < colSize Then
            InsertColRight(ColumnCount, colSize - ColumnCount)
        End If
        If RowCount < rowSize Then
            InsertRowBelow(RowCount, rowSize - RowCount)
        End If
    End Sub

    Public Sub EnsureMinSize(ByVal section As RowSectionType, ByVal rowSize As Integer, ByVal colSize As Integer)
        ' Make sure the layout meets the min. size requirement
        If ColumnCount < colSize Then
            InsertColRight(ColumnCount, colSize - ColumnCount)
        End If
        Dim sectionRows As ArrayList = GetRowsInSection(section)
        If sectionRows.Count < rowSize Then
            Dim newRowsCount As Integer = rowSize - sectionRows.Count
            ' An empty section gets its new rows directly under its header row. Otherwise they
            ' go after the section's last row.
            If sectionRows.Count = 0 Then
                Dim row As GridRow = GetSectionHeaderRow(section)
                InsertRowBelow(row.Index + 1, newRowsCount)
            Else
                Dim row As GridRow = CType(sectionRows(sectionRows.Count - 1), GridRow)
                InsertRowBelow(row.Index + 1, newRowsCount)
            End If
        End If
    End Sub

#Region "Events"

    ' To tell the datagrid inform the DF that a certain tag needs to be moved
    Public Event RemoveFromGrid As RemoveFromGridEventHandler ' the Boolean property of e is not used
    Public Event NewControlDropping As NewControlDroppingEventHandler ' to check whether a specific control can be added e.Cancel = True means "NO"
    Public Event ExistingControlDragAndMoved As ExistingControlDragAndMovedEventHandler ' to check whether a specific control can be dragged and moved
    Public Event LayoutChanged As LayoutChangedEventHandler
    Public Event SendCommand As SendCommandEventHandler

    ' Raised when the current tag has changed since last time 
    Public Event CurrentTagChanged As CurrentTagChangedEventHandler
    ' Raised every time the cell member data is changed. 
    Public Event CellChanged As CellChangedEventHandler


#End Region

    Private _currentTagId As String = ""

    ''' <summary>
    ''' Column widths and row heights are recalculated from the cell contents before the base
    ''' class repaints.
    ''' </summary>
    Public Overrides Sub Refresh()
        Dim column As GridColumn
        Dim row As GridRow
        For Each column In Columns
            column.UpdateColumnWidth()
        Next
        For Each row In Rows
            row.UpdateRowHeight()
        Next
        MyBase.Refresh()
    End Sub

    Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
        ' Focus is taken before the address changes. Because Focus clears the flag again
        ' before returning, the check below only affects calls made from inside the base
        ' Focus.
        If Not Me.Focused Then
            Focus()
        End If
        ' While Focus is running, the requested address is replaced with the current cell's
        ' own address (or refused when there is none, as Mono reads the requested row once
        ' the call succeeds), so gaining focus never changes the selection.
        If _stopResetCurrentCell Then
            If CurrentCell Is Nothing Then
                Return False
            Else
                columnIndex = CurrentCell.ColumnIndex
                rowIndex = CurrentCell.RowIndex
            End If
        End If
        Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
    End Function

    Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
        MyBase.OnCurrentCellChanged(e)
        ' LoadLayout clears _selectStartInfo first, so only a current cell picked on a loaded grid
        ' is reported.
        If Not _selectStartInfo Is Nothing Then
            RaiseEvent CellChanged()
        End If
    End Sub

    Public Shadows Sub Focus()
        If Not Me.Focused Then
            ' The flag is raised only around the base Focus call, so any current-cell change
            ' that focusing triggers is pinned to the existing cell instead of moving the
            ' selection.
            _stopResetCurrentCell = True
            MyBase.Focus()
            _stopResetCurrentCell = False
        End If
    End Sub

    Public Function VersionConflictPageRecreateContinue() As Boolean
        Dim menuItem As New ToolStripMenuItem()
    End Function

    ''' <summary>
    ''' A left press selects what is under the mouse (see SelectUnderMouse), Shift extending the
    ''' selection from its start. A press inside a selection of several cells, rows or columns keeps
    ''' it for the drag that OnMouseMove starts, and the mouse-up narrows it if no drag came. A right
    ''' press records what is under the mouse for the menu handlers, selecting it first when it is
    ''' not selected, and the mouse-up shows the menu for it.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Edits still pending in the cell editor go into their cell before the press acts on it.
        If Not _updateQuickEditorFunc Is Nothing Then
            _updateQuickEditorFunc(True)
        End If
        ' Mono's DataGridView moves the current cell on a press of any button, so only the left
        ' one goes to it; a right press leaves the current cell alone.
        If e.Button = MouseButtons.Left Then
            MyBase.OnMouseDown(e)
        End If
        Dim hitInfo As HitTestInfo = HitTest(e.X, e.Y)
        Dim tagUnderMouse As Parser.Tag = Nothing
        If Not GetCell(hitInfo) Is Nothing Then
            tagUnderMouse = GetCell(hitInfo).GetTagUnderMouse(e.Location)
        End If
        _collapseSelectionOnMouseUp = False
        If e.Button = MouseButtons.Right Then
            _rightMouseDownInfo = hitInfo
            _rightMouseDownPoint = e.Location
            ' The menus act on the selection. A tag pressed in a single selected cell becomes its
            ' selected tag, as with the left button.
            If Not IsSelectedUnderMouse(hitInfo) OrElse (Not tagUnderMouse Is Nothing AndAlso Not IsMultipleCellSelected()) Then
                SelectUnderMouse(hitInfo, e.Location, False)
            End If
        ElseIf e.Button = MouseButtons.Left Then
            If Not IsShiftKeyDown() AndAlso tagUnderMouse Is Nothing AndAlso IsSelectedUnderMouse(hitInfo) AndAlso _
                    (IsMultipleCellSelected() OrElse GetSelectedRows().Count > 1 OrElse GetSelectedColumns().Count > 1) Then
                _selectStartInfo = hitInfo
                _draggedGenTagName = Nothing
                _collapseSelectionOnMouseUp = True
            Else
                SelectUnderMouse(hitInfo, e.Location, IsShiftKeyDown())
            End If
            ' Row offset in X and column offset in Y of the pressed cell from the top-left selected
            ' cell, where a dragged block is taken from.
            Dim upperLeftCell As GridCell = GetUpperLeftSelectedCell()
            If Not GetCell(hitInfo) Is Nothing AndAlso Not upperLeftCell Is Nothing Then
                _draggingCellOffset = New Point(hitInfo.RowIndex - upperLeftCell.RowIndex, hitInfo.ColumnIndex - upperLeftCell.ColumnIndex)
            End If
        End If
        Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button = MouseButtons.Left AndAlso _collapseSelectionOnMouseUp Then
            _collapseSelectionOnMouseUp = False
            SelectUnderMouse(_selectStartInfo, e.Location, False)
            Refresh()
            RaiseCurrentTagChangedIfNecessary(False)
        ElseIf e.Button = MouseButtons.Right AndAlso Not _rightMouseDownInfo Is Nothing Then
            ' A section header row, its header included, has its own menu.
            Dim menu As ContextMenuStrip = Nothing
            Dim row As GridRow = GetRow(_rightMouseDownInfo.RowIndex)
            If Not row Is Nothing AndAlso row.IsSectionHeader Then
                menu = sectionHeaderMenu
            ElseIf Not GetCell(_rightMouseDownInfo) Is Nothing Then
                menu = cellMenu
            ElseIf Not GetRowHeaderCell(_rightMouseDownInfo) Is Nothing Then
                menu = rowHeaderMenu
            ElseIf Not GetColumnHeaderCell(_rightMouseDownInfo) Is Nothing Then
                menu = columnHeaderMenu
            End If
            If Not menu Is Nothing Then
                menu.Show(Me, _rightMouseDownPoint)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when what the hit is on is selected: a cell by itself (not through its row or column),
    ''' a row or column header by its row or column.
    ''' </summary>
    Private Function IsSelectedUnderMouse(ByVal hitInfo As HitTestInfo) As Boolean
        If Not GetCell(hitInfo) Is Nothing Then
            Return GetCell(hitInfo).Selected
        ElseIf Not GetRowHeaderCell(hitInfo) Is Nothing Then
            Return GetRow(hitInfo.RowIndex).Selected
        ElseIf Not GetColumnHeaderCell(hitInfo) Is Nothing Then
            Return GetColumn(hitInfo.ColumnIndex).Selected
        End If
        Return False
    End Function

    ''' <summary>
    ''' A cell selects its whole merged area, becomes current through the cell owning the area and
    ''' selects the tag under the mouse in it (none on its blank part). A row or column header
    ''' selects its row or column. With extend, the cells, rows or columns from the selection start
    ''' to the hit are selected instead (a pressed cell still becoming current) and the start stays,
    ''' unless they would cross a section header. A section header row, cell or header, selects
    ''' nothing and only its cell becomes current. The corner and the empty area select nothing.
    ''' </summary>
    Private Sub SelectUnderMouse(ByVal hitInfo As HitTestInfo, ByVal mousePos As Point, ByVal extend As Boolean)
        Dim cell As GridCell = GetCell(hitInfo)
        Dim startInfo As HitTestInfo = _selectStartInfo
        Dim topIndex, count As Integer
        _draggedGenTagName = Nothing
        If Not GetRow(hitInfo.RowIndex) Is Nothing AndAlso GetRow(hitInfo.RowIndex).IsSectionHeader Then
            ClearAllSelection()
            CurrentCell = GetCell(hitInfo.RowIndex, Math.Max(hitInfo.ColumnIndex, FirstDisplayedScrollingColumnIndex))
            ' Nothing is dragged from a section header.
            _selectStartInfo = Nothing
            Return
        ElseIf Not cell Is Nothing Then
            If extend AndAlso Not GetCell(startInfo) Is Nothing Then
                topIndex = Math.Min(startInfo.RowIndex, hitInfo.RowIndex)
                count = Math.Abs(startInfo.RowIndex - hitInfo.RowIndex) + 1
                If Not HasSectionHeader(topIndex, count) Then
                    SetSpannedCellSelected(Math.Min(startInfo.ColumnIndex, hitInfo.ColumnIndex), topIndex, _
                                           Math.Abs(startInfo.ColumnIndex - hitInfo.ColumnIndex) + 1, count)
                    CurrentCell = cell.SpannedBy
                    Return
                End If
            End If
            Dim owner As GridCell = cell.SpannedBy
            SetSpannedCellSelected(owner.ColumnIndex, owner.RowIndex, owner.CellSpan, owner.RowSpan)
            CurrentCell = owner
            Dim tagIndex As Integer = owner.GetTagIndexUnderMouse(mousePos)
            owner.SetSelectedTag(tagIndex)
            ' The tag a drag from here moves, by the identifier the cell shows for it.
            If tagIndex >= 0 Then
                _draggedGenTagName = owner.FormattedValueArray()(tagIndex)
            End If
        ElseIf Not GetRowHeaderCell(hitInfo) Is Nothing Then
            If extend AndAlso Not GetRowHeaderCell(startInfo) Is Nothing Then
                topIndex = Math.Min(startInfo.RowIndex, hitInfo.RowIndex)
                count = Math.Abs(startInfo.RowIndex - hitInfo.RowIndex) + 1
                If Not HasSectionHeader(topIndex, count) Then
                    SetRowSelected(topIndex, count)
                    Return
                End If
            End If
            SetRowSelected(hitInfo.RowIndex, 1)
        ElseIf Not GetColumnHeaderCell(hitInfo) Is Nothing Then
            If extend AndAlso Not GetColumnHeaderCell(startInfo) Is Nothing Then
                SetColumnSelected(Math.Min(startInfo.ColumnIndex, hitInfo.ColumnIndex), Math.Abs(startInfo.ColumnIndex - hitInfo.ColumnIndex) + 1)
                Return
            End If
            SetColumnSelected(hitInfo.ColumnIndex, 1)
        Else
            Return
        End If
        _selectStartInfo = hitInfo
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim hitInfo As HitTestInfo = HitTest(e.X, e.Y)
        If IsNothing(_selectStartInfo) Then
            Return
        End If
        ' A left-button move with Shift up starts a drag. Shift is left to extend the
        ' selection instead.
        If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso Not IsShiftKeyDown() Then
            ' Moving with the button down keeps a selection pressed on for its drag.
            _collapseSelectionOnMouseUp = False
            Dim hitCell As GridCell = GetCell(hitInfo)
            ' A start point inside a cell drags the selected cells, but never a section
            ' header. A start point on a row header or column header, where only one index is
            ' non-negative, drags whole rows or columns.
            If _selectStartInfo.ColumnIndex >= 0 AndAlso _selectStartInfo.RowIndex >= 0 Then
                If CurrentCell IsNot Nothing Then
                    If CType(CurrentCell, GridCell).IsSectionHeader Then
                        Return
                    End If
                    Me.DoDragDrop(_selectStartInfo, DragDropEffects.Move)
                End If
            ElseIf _selectStartInfo.ColumnIndex >= 0 OrElse _selectStartInfo.RowIndex >= 0 Then
                Me.DoDragDrop(_selectStartInfo, DragDropEffects.Move)
            End If
        End If
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal drgevent As DragEventArgs)
        DisplayDebugMessage("OnDragEnter is called")
        MyBase.OnDragEnter(drgevent)
        Dim selectedCells, selectedColumns, selectedRows As ArrayList
        Dim selectedTag As Parser.Tag = GetSelectedTag()
        selectedCells = GetSelectedCells()
        selectedRows = GetSelectedRows()
        selectedColumns = GetSelectedColumns()
        ' Tree-node data is a new control dropped from outside, so no move info is built for
        ' it. For a move, cells take priority over rows, and rows over columns.
        If Not drgevent.Data.GetDataPresent("System.Windows.Forms.TreeNode") Then
            If selectedCells.Count > 0 Then
                Dim selectedColumnCount, selectedRowCount As Integer
                Dim dragLayout As DataLayout
                Dim firstCell As GridCell = CType(selectedCells(0), GridCell)
                dragLayout = GetDataLayout(True, True)
                selectedRowCount = GetRowsWithSelectedCells().Count
                selectedColumnCount = GetColumnsWithSelectedCells().Count
                _dragDropCellInfo = New DragDropCellInfo(Me, dragLayout, firstCell.RowIndex, firstCell.ColumnIndex, selectedRowCount, selectedColumnCount, _selectStartInfo)
            ElseIf selectedRows.Count > 0 Then
                _dragDropRowInfo = New DragDropRowInfo(Me, selectedRows, _selectStartInfo)
            ElseIf selectedColumns.Count > 0 Then
                _dragDropColInfo = New DragDropColumnInfo(Me, selectedColumns, _selectStartInfo)
            End If
        End If
        ' The effect starts as None and is left to the later drag events to decide.
        drgevent.Effect = DragDropEffects.None
        Refresh()
    End Sub
End Class
