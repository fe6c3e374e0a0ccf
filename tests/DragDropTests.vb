Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.App
Imports GalvaVik.Designer.AttributeEditor
Imports GalvaVik.Designer.CustomDataGrid
Imports Xunit

''' <summary>
''' Drag and drop and the attribute dialog in the program: the grid is driven through its own
''' mouse and drag handlers as Windows Forms calls them, the dialog through its own list and OK
''' button while it is shown.
''' </summary>
Public Class DragDropTests

    ' Grid rows: 0 "Column headings", 1 labels, 2 "Table row", 3-4 values, 5 "Totals", 6 totals.
    Private Const Layout As String = _
        "<LayoutDefinition><DataLayout Name=""AboveNonRepeater""><Row Section=""Header"">" & _
        "<Cell><Value>&lt;GEN:FieldLabel Name=""L1""/&gt;</Value></Cell><Cell><Value>&lt;GEN:FieldLabel Name=""L2""/&gt;</Value></Cell></Row></DataLayout>" & _
        "<DataLayout Name=""Repeater""><Row Section=""Repeater""><Cell><Value>&lt;GEN:FieldValue Name=""V1""/&gt;" & vbLf & "&lt;GEN:Button Name=""B1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldValue Name=""V2""/&gt;</Value></Cell><Cell><Value>&lt;GEN:FieldValue Name=""V3""/&gt;</Value></Cell></Row>" & _
        "<Row Section=""Repeater""><Cell><Value>&lt;GEN:FieldValue Name=""W1""/&gt;</Value></Cell><Cell><Value>&lt;GEN:FieldValue Name=""W2""/&gt;</Value></Cell></Row></DataLayout>" & _
        "<DataLayout Name=""BelowNonRepeater""><Row Section=""Totals""><Cell><Value>&lt;GEN:FieldStatistic Name=""S1""/&gt;</Value></Cell></Row></DataLayout></LayoutDefinition>"

    Private Shared Sub Raise(ByVal grid As Grid, ByVal handler As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {e})
    End Sub

    Private Shared Function DragArgs(ByVal grid As Grid, ByVal data As IDataObject, ByVal p As Point) As DragEventArgs
        Dim screen As Point = grid.PointToScreen(p)
        Return New DragEventArgs(data, 1, screen.X, screen.Y, DragDropEffects.All, DragDropEffects.None)
    End Function

    ''' <summary>
    ''' Drags what the program would hand to DoDragDrop onto the grid point: enter, over, and a drop
    ''' where the grid took it (else a leave). Gives the effect of the DragOver.
    ''' </summary>
    Private Shared Function DragTo(ByVal grid As Grid, ByVal data As Object, ByVal p As Point) As DragDropEffects
        Dim obj As New DataObject(data)
        Raise(grid, "OnDragEnter", DragArgs(grid, obj, p))
        Dim over As DragEventArgs = DragArgs(grid, obj, p)
        Raise(grid, "OnDragOver", over)
        If over.Effect = DragDropEffects.None Then
            Raise(grid, "OnDragLeave", EventArgs.Empty)
        Else
            Raise(grid, "OnDragDrop", DragArgs(grid, obj, p))
        End If
        Return over.Effect
    End Function

    ''' <summary>The point of a cell at the top of its line (0-based), where a drop inserts before it.</summary>
    Private Shared Function LinePoint(ByVal grid As Grid, ByVal row As Integer, ByVal col As Integer, ByVal line As Integer) As Point
        Dim cell As GridCell = grid.GetCell(row, col)
        Dim rect As Rectangle = grid.GetCellDisplayRectangle(col, row, False)
        Dim content As Rectangle = cell.ContentBounds
        Dim lines As Integer = Math.Max(1, cell.FormattedValueArray().Length)
        Return New Point(rect.Left + content.Left + 4, rect.Top + content.Top + line * (content.Height \ lines) + 1)
    End Function

    ''' <summary>A left press where the user starts a drag; gives what the grid then hands to DoDragDrop.</summary>
    Private Shared Function Press(ByVal grid As Grid, ByVal p As Point) As Object
        Raise(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
        Return GridInteractionTests.Field(grid, "_selectStartInfo")
    End Function

    ' The tags of the first five cells of a row, a cell's tags joined by "+".
    Private Shared Function Tags(ByVal grid As Grid, ByVal row As Integer) As String
        Return String.Join("|", Enumerable.Range(0, 5).Select(Function(c) String.Join("+", grid.GetCell(row, c).FormattedValueArray())))
    End Function

    <Fact>
    Public Sub DraggingMovesRowsColumnsABlockOfCellsAndATag()
        Dim file As String = ProgramTests.WriteLayout(Layout)
        Using form As MainForm = ProgramTests.StartOn(file)
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' Row 4 above row 3, by their headers.
            Dim rowHeader3 As Rectangle = grid.GetCellDisplayRectangle(-1, 3, False)
            Assert.Equal(DragDropEffects.Move, DragTo(grid, Press(grid, GridInteractionTests.At(grid, 4, -1)), New Point(rowHeader3.Left + 5, rowHeader3.Top + 2)))
            Assert.Equal("W1|W2|||", Tags(grid, 3))
            Assert.Equal("V1+B1|V2|V3||", Tags(grid, 4))
            Assert.True(DirectCast(grid.Rows(3), GridRow).Selected)
            ' Column 0 to the right of column 2, in every section.
            Dim columnHeader2 As Rectangle = grid.GetCellDisplayRectangle(2, -1, False)
            Assert.Equal(DragDropEffects.Move, DragTo(grid, Press(grid, GridInteractionTests.At(grid, -1, 0)), New Point(columnHeader2.Right - 3, columnHeader2.Top + 5)))
            Assert.Equal("L2||L1||", Tags(grid, 1))
            Assert.Equal("V2|V3|V1+B1||", Tags(grid, 4))
            Assert.True(DirectCast(grid.Columns(2), GridColumn).Selected)
            ' A 2 x 2 block grabbed by its bottom-right cell, which lands on cell (4, 4).
            grid.SetSpannedCellSelected(0, 3, 2, 2)
            Dim grabbed As Rectangle = grid.GetCellDisplayRectangle(1, 4, False)
            Dim target As Rectangle = grid.GetCellDisplayRectangle(4, 4, False)
            Assert.Equal(DragDropEffects.Move, DragTo(grid, Press(grid, New Point(grabbed.Right - 4, grabbed.Bottom - 4)), New Point(target.Right - 4, target.Bottom - 4)))
            Assert.Equal("||W1|W2|", Tags(grid, 3))
            Assert.Equal("||V1+B1|V2|V3", Tags(grid, 4))
            Assert.Same(grid.GetCell(4, 4), grid.CurrentCell)
            Assert.True(grid.GetCell(3, 3).Selected AndAlso grid.GetCell(4, 4).Selected AndAlso Not grid.GetCell(4, 1).Selected)
            ' The tag B1 before W2.
            Assert.Equal(DragDropEffects.Move, DragTo(grid, Press(grid, LinePoint(grid, 4, 2, 1)), LinePoint(grid, 3, 3, 0)))
            Assert.Equal("||W1|B1+W2|", Tags(grid, 3))
            Assert.Equal("||V1|V2|V3", Tags(grid, 4))
            Assert.Contains("B1", LayoutDefinition.GetFromXML(file).DataLayout(1).Row(0).Cell(3).Value)
        End Using
    End Sub

    Private Shared Function Node(ByVal form As MainForm, ByVal name As String) As TreeNode
        Dim tree As Toolbox = form.Controls.OfType(Of Toolbox)().First()
        Return tree.Nodes.Cast(Of TreeNode)().SelectMany(Function(g) g.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = name)
    End Function

    <Fact>
    Public Sub ToolboxControlDropsAtTheLineUnderTheMouse_AndNotWhereItsSectionRefusesIt()
        Dim file As String = ProgramTests.WriteLayout(Layout)
        Using form As MainForm = ProgramTests.StartOn(file)
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            ' A button between V1 and B1, named with a name the layout does not use.
            Assert.Equal(DragDropEffects.Copy, DragTo(grid, Node(form, "Button"), LinePoint(grid, 3, 0, 1)))
            Assert.Equal(New String() {"V1", "Button1", "B1"}, grid.GetCell(3, 0).FormattedValueArray())
            Assert.Contains("<GEN:Button Name=""Button1""/>", grid.GetCell(3, 0).StringValue)
            ' A field value does not go into the column headings, nor into the cell when dropped anyway.
            Assert.Equal(DragDropEffects.None, DragTo(grid, Node(form, "FieldValue"), LinePoint(grid, 1, 1, 0)))
            Raise(grid, "OnDragDrop", DragArgs(grid, New DataObject(Node(form, "FieldValue")), LinePoint(grid, 1, 1, 0)))
            Assert.Equal(New String() {"L2"}, grid.GetCell(1, 1).FormattedValueArray())
            ' The layout file carries the drop.
            Assert.Contains("Button1", System.IO.File.ReadAllText(file))

            ' A drag that moves down to the bottom edge scrolls one row, also with the grid lower
            ' in its parent.
            grid.Dock = DockStyle.None
            grid.SetBounds(0, 40, 600, 200)
            Dim first As Integer = grid.FirstDisplayedScrollingRowIndex
            Dim obj As New DataObject(Node(form, "Button"))
            Raise(grid, "OnDragOver", DragArgs(grid, obj, New Point(200, 100)))
            For i As Integer = 1 To 3
                Raise(grid, "OnDragOver", DragArgs(grid, obj, New Point(200, 190)))
            Next
            Raise(grid, "OnDragLeave", EventArgs.Empty)
            Assert.Equal(first + 1, grid.FirstDisplayedScrollingRowIndex)
        End Using
    End Sub

    ''' <summary>
    ''' Runs the menu handler; while the dialog it opens is shown, edit changes the dialog's list and
    ''' the dialog's OK button closes it.
    ''' </summary>
    Private Shared Sub ThroughDialog(ByVal handler As Action, ByVal edit As Action(Of DataGridView))
        Dim timer As New Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   Dim dlg As HTMLAttributeDialog = Application.OpenForms.OfType(Of HTMLAttributeDialog)().FirstOrDefault()
                                   If dlg Is Nothing OrElse Not dlg.Visible Then Return
                                   timer.Stop()
                                   edit(dlg.Controls.OfType(Of DataGridView)().First())
                                   DirectCast(dlg.AcceptButton, Button).PerformClick()
                               End Sub
        timer.Start()
        handler()
        timer.Dispose()
    End Sub

    Friend Shared Function Pairs(ByVal attributes() As AttributeType) As String
        If attributes Is Nothing Then Return ""
        Return String.Join(";", attributes.Select(Function(a) a.Name & "=" & a.AttributeValue))
    End Function

    <Fact>
    Public Sub AttributeDialogSetsChangesAndRemovesCellRowAndTableAttributes_AndTheLayoutCarriesThem()
        Dim file As String = ProgramTests.WriteLayout(Layout)
        Using form As MainForm = ProgramTests.StartOn(file)
            Dim grid As Grid = ProgramTests.EditorOf(form).CurrentGrid
            grid.SetSpannedCellSelected(1, 3, 1, 1)
            ThroughDialog(Sub() grid.cellAttributesMI_Click(Nothing, EventArgs.Empty), _
                          Sub(list)
                              list.Rows.Add("class", "price")
                              list.Rows.Add("id", "V2Cell")
                          End Sub)
            ThroughDialog(Sub() grid.cellAttributesMI_Click(Nothing, EventArgs.Empty), _
                          Sub(list)
                              list.Rows(0).Cells(1).Value = "amount"
                              list.Rows.RemoveAt(1)
                          End Sub)
            Assert.Equal("class=amount", Pairs(grid.GetCell(3, 1).Attributes))

            grid.SetRowSelected(4, 1)
            ThroughDialog(Sub() grid.rowAttributesMI_Click(Nothing, EventArgs.Empty), Sub(list) list.Rows.Add("class", "odd"))
            ThroughDialog(Sub() grid.tableAttributesMI_Click(Nothing, EventArgs.Empty), Sub(list) list.Rows.Add("border", "1"))

            Dim saved As LayoutDefinition = LayoutDefinition.GetFromXML(file)
            Dim rows() As RowControl = saved.DataLayout(1).Row
            Assert.Equal("class=amount", Pairs(rows(0).Cell(1).CellAttributes))
            Assert.Equal("class=odd", Pairs(rows(1).RowAttributes))
            Assert.Equal("border=1", Pairs(saved.DataLayout(0).TableAttributes))
        End Using
    End Sub

End Class
