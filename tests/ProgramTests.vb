Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer
Imports GalvaVik.Designer.App
Imports GalvaVik.Designer.CustomDataGrid
Imports Xunit

Public Class ProgramTests

    ''' <summary>
    ''' Two sections: a header row whose first cell has colspan 2, then a repeater row of three
    ''' field values; the markup is entity-escaped inside each Value element.
    ''' </summary>
    Private Const TwoSections As String = _
        "<LayoutDefinition><DataLayout Name=""AboveNonRepeater""><Row Section=""Header"">" & _
        "<Cell><CellAttributes><Attribute Name=""colspan"" AttributeValue=""2""/></CellAttributes><Value>&lt;GEN:FieldLabel Name=""L1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldLabel Name=""L2""/&gt;</Value></Cell></Row></DataLayout>" & _
        "<DataLayout Name=""Repeater""><Row Section=""Repeater""><Cell><Value>&lt;GEN:FieldValue Name=""V1""/&gt;</Value></Cell>" & _
        "<Cell><Value>&lt;GEN:FieldValue Name=""V2""/&gt;</Value></Cell><Cell><Value>&lt;GEN:FieldValue Name=""V3""/&gt;</Value></Cell></Row></DataLayout></LayoutDefinition>"

    ''' <summary>
    ''' The arguments go straight to the form as its command line; DoEvents lets pending window
    ''' messages run before the caller inspects the form.
    ''' </summary>
    Friend Shared Function StartOn(ByVal ParamArray args() As String) As MainForm
        Dim form As New MainForm(args)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Friend Shared Function EditorOf(ByVal form As MainForm) As DataGridEditor
        ' Only direct child controls are searched, and First throws if the form has no
        ' DataGridEditor.
        Return form.Controls.OfType(Of DataGridEditor)().First()
    End Function

    ' The cell editor's text box, which shows the current cell's markup.
    Friend Shared Function CellTextOf(ByVal editor As DataGridEditor) As SyntaxEditor
        Return editor.CurrentCellEditor.Controls.OfType(Of SyntaxEditor)().First()
    End Function

    Friend Shared Function WriteLayout(ByVal xml As String) As String
        ' The "N" format gives 32 hex digits with no dashes, so each call writes a fresh file and
        ' tests never share one; the files are left in the temp folder.
        Dim file As String = Path.Combine(Path.GetTempPath(), "gv-layout-" & Guid.NewGuid().ToString("N") & ".xml")
        System.IO.File.WriteAllText(file, xml)
        Return file
    End Function

    <Fact>
    Public Sub ShowsTheLayoutFileItIsStartedOn()
        Using form As MainForm = StartOn(WriteLayout(TwoSections))
            Dim grid As Grid = EditorOf(form).CurrentGrid
            ' The grid is larger than the layout needs, with at least 20 rows and 20 columns.
            Assert.True(grid.RowCount >= 20 AndAlso grid.ColumnCount >= 20)
            ' Each section takes a heading row followed by its own rows, so the layout's header
            ' row lands in grid row 1 and the repeater row in grid row 3.
            Assert.Equal("Column headings", DirectCast(grid.Rows(0), GridRow).SectionHeaderText)
            Assert.Equal("Table row", DirectCast(grid.Rows(2), GridRow).SectionHeaderText)
            Dim merged As GridCell = grid.GetCell(1, 0)
            Assert.Equal(2, merged.CellSpan)
            ' The spanned cell reports its spanning cell through SpannedBy.
            Assert.Same(merged, grid.GetCell(1, 1).SpannedBy)
            Assert.Equal("L2", grid.GetCell(1, 2).GetFormattedValueString())
            Assert.Equal(New String() {"V1", "V2", "V3"}, Enumerable.Range(0, 3).Select(Function(c) grid.GetCell(3, c).GetFormattedValueString()).ToArray())
            ' The cell editor below shows the current cell's markup.
            Dim text As SyntaxEditor = CellTextOf(EditorOf(form))
            ' The editor shows the raw, unescaped markup rather than the formatted field name.
            Assert.Equal(DirectCast(grid.CurrentCell, GridCell).StringValue, text.Text)
            Assert.Contains("GEN:Field", text.Text)
        End Using
        ' A one-section layout: the third cell spans two rows, so the next row's third cell goes to the fourth column.
        Using form As MainForm = StartOn(WriteLayout("<LayoutDefinition><DataLayout Name=""Repeater""><Row Section=""Repeater"">" & _
            "<Cell><Value>A</Value></Cell><Cell><Value>B</Value></Cell><Cell><CellAttributes><Attribute Name=""rowspan"" AttributeValue=""2""/></CellAttributes><Value>C</Value></Cell><Cell><Value>D</Value></Cell></Row>" & _
            "<Row Section=""Repeater""><Cell><Value>E</Value></Cell><Cell><Value>F</Value></Cell><Cell><Value>G</Value></Cell></Row></DataLayout></LayoutDefinition>"), "RecordControlDataView")
            Dim grid As Grid = EditorOf(form).CurrentGrid
            ' Row one fills columns 0 to 3 with A, B, C, D; in row two E and F take columns 0 and
            ' 1, column 2 is still held by C's rowspan, so G moves to column 3. SpannedBy also
            ' returns a plain cell itself.
            Assert.Equal(New String() {"E", "F", "C", "G"}, Enumerable.Range(0, 4).Select(Function(c) grid.GetCell(2, c).SpannedBy.StringValue).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ShowsTheTablePanelPrototypeWithoutAFile()
        Using form As MainForm = StartOn()
            Dim grid As Grid = EditorOf(form).CurrentGrid
            ' With no file argument the prototype layout is loaded instead.
            Assert.Equal("Field1Label", grid.GetCell(1, 0).GetFormattedValueString())
            Assert.Equal("Totals", DirectCast(grid.Rows(4), GridRow).SectionHeaderText)
            ' The window's size is stored on close and taken by the next start.
            form.Size = New Drawing.Size(900, 640)
            form.Close()
            ' The width is kept as the string "900".
            Assert.Equal("900", DesignerSettings.Current.WindowWidth)
        End Using
        Using form As MainForm = StartOn()
            ' A new form reads the stored height at start-up.
            Assert.Equal(640, form.Height)
        End Using
    End Sub

End Class
