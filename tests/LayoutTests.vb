Imports Xunit

Public Class LayoutTests

    ''' <summary>
    ''' Unlike the GridTests helper, this Cell sets no class attribute.
    ''' </summary>
    Private Shared Function Cell(ByVal value As String, Optional ByVal colspan As Integer = 1, Optional ByVal rowspan As Integer = 1) As ColumnControl
        Dim c As New ColumnControl()
        c.Value = value
        c.CellSpan = colspan
        c.RowSpan = rowspan
        Return c
    End Function

    ''' <summary>
    ''' Every row of the layout gets the same section; a test that needs another section changes the
    ''' row afterwards.
    ''' </summary>
    Private Shared Function Layout(ByVal name As String, ByVal section As RowSectionType, ByVal ParamArray rows()() As ColumnControl) As DataLayout
        Dim l As New DataLayout()
        l.Name = name
        l.Row = New RowControl(rows.Length - 1) {}
        For i As Integer = 0 To rows.Length - 1
            l.Row(i) = New RowControl()
            l.Row(i).Section = section
            l.Row(i).Cell = rows(i)
        Next
        Return l
    End Function

    <Fact>
    Public Sub DefaultSelectedColumn_IsFirstTaggedColumnAcrossSections_CountingSpans()
        ' Headings: tag in the cell after a 2-wide one -> column 2. Rows: lower-case GEN:Record in column 1.
        Dim headings = Layout("AboveNonRepeater", RowSectionType.Header, {Cell("Text", 2), Cell("<GEN:FieldLabel Name=""F1Label""/>")})
        ' The lower-case record tag sits in column 1, before the FieldValue in column 2.
        Dim rows = Layout("Repeater", RowSectionType.Repeater, {Cell("x"), Cell("<gen:record Name=""R""/>"), Cell("<GEN:FieldValue Name=""F0""/>")})
        Dim sections() As LayoutSection = {New LayoutSection(headings, ""), New LayoutSection(rows, "")}
        ' With both sections and True, the record column of the Repeater, 1, comes before the
        ' heading tag's column 2.
        Assert.Equal(1, New GridLayout(GridType.TableControlDataView, sections, True).DefaultSelectedColumnIndex)
        ' With the headings alone, "Text" covers columns 0 and 1, so the FieldLabel cell starts at
        ' column 2.
        Assert.Equal(2, New GridLayout(GridType.TableControlDataView, {sections(0)}, True).DefaultSelectedColumnIndex)
        ' With False, or with a RecordControlDataView, the index stays 0 whatever the tags.
        Assert.Equal(0, New GridLayout(GridType.TableControlDataView, sections, False).DefaultSelectedColumnIndex)
        Assert.Equal(0, New GridLayout(GridType.RecordControlDataView, sections, True).DefaultSelectedColumnIndex)
    End Sub

    <Fact>
    Public Sub LayoutSection_GivesHeaderName_FreshDefaultAttributes_AndSectionName()
        Dim l = Layout("AboveNonRepeater", RowSectionType.Header, {Cell("a")})
        Dim s As New LayoutSection(l, "thc", "", "col", "tr")
        Assert.Equal("Column headings", s.SectionHeaderDisplayName)
        Assert.Equal(SectionNameType.AboveNonRepeater, s.SectionName)
        Dim attrs = s.GetClonedDefaultAttributes()
        ' The defaults hold class from the second argument and scope from the fourth; the empty
        ' third argument adds nothing.
        Assert.Equal({"class=thc", "scope=col"}, Array.ConvertAll(attrs, Function(a) a.Name & "=" & a.AttributeValue))
        ' Each call returns new copies, so changing one leaves the section's own defaults as they
        ' were.
        attrs(0).AttributeValue = "changed"
        Assert.Equal("thc", AttributeType.GetAttributeValue(s.GetClonedDefaultAttributes(), "class"))
        Assert.Equal("tr", AttributeType.GetAttributeValue(s.GetClonedDefaultRowAttributes(), "class"))
        Dim other = Layout("Repeater", RowSectionType.Repeater, {Cell("b")})
        Dim g As New GridLayout(GridType.TableControlDataView, {s, New LayoutSection(other, "")})
        ' GetDataLayouts gives back the sections' layouts in section order.
        Assert.Equal({l, other}, g.GetDataLayouts())
    End Sub

    <Fact>
    Public Sub GetPrototype_LoadsTheFileOfEveryGridType()
        ' These are the layout names expected in the prototype file of each grid type, separated
        ' by spaces.
        Dim expected As New Dictionary(Of GridType, String) From {
            {GridType.TableControlDataView, "AboveNonRepeater Repeater BelowNonRepeater"},
            {GridType.RecordControlDataView, "Repeater"}, {GridType.Button, "Button"},
            {GridType.SearchandFilter, "SearchandFilter"}, {GridType.PageButton, "PageButtons"}, {GridType.EmptyPanel, "EmptyPanel"}}
        ' Every enum value is looked up in expected, so a GridType with no entry there fails with
        ' KeyNotFoundException.
        For Each t As GridType In [Enum].GetValues(GetType(GridType))
            Dim def As LayoutDefinition = New GridLayout(t, Nothing).GetPrototype()
            Assert.Equal(expected(t), String.Join(" ", Array.ConvertAll(def.DataLayout, Function(d) d.Name)))
            For Each d As DataLayout In def.DataLayout
                ' Each prototype layout's name also parses to a SectionName with the same text.
                Assert.Equal(d.Name, New LayoutSection(d, "").SectionName.ToString())
            Next
        Next
        Dim table = New GridLayout(GridType.TableControlDataView, Nothing).GetPrototype()
        ' DataLayout(1) is the Repeater layout of the table prototype; this reads the second cell
        ' of its first Repeater row.
        Dim repeaterRows = table.DataLayout(1).GetRowsByType(RowSectionType.Repeater)
        Assert.Equal("<GEN:FieldValue Name=""Field2""/>", repeaterRows(0).Cell(1).Value)
        ' The prototype's heading layout spans two columns.
        Assert.Equal(2, table.DataLayout(0).GetNumOfBlockInCol())
    End Sub

    <Fact>
    Public Sub DataLayout_CountsBlocksWithSpans_AndClonesDeeply()
        ' Row 0: A (2 rows high), B (2 wide) -> columns 0..2. Row 1: C flows past A to column 1.
        ' Row 2 (a Totals row): D is 2 rows high, so the layout takes 4 rows.
        Dim l = Layout("Repeater", RowSectionType.Repeater, {Cell("A", 1, 2), Cell("B", 2)}, {Cell("C"), Cell("E"), Cell("F")}, {Cell("D", 1, 2)})
        ' Layout gives every row the Repeater section, so the third row is set to Totals
        ' afterwards.
        l.Row(2).Section = RowSectionType.Totals
        ' A covers rows 0 and 1 and D covers rows 2 and 3, which makes 4 rows. In row 1, A still
        ' holds column 0, so C, E and F land in columns 1 to 3, which makes 4 columns.
        Assert.Equal(4, l.GetNumOfBlockInRow())
        Assert.Equal(4, l.GetNumOfBlockInCol())
        ' The Repeater rows 0 and 1 give 2, and the one Totals row gives 2 because D is two rows
        ' high.
        Assert.Equal(2, l.GetNumOfBlockInRowForSection(RowSectionType.Repeater))
        Assert.Equal(2, l.GetNumOfBlockInRowForSection(RowSectionType.Totals))
        Assert.Empty(l.GetRowsByType(RowSectionType.Header))

        ' Each change to the copy touches a cell value, a span or the Prolog. The asserts that
        ' follow show the original unchanged, so all three are copied and not shared.
        Dim copy = l.Clone()
        copy.Row(0).Cell(0).Value = "changed"
        copy.Row(0).Cell(1).CellSpan = 1
        copy.Prolog.Value = "changed"
        Assert.Equal("A", l.Row(0).Cell(0).Value)
        Assert.Equal(2, l.Row(0).Cell(1).CellSpan)
        ' The Prolog of a new DataLayout reads as an empty string, and the copy's change does not
        ' reach it.
        Assert.Equal("", l.Prolog.Value)
        Assert.Equal(RowSectionType.Totals, copy.Row(2).Section)
    End Sub

End Class
