Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer
Imports GalvaVik.Designer.App
Imports GalvaVik.Designer.CustomDataGrid
Imports Xunit

''' <summary>
''' The grid's mouse, menus, keyboard and cell editor, run in the program on a layout
''' file and driven through the grid's own mouse and key methods and its menus' items. Grid rows:
''' 0 header, 1 L1 (colspan 2) and L2, 2 header, 3 V1+V2 (rowspan 2), V3 and V4 (class
''' v4), row id r1, 4 V5 and V6, then empty rows.
''' </summary>
Public Class GridInteractionTests

    Private Const Layout As String = _
        "<LayoutDefinition><DataLayout Name=""AboveNonRepeater""><Row Section=""Header"">" & _
        "<Cell><CellAttributes><Attribute Name=""colspan"" AttributeValue=""2""/></CellAttributes><Value>&lt;GEN:FieldLabel Name=""L1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldLabel Name=""L2""/&gt;</Value></Cell></Row></DataLayout>" & _
        "<DataLayout Name=""Repeater""><Row Section=""Repeater""><RowAttributes><Attribute Name=""id"" AttributeValue=""r1""/></RowAttributes>" & _
        "<Cell><CellAttributes><Attribute Name=""rowspan"" AttributeValue=""2""/></CellAttributes><Value>&lt;GEN:FieldValue Name=""V1""/&gt; &lt;GEN:FieldValue Name=""V2""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldValue Name=""V3""/&gt;</Value></Cell><Cell><CellAttributes><Attribute Name=""class"" AttributeValue=""v4""/></CellAttributes><Value>&lt;GEN:FieldValue Name=""V4""/&gt;</Value></Cell></Row>" & _
        "<Row Section=""Repeater""><Cell><Value>&lt;GEN:FieldValue Name=""V5""/&gt;</Value></Cell><Cell><Value>&lt;GEN:FieldValue Name=""V6""/&gt;</Value></Cell></Row></DataLayout></LayoutDefinition>"

    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Sub Mouse(ByVal grid As Grid, ByVal method As String, ByVal button As MouseButtons, ByVal p As Point)
        GetType(Grid).GetMethod(method, Flags).Invoke(grid, New Object() {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
    End Sub

    ' A press and release of the button at a point of the grid.
    Private Shared Sub Click(ByVal grid As Grid, ByVal button As MouseButtons, ByVal p As Point)
        Mouse(grid, "OnMouseDown", button, p)
        Mouse(grid, "OnMouseUp", button, p)
    End Sub

    Private Shared Sub Key(ByVal grid As Grid, ByVal keyCode As Keys)
        GetType(Grid).GetMethod("OnKeyDown", Flags).Invoke(grid, New Object() {New KeyEventArgs(keyCode)})
    End Sub

    ' The centre of a cell (row or col -1 for a header), or the end of the text line painted at
    ' height part of its content.
    Friend Shared Function At(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer, Optional ByVal part As Double = -1) As Point
        Dim r As Rectangle = grid.GetCellDisplayRectangle(col, row, False)
        If part < 0 Then Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
        Dim cell As GridCell = grid.GetCell(row, col)
        Dim line As String = cell.FormattedValueArray()(CInt(Math.Floor(part * cell.FormattedValueArray().Length)))
        Dim width As Single = Utils.MeasureDisplayStringWidth(grid.Graphic, line, cell.Style.Font)
        Return New Point(r.X + cell.Style.Padding.Left + CInt(width) - 1, r.Y + cell.ContentBounds.Y + CInt(cell.ContentBounds.Height * part))
    End Function

    Friend Shared Function Field(ByVal grid As Grid, ByVal name As String) As Object
        Return GetType(Grid).GetField(name, Flags).GetValue(grid)
    End Function

    ' Right-clicks and gives the one context menu of the grid that shows.
    Private Shared Function MenuAt(ByVal grid As Grid, ByVal p As Point) As ContextMenuStrip
        Click(grid, MouseButtons.Right, p)
        Return {"cellMenu", "rowHeaderMenu", "columnHeaderMenu", "sectionHeaderMenu"}.Select(Function(n) DirectCast(Field(grid, n), ContextMenuStrip)).Single(Function(m) m.Visible)
    End Function

    Private Shared Function Item(ByVal menu As ContextMenuStrip, ByVal ParamArray path() As String) As ToolStripMenuItem
        Dim items As ToolStripItemCollection = menu.Items
        Dim found As ToolStripMenuItem = Nothing
        For Each text As String In path
            found = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = text)
            items = found.DropDownItems
        Next
        Return found
    End Function

    ' Right-clicks at p, checks the menu shown is the one named and chooses the item.
    Private Shared Sub Choose(ByVal grid As Grid, ByVal p As Point, ByVal menuName As String, ByVal ParamArray path() As String)
        Dim menu As ContextMenuStrip = MenuAt(grid, p)
        Assert.Same(Field(grid, menuName), menu)
        For i As Integer = 1 To path.Length
            Assert.True(Item(menu, path.Take(i).ToArray()).Enabled, String.Join("/", path.Take(i)))
        Next
        Item(menu, path).PerformClick()
        menu.Close()
    End Sub

    ' Right-clicks at p and tells whether the named menu shows the item enabled.
    Private Shared Function Offered(ByVal grid As Grid, ByVal p As Point, ByVal menuName As String, ByVal ParamArray path() As String) As Boolean
        Dim menu As ContextMenuStrip = MenuAt(grid, p)
        Assert.Same(Field(grid, menuName), menu)
        Offered = Item(menu, path).Enabled
        menu.Close()
    End Function

    Private Shared Function Style(ByVal cell As GridCell) As String
        Return AttributeType.GetAttributeValue(cell.Attributes, "style")
    End Function

    ' The mouse picks a cell's merged area and the tag under it, row and column headers
    ' pick rows and columns, a section header nothing; the keys move on, past section headers; the
    ' cell editor shows the current cell and CellSelectionChanged follows it; Down at the bottom
    ' grows the grid. A press inside a selection of several cells keeps it for a drag and the
    ' release narrows it.
    <Fact>
    Public Sub MouseAndKeys_SelectCellsTagsRowsAndColumns()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim editor As DataGridEditor = ProgramTests.EditorOf(form)
            Dim grid As Grid = editor.CurrentGrid
            Dim text As SyntaxEditor = ProgramTests.CellTextOf(editor)
            Dim positions As New List(Of Position)
            AddHandler editor.CellSelectionChanged, Sub(p As Position) positions.Add(p)

            Click(grid, MouseButtons.Left, At(grid, 3, 0, 0.75))
            Assert.Same(grid.GetCell(3, 0), grid.CurrentCell)
            Assert.True(grid.GetCell(4, 0).Selected)
            Assert.Equal("V2", grid.GetSelectedTag().Identifier)
            Assert.Equal("V2", Field(grid, "_draggedGenTagName"))
            Assert.Equal(grid.GetCell(3, 0).StringValue, text.Text)
            Assert.Equal(3, positions.Last().SelectedRow)

            ' A press on the last pixel row of a three-line cell's text picks its last tag.
            grid.GetCell(4, 1).StringValue = "<GEN:FieldValue Name=""V5""/> <GEN:FieldValue Name=""V7""/> <GEN:FieldValue Name=""V8""/>"
            grid.Refresh()
            Dim h As Integer = grid.GetCell(4, 1).ContentBounds.Height
            Click(grid, MouseButtons.Left, At(grid, 4, 1, (h - 1) / h))
            Assert.Equal("V8", grid.GetSelectedTag().Identifier)

            ' The covered part of the merged area selects it without a tag; Up skips the header.
            Click(grid, MouseButtons.Left, At(grid, 4, 0))
            Assert.Null(grid.GetSelectedTag())
            Assert.Null(Field(grid, "_draggedGenTagName"))
            Key(grid, Keys.Right)
            Key(grid, Keys.Up)
            Assert.Same(grid.GetCell(1, 0), grid.CurrentCell)
            Assert.Equal(2, grid.GetSelectedCells().Count)
            Assert.Contains("L1", text.Text)

            grid.SetSpannedCellSelected(1, 3, 2, 2)
            Mouse(grid, "OnMouseDown", MouseButtons.Left, At(grid, 4, 2))
            Assert.Equal(4, grid.GetSelectedCells().Count)
            Assert.Equal(New Point(1, 1), Field(grid, "_draggingCellOffset"))
            Assert.Equal(4, DirectCast(Field(grid, "_selectStartInfo"), DataGridView.HitTestInfo).RowIndex)
            Mouse(grid, "OnMouseUp", MouseButtons.Left, At(grid, 4, 2))
            Assert.Equal({grid.GetCell(4, 2)}, grid.GetSelectedCells().ToArray())

            Click(grid, MouseButtons.Left, At(grid, 4, -1))
            Key(grid, Keys.Up)
            Key(grid, Keys.Up)
            Assert.Equal({grid.Rows(1)}, grid.GetSelectedRows().ToArray())
            Click(grid, MouseButtons.Left, At(grid, -1, 2))
            Key(grid, Keys.Right)
            Assert.Equal({grid.Columns(3)}, grid.GetSelectedColumns().ToArray())
            Click(grid, MouseButtons.Left, At(grid, 2, -1))
            Assert.Equal(0, grid.GetCellsInSelectedRegion().Count)
            Assert.Equal("", text.Text)

            ' Down at the last row grows the grid.
            Dim rows As Integer = grid.RowCount
            grid.SetSpannedCellSelected(1, rows - 1, 1, 1)
            Key(grid, Keys.Down)
            Assert.Same(grid.GetCell(rows, 1), grid.CurrentCell)

            ' Tab and Enter reach OnKeyDown, as Windows gives them to it.
            Assert.True(CBool(GetType(Grid).GetMethod("IsInputKey", Flags).Invoke(grid, New Object() {Keys.Shift Or Keys.Tab})))
            Assert.True(CBool(GetType(Grid).GetMethod("IsInputKey", Flags).Invoke(grid, New Object() {Keys.Enter})))

            ' Ctrl+Home's cell, the first under a section header, is none once every section has
            ' lost its rows.
            Assert.Same(grid.GetCell(1, 0), grid.GetFirstCellInGrid())
            grid.RemoveRows(New ArrayList(grid.Rows.Cast(Of GridRow)().Where(Function(r) Not r.IsSectionHeader).ToList()), False, True)
            Assert.Null(grid.GetFirstCellInGrid())
        End Using
    End Sub

    ' An edit in the cell editor goes into the cell at the next press on the grid, even on
    ' the same cell; the cell shows the new tag and LayoutChanged carries it.
    <Fact>
    Public Sub CellEditorEdit_IsCommittedAtTheNextPress()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim editor As DataGridEditor = ProgramTests.EditorOf(form)
            Dim grid As Grid = editor.CurrentGrid
            Dim layouts As New List(Of DataLayout)
            AddHandler editor.LayoutChanged, Sub(e As LayoutChangedArgs) layouts.Add(e.Layout)
            Click(grid, MouseButtons.Left, At(grid, 3, 3))
            ProgramTests.CellTextOf(editor).Text = "<GEN:FieldValue Name=""V9""/>"
            Click(grid, MouseButtons.Left, At(grid, 3, 3))
            Assert.Equal("V9", grid.GetCell(3, 3).GetFormattedValueString())
            Assert.Equal("<GEN:FieldValue Name=""V9""/>", layouts.Last().GetRowsByType(RowSectionType.Repeater)(0).Cell(3).Value)
        End Using
    End Sub

    ' Merge needs two distinct selected cells, split a cell in another's area; rows and
    ' columns merge and split from their header menus.
    <Fact>
    Public Sub MenusMergeAndSplit_CellsRowsAndColumns()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            Assert.False(Offered(grid, At(grid, 3, 2), "cellMenu", "Merge Cells"))
            Assert.False(Offered(grid, At(grid, 3, 2), "cellMenu", "Split Cells"))

            grid.SetSpannedCellSelected(1, 3, 2, 2)
            Choose(grid, At(grid, 4, 2), "cellMenu", "Merge Cells")
            Assert.Equal({2, 2}, {grid.GetCell(3, 1).CellSpan, grid.GetCell(3, 1).RowSpan})
            Choose(grid, At(grid, 4, 2), "cellMenu", "Split Cells")
            Assert.Same(grid.GetCell(4, 2), grid.GetCell(4, 2).SpannedBy)

            grid.SetRowSelected(6, 2)
            Choose(grid, At(grid, 6, -1), "rowHeaderMenu", "Merge Rows")
            Assert.Equal(2, grid.GetCell(6, 3).RowSpan)
            Choose(grid, At(grid, 7, -1), "rowHeaderMenu", "Split Rows")
            Assert.Same(grid.GetCell(7, 3), grid.GetCell(7, 3).SpannedBy)

            grid.SetColumnSelected(4, 2)
            Choose(grid, At(grid, -1, 4), "columnHeaderMenu", "Merge Columns")
            Assert.Equal(2, grid.GetCell(3, 4).CellSpan)
            Choose(grid, At(grid, -1, 5), "columnHeaderMenu", "Split Columns")
            Assert.Equal(1, grid.GetCell(3, 4).CellSpan)
        End Using
    End Sub

    ' Rows and columns inserted from the menus copy the attributes next to them (a copied
    ' id comes new from the program) and keep spans whole; removing reports the ids and tags; a
    ' section header's menu inserts a row under it.
    <Fact>
    Public Sub MenusInsertAndRemove_RowsAndColumns()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim editor As DataGridEditor = ProgramTests.EditorOf(form)
            Dim grid As Grid = editor.CurrentGrid
            Dim removedIds As New List(Of Object)
            Dim removedTags As New List(Of String)
            AddHandler editor.RemoveFromGrid, Sub(e As RemoveFromGridEventArgs)
                                                  If e.Ids IsNot Nothing Then removedIds.AddRange(e.Ids.Cast(Of Object)())
                                                  If e.Tags IsNot Nothing Then removedTags.AddRange(e.Tags.Cast(Of GalvaVik.Parser.Tag)().Select(Function(t) t.Identifier))
                                              End Sub

            Choose(grid, At(grid, 3, 2), "cellMenu", "Insert Row", "Above")
            Assert.Equal("r2", AttributeType.GetAttributeValue(grid.GetRow(3).Attributes, "id"))
            Assert.Equal("v4", AttributeType.GetAttributeValue(grid.GetCell(3, 2).Attributes, "class"))
            Assert.Equal(2, grid.GetCell(4, 0).RowSpan)
            Choose(grid, At(grid, 3, -1), "rowHeaderMenu", "Remove Row")
            Assert.Contains("r2", removedIds)
            Assert.Equal("V4", grid.GetCell(3, 2).GetFormattedValueString())

            Dim rows As Integer = grid.RowCount
            Choose(grid, At(grid, 3, 0), "cellMenu", "Insert Row", "Below")
            Assert.Equal({rows + 1, 2}, {grid.RowCount, grid.GetCell(3, 0).RowSpan})
            Assert.Equal("", grid.GetCell(5, 1).StringValue)

            Choose(grid, At(grid, -1, 2), "columnHeaderMenu", "Insert Column", "Left")
            Assert.Equal("v4", AttributeType.GetAttributeValue(grid.GetCell(3, 2).Attributes, "class"))
            Assert.Equal("V4", grid.GetCell(3, 3).GetFormattedValueString())
            Choose(grid, At(grid, 3, 3), "cellMenu", "Insert Column", "Right")
            Assert.Equal("v4", AttributeType.GetAttributeValue(grid.GetCell(3, 4).Attributes, "class"))
            Choose(grid, At(grid, -1, 3), "columnHeaderMenu", "Remove Column")
            Assert.Equal({"L2", "V4", "V6"}, removedTags.OrderBy(Function(t) t).ToArray())

            Choose(grid, At(grid, 2, -1), "sectionHeaderMenu", "Insert Row")
            Assert.False(grid.GetRow(3).IsSectionHeader)
            Assert.Equal({"V1", "V2"}, grid.GetCell(4, 0).FormattedValueArray())
            ' The header stays current, and the cell editor empty and read-only.
            Assert.True(ProgramTests.CellTextOf(editor).ReadOnly)

            ' Insert Row Below after a right press on a column header, where no row is selected,
            ' inserts none.
            rows = grid.RowCount
            Click(grid, MouseButtons.Right, At(grid, -1, 1))
            DirectCast(Field(grid, "columnHeaderMenu"), ContextMenuStrip).Close()
            grid.insertRowBelowMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal(rows, grid.RowCount)
        End Using
    End Sub

    ' Alignment from the cell, column and row header menus rewrites the style of the span
    ' owners, and the menu shows the common alignment checked.
    <Fact>
    Public Sub MenusAlign_SetTheStyle_AndCheckTheCommonAlignment()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            Choose(grid, At(grid, 3, 2), "cellMenu", "Align", "Center")
            Choose(grid, At(grid, 3, 2), "cellMenu", "Align", "Middle")
            Assert.Equal("text-align:center;vertical-align:middle;", Style(grid.GetCell(3, 2)))
            Dim menu As ContextMenuStrip = MenuAt(grid, At(grid, 3, 2))
            Assert.Equal({False, True, True}, {Item(menu, "Align", "Left").Checked, Item(menu, "Align", "Center").Checked, Item(menu, "Align", "Middle").Checked})
            menu.Close()

            Choose(grid, At(grid, -1, 3), "columnHeaderMenu", "Align", "Right")
            Assert.Equal({"text-align:right;", "text-align:right;", ""}, {Style(grid.GetCell(1, 3)), Style(grid.GetCell(4, 3)), Style(grid.GetCell(2, 3))})
            menu = MenuAt(grid, At(grid, -1, 3))
            Assert.True(Item(menu, "Align", "Right").Checked)
            menu.Close()
            Choose(grid, At(grid, 1, -1), "rowHeaderMenu", "Align", "Bottom")
            Assert.Equal("vertical-align:bottom;", Style(grid.GetCell(1, 0)))
        End Using
    End Sub

    ' Delete is offered for whole rows or columns and for cells holding text (not for rows
    ' a merged area leaves, nor for empty ones) and clears them, reporting their tags.
    <Fact>
    Public Sub MenusDelete_WholeRowsOrColumnsAndCellsWithText()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim editor As DataGridEditor = ProgramTests.EditorOf(form)
            Dim grid As Grid = editor.CurrentGrid
            Dim removedTags As New List(Of String)
            AddHandler editor.RemoveFromGrid, Sub(e As RemoveFromGridEventArgs) If e.Tags IsNot Nothing Then removedTags.AddRange(e.Tags.Cast(Of GalvaVik.Parser.Tag)().Select(Function(t) t.Identifier))
            Assert.False(Offered(grid, At(grid, 3, 5), "cellMenu", "Delete"))
            Assert.False(Offered(grid, At(grid, 3, -1), "rowHeaderMenu", "Delete"))
            Assert.False(Offered(grid, At(grid, -1, 6), "columnHeaderMenu", "Delete"))

            Choose(grid, At(grid, 1, -1), "rowHeaderMenu", "Delete")
            Assert.Equal({"", ""}, {grid.GetCell(1, 0).StringValue, grid.GetCell(1, 2).StringValue})
            Assert.Equal({"L1", "L2"}, removedTags.OrderBy(Function(t) t).ToArray())
            Choose(grid, At(grid, 3, 2), "cellMenu", "Delete")
            Assert.Equal({"", "V4"}, {grid.GetCell(3, 2).StringValue, removedTags.Last()})
            ' A merged cell cleared (Edit > Delete) keeps its id on the cell that owned it alone.
            grid.GetCell(3, 0).SetAttributes(AttributeType.AddOrUpdateAttribute(grid.GetCell(3, 0).Attributes, "id", "c1"), False)
            grid.SetSpannedCellSelected(0, 3, 1, 1)
            grid.deleteMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal({"c1", ""}, {AttributeType.GetAttributeValue(grid.GetCell(3, 0).Attributes, "id"), AttributeType.GetAttributeValue(grid.GetCell(4, 0).Attributes, "id")})
            Choose(grid, At(grid, -1, 2), "columnHeaderMenu", "Delete")
            Assert.Equal("", grid.GetCell(4, 2).StringValue)
        End Using
    End Sub

End Class
