Imports System.Drawing
Imports System.Windows.Forms
Imports GalvaVik.Designer.CustomDataGrid
Imports Xunit

''' <summary>
''' The layout manager and the Grid, on a form shown under Xvfb.
''' </summary>
Public Class GridTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and disposes it afterwards, so each
    ''' grid from NewGrid lives on its own form and goes away with it.
    ''' </summary>
    Private ReadOnly _form As New Form()

    ''' <summary>
    ''' Disposing a Form also disposes the controls it contains, so this releases the DataGridEditor
    ''' that NewGrid docks into the form.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
    End Sub

    ''' <summary>
    ''' Each cell gets class "c", so Dump writes "c" after every span, for example "H(2x1c)";
    ''' colspan and rowspan default to one.
    ''' </summary>
    Private Shared Function Cell(ByVal value As String, Optional ByVal colspan As Integer = 1, Optional ByVal rowspan As Integer = 1) As ColumnControl
        Dim c As New ColumnControl()
        c.Value = value
        AttributeType.AddOrUpdateAttribute(c.CellAttributes, "class", "c")
        c.CellSpan = colspan
        c.RowSpan = rowspan
        Return c
    End Function

    ' A section layout; row i gets class "r<i>".
    Private Shared Function Layout(ByVal name As String, ByVal ParamArray rows()() As ColumnControl) As DataLayout
        Dim l As New DataLayout()
        l.Name = name
        ' The upper bound is rows.Length - 1, so there is one RowControl per row given. With no
        ' rows, as for BelowNonRepeater in GetDataLayout_GivesBackTheLoadedLayout, this is New
        ' RowControl(-1) {}, an empty array.
        l.Row = New RowControl(rows.Length - 1) {}
        For i As Integer = 0 To rows.Length - 1
            l.Row(i) = New RowControl()
            l.Row(i).Cell = rows(i)
            AttributeType.AddOrUpdateAttribute(l.Row(i).RowAttributes, "class", "r" & i)
        Next
        Return l
    End Function

    Private Function NewGrid(ByVal ParamArray layouts() As DataLayout) As Grid
        ' The second and fifth constructor arguments are the default cell class and the default
        ' row class, as LayoutTests shows with "thc" and "tr". Here they become "def" and "row"
        ' followed by the layout's name.
        Dim sections() As LayoutSection = Array.ConvertAll(layouts, Function(l) New LayoutSection(l, "def" & l.Name, "", "", "row" & l.Name))
        Dim editor As New DataGridEditor()
        editor.Dock = DockStyle.Fill
        _form.Size = New Size(1000, 800)
        _form.Controls.Add(editor)
        ' Show creates the window handles, which needs a display; the class summary runs these
        ' tests under Xvfb for that reason. Initialize therefore works on an editor that is
        ' already on screen and fills the 1000 by 800 form.
        _form.Show()
        editor.Initialize(New BaseLayout(New GridLayout(GridType.TableControlDataView, sections)), Nothing)
        Return editor.CurrentGrid
    End Function

    ' Per row: section, row class, then each cell as value(colspan x rowspan, class).
    Private Shared Function Dump(ByVal layout As DataLayout) As String
        ' Section name and row class are joined with nothing between them. A Header row of class
        ' r0 with a cell H two wide gives "Headerr0:H(2x1c)", and rows are separated by " / ".
        Return String.Join(" / ", layout.Row.Select(Function(r) r.Section.ToString() & AttributeType.GetAttributeValue(r.RowAttributes, "class") & ":" &
            String.Join(",", r.Cell.Select(Function(c) c.Value & "(" & c.CellSpan & "x" & c.RowSpan & AttributeType.GetAttributeValue(c.CellAttributes, "class") & ")"))))
    End Function

    <Fact>
    Public Sub BaseLayout_MapsSections_JoinsTheirRows_AndJoinsThePrototype()
        Dim sections() As LayoutSection = {New LayoutSection(Layout("AboveNonRepeater", {Cell("h")}), "thc", "", "col", "thr"),
            New LayoutSection(Layout("Repeater", {Cell("a")}, {Cell("b")}), "ttc"),
            New LayoutSection(Layout("PageButtons", {Cell("p")}), "pbc"),
            New LayoutSection(Layout("Button", {Cell("x")}), "bc")}
        Dim mgr As New BaseLayout(New GridLayout(GridType.TableControlDataView, sections))
        ' PageButtons and Button share Others; the first of them gives its header and defaults.
        Assert.Equal({RowSectionType.Header, RowSectionType.Repeater, RowSectionType.Others}, mgr.RowSections)
        ' The sections' rows are joined in section order, and each layout's rows stay in their own
        ' order, so the two Repeater rows a and b stay together.
        Assert.Equal("Header:h / Repeater:a / Repeater:b / Others:p / Others:x",
                     String.Join(" / ", mgr.DataLayout.Row.Select(Function(r) r.Section.ToString() & ":" & r.Cell(0).Value)))
        ' Header and Repeater give fixed texts. The merged Others section takes its text from the
        ' first layout merged into it, PageButtons.
        Assert.Equal({"Column headings", "Table row", "PageButtons"}, mgr.RowSections.Select(Function(s) mgr.GetSectionHeaderText(s)).ToArray())
        ' Column 4 lies past the single Repeater cell and still gets the section's default class
        ' "ttc".
        Assert.Equal("ttc", AttributeType.GetAttributeValue(mgr.GetCellAttribute(4, RowSectionType.Repeater), "class"))
        Assert.Equal("pbc", AttributeType.GetAttributeValue(mgr.GetCellAttribute(0, RowSectionType.Others), "class"))
        Assert.Equal("thr", AttributeType.GetAttributeValue(mgr.GetRowAttribute(RowSectionType.Header), "class"))

        Dim proto As DataLayout = mgr.GetPrototype()
        ' Prototype cell values are tags with a quoted Name. Split on the quote character takes
        ' element 1, the first quoted text, so a value such as <GEN:FieldValue Name="Field1"/>
        ' gives Field1.
        Assert.Equal("Header:Field1Label / Repeater:Field1", String.Join(" / ", proto.Row.Select(Function(r) r.Section.ToString() & ":" & r.Cell(0).Value.Split(""""c)(1))))
    End Sub

    ' The edited layout comes back: what was loaded, sections, spans and
    ' attributes included, without the empty section and the padding.
    <Fact>
    Public Sub GetDataLayout_GivesBackTheLoadedLayout()
        ' H spans two columns and A spans two rows. BelowNonRepeater has no rows at all.
        Dim grid As Grid = NewGrid(Layout("AboveNonRepeater", {Cell("H", 2), Cell("t")}),
                                   Layout("Repeater", {Cell("A", 1, 2), Cell("b"), Cell("c")}, {Cell("d"), Cell("e")}),
                                   Layout("BelowNonRepeater"))
        Assert.Equal("Headerr0:H(2x1c),t(1x1c) / Repeaterr0:A(1x2c),b(1x1c),c(1x1c) / Repeaterr1:d(1x1c),e(1x1c)", Dump(grid.LayoutManager.DataLayout))
        ' Both layouts are compared through Dump, so the test compares content and not references.
        Assert.Equal(Dump(grid.LayoutManager.DataLayout), Dump(grid.GetDataLayout()))
    End Sub

    ' CopyRows gives each of its rowCount target rows its source row's
    ' attributes; GetColumns and GetRows keep each index inside the grid.
    <Fact>
    Public Sub CopyRows_GivesEveryTargetRowItsSourceRowAttributes()
        Dim grid As Grid = NewGrid(Layout("Button", {Cell("a")}, {Cell("b")}))
        ' The arguments are column, row, width and height, so this selects column 0, rows 0 and 1.
        grid.SetSpannedCellSelected(0, 0, 1, 1)
        ' This copies two rows starting at row 0 to row 2, so rows 0 to 3 then read a, b, a, b.
        grid.CopyRows(0, 2, 2)
        Assert.Equal("a,b,a,b", String.Join(",", Enumerable.Range(0, 4).Select(Function(r) grid.GetCell(r, 0).StringValue)))
        Assert.Equal(",,r0,r1", String.Join(",", Enumerable.Range(0, 4).Select(Function(r) AttributeType.GetAttributeValue(grid.GetRow(r).Attributes, "class"))))
    End Sub

    ' A cell whose value was never set takes the tag added to it as its content.
    <Fact>
    Public Sub AddTag_OnANewCell_StoresTheContent()
        Dim cell As New CustomDataGridViewCell()
        cell.AddTag(" <GEN:Label Name=""a""/> ")
        ' The surrounding spaces of the added tag do not reach the stored value.
        Assert.Equal("<GEN:Label Name=""a""/>", cell.Value)
    End Sub

    <Fact>
    Public Sub GetColumns_KeepsOnlyColumnsInTheGrid()
        Dim grid As Grid = NewGrid(Layout("Button", {Cell("a")}))
        ' A request for columns -1 and 0 keeps only column 0. A request for 19 to 21 keeps only
        ' column 19, so this grid has 20 columns.
        Assert.Equal({grid.Columns(0)}, grid.GetColumns(-1, 2).ToArray())
        Assert.Equal({grid.Columns(19)}, grid.GetColumns(19, 3).ToArray())
    End Sub

    <Fact>
    Public Sub GetRows_KeepsOnlyRowsInTheGrid()
        Dim grid As Grid = NewGrid(Layout("Button", {Cell("a")}))
        ' The same bounds apply to rows, and the grid has 20 rows.
        Assert.Equal({grid.Rows(0)}, grid.GetRows(-1, 2).ToArray())
        Assert.Equal({grid.Rows(19)}, grid.GetRows(19, 3).ToArray())
    End Sub

End Class
