Imports System.Linq
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.App
Imports GalvaVik.Designer.CustomDataGrid
Imports Xunit

''' <summary>
''' The program's answers to the grid's commands, and its saving, run in the program on a layout
''' file: row 1 holds L1 (cell id c1, row id r1) and L2, row 3 holds V1 and V2.
''' </summary>
Public Class ProgramCommandsTests

    ''' <summary>
    ''' Cell values are tags escaped for XML. The header layout gives its row id r1 and its first
    ''' cell id c1, and every other id is left empty.
    ''' </summary>
    Private Const Layout As String = _
        "<LayoutDefinition><DataLayout Name=""AboveNonRepeater""><Row Section=""Header""><RowAttributes><Attribute Name=""id"" AttributeValue=""r1""/></RowAttributes>" & _
        "<Cell><CellAttributes><Attribute Name=""id"" AttributeValue=""c1""/></CellAttributes><Value>&lt;GEN:FieldLabel Name=""L1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldLabel Name=""L2""/&gt;</Value></Cell></Row></DataLayout>" & _
        "<DataLayout Name=""Repeater""><Row Section=""Repeater""><Cell><Value>&lt;GEN:FieldValue Name=""V1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldValue Name=""V2""/&gt;</Value></Cell></Row></DataLayout></LayoutDefinition>"

    ''' <summary>
    ''' The formatted value shows a tag's Name rather than its markup, for example "V1".
    ''' </summary>
    Private Shared Function Shown(ByVal grid As Grid, ByVal row As Integer, ByVal ParamArray cols() As Integer) As String()
        Return cols.Select(Function(c) grid.GetCell(row, c).GetFormattedValueString()).ToArray()
    End Function

    Private Shared Function Id(ByVal attributes() As AttributeType) As String
        Return AttributeType.GetAttributeValue(attributes, "id")
    End Function

    ''' <summary>
    ''' GetCell takes row then column, but SetSpannedCellSelected takes column, row, width and
    ''' height.
    ''' </summary>
    Private Shared Sub SelectCell(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer)
        grid.CurrentCell = grid.GetCell(row, col)
        grid.SetSpannedCellSelected(col, row, 1, 1)
    End Sub

    <Fact>
    Public Sub CutsCopiesPastesAndDeletesCellsRowsAndColumns()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            SelectCell(grid, 3, 0)
            ' Nothing has been cut or copied yet, so there is nothing to paste.
            Assert.True(grid.CanCut AndAlso grid.CanCopy AndAlso Not grid.CanPaste)
            grid.cutMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 3, 3)
            Assert.True(grid.CanPaste)
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            ' V1 moves from column 0 to column 3, and V2 stays in column 1.
            Assert.Equal(New String() {"", "V2", "", "V1"}, Shown(grid, 3, 0, 1, 2, 3))

            ' Copied rows go in above the current row, cut columns come out and go in left of it.
            grid.SetRowSelected(1, 1)
            ' Row 1 holds L1 and L2.
            grid.copyMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 3, 1)
            ' The copied row goes in above row 3 with fresh names L3 and L4, which pushes the V
            ' row down to row 4.
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            grid.SetColumnSelected(1, 1)
            grid.cutMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 1, 0)
            ' Cutting column 1 and pasting it left of column 0 swaps the first two columns. Row 1
            ' then reads L2, L1, row 3 reads L4, L3, and row 4 reads V2, "", "", V1.
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal(New String() {"L2", "L1", ""}, Shown(grid, 1, 0, 1, 2))
            Assert.Equal(New String() {"L4", "L3", ""}, Shown(grid, 3, 0, 1, 2))
            Assert.Equal(New String() {"V2", "", "", "V1"}, Shown(grid, 4, 0, 1, 2, 3))

            SelectCell(grid, 4, 3)
            ' Only cell (4, 3) is deleted, which removes V1.
            grid.deleteMI_Click(Nothing, EventArgs.Empty)
            grid.SetRowSelected(3, 1)
            Assert.True(grid.CanDelete)
            grid.deleteMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal(New String() {"", "", "V2", ""}, Shown(grid, 3, 0, 1).Concat(Shown(grid, 4, 0, 3)).ToArray())

            ' Cutting every row leaves the prototype.
            grid.SetRowSelected(0, grid.RowCount)
            grid.cutMI_Click(Nothing, EventArgs.Empty)
            ' Once every row is cut, the grid shows the table prototype's two heading labels in
            ' row 1.
            Assert.Equal(New String() {"Field1Label", "Field2Label"}, Shown(grid, 1, 0, 1))
        End Using
    End Sub

    <Fact>
    Public Sub RenamesTagsAndInsertsTabContainersBlankPanelsAndPageDirective()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' A single label means the rename dialog, which gets "Total". Any other call is the
            ' page directive dialog, which gets a prolog and an epilog.
            form.Commands.AskTexts = Function(title, labels, values) If(labels.Length = 1, New String() {"Total"}, New String() {"<%@ Page %>", "<!-- end -->"})
            SelectCell(grid, 3, 0)
            ' Only the Name changes; the tag stays a FieldValue.
            grid.renameMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal("<GEN:FieldValue Name=""Total""/>", grid.GetCell(3, 0).StringValue)

            grid.insertTabContainerMI_Click(Nothing, EventArgs.Empty)
            ' The cell's tag is wrapped in a container and a panel with numbered names; removing
            ' the tab unwraps it again.
            Assert.Equal("<GEN:TabContainer Name=""TabContainer1""><GEN:TabPanel Name=""TabPanel1""><GEN:FieldValue Name=""Total""/></GEN:TabPanel></GEN:TabContainer>", grid.GetCell(3, 0).StringValue)
            grid.removeTabMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal("<GEN:FieldValue Name=""Total""/>", grid.GetCell(3, 0).StringValue)

            SelectCell(grid, 3, 2)
            grid.insertBlankPanelMI_Click(Nothing, EventArgs.Empty)
            ' The new blank panel shows its generated name, Panel1.
            Assert.Equal("Panel1", grid.GetCell(3, 2).GetFormattedValueString())

            ' The two answers become the layout's Prolog and Epilog.
            grid.pageDirMI_Click(Nothing, EventArgs.Empty)
            Assert.Equal("<%@ Page %>", grid.LayoutManager.DataLayout.Prolog.Value)
            Assert.Equal("<!-- end -->", grid.LayoutManager.DataLayout.Epilog.Value)
        End Using
    End Sub

    <Fact>
    Public Sub GivesFreshIdsToInsertedAndCopiedCellsAndRows()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' The new row 1 takes the next free ids, c2 and r2, and the old row moves to row 2
            ' with c1 and r1.
            grid.InsertRowAbove(1)
            Assert.Equal({"c2", "r2", "c1", "r1"}, {Id(grid.GetCell(1, 0).Attributes), Id(grid.GetRow(1).Attributes), Id(grid.GetCell(2, 0).Attributes), Id(grid.GetRow(2).Attributes)})
            SelectCell(grid, 2, 0)
            grid.copyMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 2, 3)
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            ' The pasted copy of L1 gets the next free cell id, c3, and the next free name, L3.
            Assert.Equal("c3", Id(grid.GetCell(2, 3).Attributes))
            Assert.Equal("L3", grid.GetCell(2, 3).GetFormattedValueString())
            grid.SetRowSelected(2, 1)
            grid.copyMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 4, 0)
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            ' A copied row takes the next free row id, r3, and the next free cell id and name, c4
            ' and L4.
            Assert.Equal({"c4", "r3", "L4"}, {Id(grid.GetCell(4, 0).Attributes), Id(grid.GetRow(4).Attributes), grid.GetCell(4, 0).GetFormattedValueString()})
        End Using
        ' The table's own id is taken too.
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout.Replace("""AboveNonRepeater"">", """AboveNonRepeater""><TableAttributes><Attribute Name=""id"" AttributeValue=""r2""/></TableAttributes>")))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            grid.InsertRowAbove(1)
            Assert.Equal("r3", Id(grid.GetRow(1).Attributes))
        End Using
    End Sub

    <Fact>
    Public Sub KeepsTheEditAfterARestart()
        ' The same file serves both starts, so the second start reads what the first one saved.
        Dim file As String = ProgramTests.WriteLayout(Layout)
        Using form As MainForm = ProgramTests.StartOn(file)
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' Only a prolog is given; the epilog answer is empty.
            form.Commands.AskTexts = Function(title, labels, values) New String() {"<%@ Page %>", ""}
            SelectCell(grid, 3, 0)
            grid.cutMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 1, 2)
            ' V1 moves from row 3 into row 1, column 2, next to the labels.
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            grid.pageDirMI_Click(Nothing, EventArgs.Empty)
            Application.DoEvents()
            ' An edit typed into the cell editor and not yet committed reaches the file on close.
            SelectCell(grid, 3, 0)
            ' V9 is typed into the editor's text box for cell (3, 0), which the cut left empty.
            ProgramTests.CellTextOf(ProgramTests.EditorOf(form)).Text = "<GEN:FieldValue Name=""V9""/>"
            form.Close()
        End Using
        Using form As MainForm = ProgramTests.StartOn(file)
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' After the restart, row 1 holds the moved V1, and row 3 holds the typed V9 before V2.
            Assert.Equal(New String() {"L1", "L2", "V1", "V9", "V2"}, Shown(grid, 1, 0, 1, 2).Concat(Shown(grid, 3, 0, 1)).ToArray())
            Assert.Equal("<%@ Page %>", grid.LayoutManager.DataLayout.Prolog.Value)
            ' The saved file still has both layouts, in their original order.
            Assert.Equal({"AboveNonRepeater", "Repeater"}, LayoutDefinition.GetFromXML(file).DataLayout.Select(Function(l) l.Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub PastesOnlyWhereTheBlockFitsAndRenamesOnlyToFreeNames()
        Using form As MainForm = ProgramTests.StartOn(ProgramTests.WriteLayout(Layout))
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' Two rows of cells would cross the section header under row 1.
            grid.SetSpannedCellSelected(0, 3, 1, 2)
            grid.copyMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 1, 0)
            ' Pasted at row 1, the two-row block would reach into row 2; at row 4 it fits in rows
            ' 4 and 5.
            Assert.False(grid.CanPaste)
            SelectCell(grid, 4, 0)
            Assert.True(grid.CanPaste)

            ' A copied tag gets a free name, a cut one keeps its own.
            SelectCell(grid, 3, 1)
            ' Only the cell's first tag is selected, so the copy and cut below act on that tag and
            ' not on the whole cell.
            grid.GetCell(3, 1).SetSelectedTag(0)
            grid.copyMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 3, 2)
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 3, 1)
            grid.GetCell(3, 1).SetSelectedTag(0)
            grid.cutMI_Click(Nothing, EventArgs.Empty)
            SelectCell(grid, 3, 3)
            grid.pasteMI_Click(Nothing, EventArgs.Empty)
            ' The copy of V2 takes the free name V3, while the cut V2 keeps its own name in column
            ' 3.
            Assert.Equal(New String() {"V1", "", "V3", "V2"}, Shown(grid, 3, 0, 1, 2, 3))

            form.Commands.AskTexts = Function(title, labels, values) New String() {"V2"}
            SelectCell(grid, 3, 0)
            grid.renameMI_Click(Nothing, EventArgs.Empty)
            ' V2 is already in use, so the rename is refused and the cell keeps V1.
            Assert.Equal("V1", grid.GetCell(3, 0).GetFormattedValueString())
        End Using
    End Sub

End Class
