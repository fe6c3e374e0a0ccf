Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Parser

<Assembly: InternalsVisibleTo("GalvaVikDesigner.Tests")>

''' <summary>
''' Answers the commands the layout grid sends through DataGridEditor.SendCommand: fresh ids, the
''' edit commands (the copied block is kept here, the grid does the cell work), tag renames, tab
''' containers, blank panels and the page directive. Commands for parts of the designer that this
''' program does not hold are left unanswered (ReturnObj stays Nothing), which the grid already
''' handles.
''' </summary>
Public Class GridCommands

    Private Enum CopiedKind
        None
        Tag
        Cells
        Rows
        Columns
    End Enum

    Private _editor As DataGridEditor
    ' Ids given out. They stay taken until the grid reports them removed.
    Private _usedIds As New Hashtable(StringComparer.OrdinalIgnoreCase)

    ' What the last CopyCells kept: the selected tag's markup, or the selected cells, rows or
    ' columns as the layout the grid gives for them.
    Private _copiedKind As CopiedKind = CopiedKind.None
    Private _copiedTag As String
    Private _copied As DataLayout
    Private _copiedColumnCount As Integer

    ''' <summary>
    ''' Asks the user for texts: the dialog's title, the fields' labels and their current values.
    ''' Gives the new values, or Nothing when cancelled. Tests put their own answer here.
    ''' </summary>
    Friend AskTexts As Func(Of String, String(), String(), String()) = AddressOf TextsDialog.Ask

    Public Sub New(ByVal editor As DataGridEditor)
        _editor = editor
    End Sub

    Public Sub Answer(ByVal command As DataGridCommand)
        Dim grid As Grid = _editor.CurrentGrid
        Select Case command.CommandType
            Case CommandType.GetNewID, CommandType.NewGUID
                command.ReturnObj = NewId(CStr(command.Param(0)))
            Case CommandType.ProcessAttributeID
                command.ReturnObj = NewId(CStr(command.Param))
            Case CommandType.CanEditCopy, CommandType.CanCut
                command.ReturnObj = SelectionKind(grid) <> CopiedKind.None
            Case CommandType.CanEditPaste
                command.ReturnObj = CanPaste(grid)
            Case CommandType.CopyCells
                Keep(grid)
            Case CommandType.PasteCells
                If CanPaste(grid) Then Paste(grid)
            Case CommandType.OpenRenameTagDialog
                command.ReturnObj = RenameTag(DirectCast(command.Param, Tag))
            Case CommandType.CreateTabContainer
                command.ReturnObj = "<GEN:TabContainer Name=""" & NewId("TabContainer1") & """><GEN:TabPanel Name=""" & _
                                    NewId("TabPanel1") & """>" & CStr(command.Param(0)) & "</GEN:TabPanel></GEN:TabContainer>"
            Case CommandType.RemoveTabContainer
                command.ReturnObj = RemoveTabContainers(CStr(command.Param))
            Case CommandType.CreateBlankPanel
                command.ReturnObj = "<GEN:Panel Name=""" & NewId("Panel1") & """></GEN:Panel>"
            Case CommandType.PageDirective
                command.ReturnObj = EditPageDirective(grid.LayoutManager.DataLayout)
        End Select
    End Sub

    ''' <summary>
    ''' The given id when no cell, row or tag of the layout uses it and it was not given out yet,
    ''' else the id with the first free number in place of its trailing digits.
    ''' </summary>
    Public Function NewId(ByVal baseId As String) As String
        Dim used As Hashtable = UsedIds()
        Dim stem As String = baseId.TrimEnd("0123456789".ToCharArray())
        If stem = "" Then stem = "id"
        Dim id As String = baseId
        Dim n As Integer = 1
        Do While id = "" OrElse used.ContainsKey(id)
            id = stem & n
            n += 1
        Loop
        _usedIds(id) = True
        Return id
    End Function

    ''' <summary>
    ''' Ids and tag names the grid reports removed are free again.
    ''' </summary>
    Public Sub ReleaseIds(ByVal e As RemoveFromGridEventArgs)
        If e.Ids IsNot Nothing Then
            For Each id As Object In e.Ids
                If id IsNot Nothing Then _usedIds.Remove(id.ToString())
            Next
        End If
        If e.Tags IsNot Nothing Then
            For Each t As Tag In e.Tags
                _usedIds.Remove(t.Identifier)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The ids given out and every id the grid holds: the table's, row and cell id attributes and
    ''' the identifiers of the gen: and asp: tags.
    ''' </summary>
    Private Function UsedIds() As Hashtable
        Dim ids As New Hashtable(_usedIds, StringComparer.OrdinalIgnoreCase)
        AddId(ids, AttributeType.GetAttributeValue(_editor.GetDataLayout(False).TableAttributes, "id"))
        For Each row As GridRow In _editor.CurrentGrid.Rows
            AddId(ids, AttributeType.GetAttributeValue(row.Attributes, "id"))
            For Each cell As GridCell In row.Cells
                AddId(ids, AttributeType.GetAttributeValue(cell.Attributes, "id"))
                For Each t As Tag In cell.GetGenAndASPXTagsInAllDomLevel()
                    AddId(ids, t.Identifier)
                Next
            Next
        Next
        Return ids
    End Function

    Private Shared Sub AddId(ByVal ids As Hashtable, ByVal id As String)
        If Not String.IsNullOrEmpty(id) Then ids(id) = True
    End Sub

#Region " Copy and paste "

    ''' <summary>
    ''' What Copy or Cut takes, in the order the grid's RemoveFromSelection removes it: the
    ''' selected tag, else the selected cells, rows or columns.
    ''' </summary>
    Private Shared Function SelectionKind(ByVal grid As Grid) As CopiedKind
        If grid.GetSelectedTag() IsNot Nothing Then Return CopiedKind.Tag
        If grid.GetSelectedCells().Count > 0 Then Return CopiedKind.Cells
        If grid.GetSelectedRows().Count > 0 Then Return CopiedKind.Rows
        If grid.GetSelectedColumns().Count > 0 Then Return CopiedKind.Columns
        Return CopiedKind.None
    End Function

    ''' <summary>
    ''' Keeps what Copy or Cut takes: the selected tag's markup, or the selection as the grid gives
    ''' it for a drag.
    ''' </summary>
    Private Sub Keep(ByVal grid As Grid)
        _copiedKind = SelectionKind(grid)
        Select Case _copiedKind
            Case CopiedKind.None
                Return
            Case CopiedKind.Tag
                _copiedTag = grid.GetSelectedTag().GetFullTagValueWithChild()
                Return
            Case CopiedKind.Columns
                _copiedColumnCount = grid.GetSelectedColumns().Count
        End Select
        _copied = grid.GetDataLayout(True, True).Clone()
    End Sub

    ''' <summary>
    ''' A tag goes into the current cell. A block of cells goes over the cells from the current
    ''' cell on, which it must fit without crossing a section header. Rows go in above the current
    ''' row and columns left of the current column, where no merge crosses, and each section's part
    ''' of the columns must fit the section.
    ''' </summary>
    Private Function CanPaste(ByVal grid As Grid) As Boolean
        Dim cell As GridCell = DirectCast(grid.CurrentCell, GridCell)
        If _copiedKind = CopiedKind.None OrElse cell Is Nothing OrElse cell.IsSectionHeader Then Return False
        cell = cell.SpannedBy
        Select Case _copiedKind
            Case CopiedKind.Cells
                Dim rows As Integer = _copied.GetNumOfBlockInRow()
                If rows = 0 OrElse cell.RowIndex + rows > grid.RowCount OrElse _
                   cell.ColumnIndex + _copied.GetNumOfBlockInCol() > grid.ColumnCount Then Return False
                Return Not grid.HasSectionHeader(cell.RowIndex, rows)
            Case CopiedKind.Rows
                Return _copied.Row.Length > 0 AndAlso _copied.GetNumOfBlockInCol() <= grid.ColumnCount AndAlso Not cell.Row.HasCellMergeToTop()
            Case CopiedKind.Columns
                Dim sections() As RowSectionType = grid.GetRowSections()
                For i As Integer = 0 To sections.Length - 1
                    If _copied.GetNumOfBlockInRowForSection(sections(i)) > grid.GetSectionRowSize(i) Then Return False
                Next
                Return Not cell.Column.HasCellMergeToLeft()
        End Select
        Return True
    End Function

    Private Sub Paste(ByVal grid As Grid)
        Dim cell As GridCell = DirectCast(grid.CurrentCell, GridCell).SpannedBy
        If _copiedKind = CopiedKind.Tag Then
            cell.AddTag(FreshNames(_copiedTag))
            Return
        End If
        Dim block As DataLayout = FreshIds(_copied)
        Select Case _copiedKind
            Case CopiedKind.Cells
                ' What lies under the block, whole merges included, is emptied first, as a drop
                ' of cells does.
                grid.RemoveCells(grid.GetSpannedCells(cell.ColumnIndex, cell.RowIndex, block.GetNumOfBlockInCol(), block.GetNumOfBlockInRow()), True)
                grid.ReplaceCells(block, cell)
            Case CopiedKind.Rows
                Dim index As Integer = cell.RowIndex
                grid.InsertRowAbove(index, block.GetNumOfBlockInRow())
                grid.ReplaceCells(block, grid.GetCell(index, 0), True)
            Case CopiedKind.Columns
                ' Section by section, as CopyColumns does.
                Dim index As Integer = cell.ColumnIndex
                grid.InsertColLeft(index, _copiedColumnCount)
                Dim sections() As RowSectionType = grid.GetRowSections()
                For i As Integer = 0 To sections.Length - 1
                    Dim part As New DataLayout()
                    part.Row = block.GetRowsByType(sections(i))
                    Dim first As GridCell = grid.GetFirstCellInSection(i)
                    If part.Row.Length > 0 AndAlso first IsNot Nothing Then grid.ReplaceCells(part, grid.GetCell(first.RowIndex, index))
                Next
        End Select
    End Sub

    ''' <summary>
    ''' A copy of the block whose cell ids, tag names and, for whole rows, row ids no other ones
    ''' use.
    ''' </summary>
    Private Function FreshIds(ByVal layout As DataLayout) As DataLayout
        Dim block As DataLayout = layout.Clone()
        For Each row As RowControl In block.Row
            If _copiedKind = CopiedKind.Rows AndAlso AttributeType.HasAttribute(row.RowAttributes, "id") Then
                AttributeType.AddOrUpdateAttribute(row.RowAttributes, "id", NewId(AttributeType.GetAttributeValue(row.RowAttributes, "id")))
            End If
            For Each cell As ColumnControl In row.Cell
                If AttributeType.HasAttribute(cell.CellAttributes, "id") Then
                    AttributeType.AddOrUpdateAttribute(cell.CellAttributes, "id", NewId(AttributeType.GetAttributeValue(cell.CellAttributes, "id")))
                End If
                If Not String.IsNullOrEmpty(cell.Value) Then cell.Value = FreshNames(cell.Value)
            Next
        Next
        Return block
    End Function

    ''' <summary>
    ''' The markup with a name no other tag uses on each of its gen: and asp: tags. Inner tags go
    ''' first, since renaming a tag rebuilds its content.
    ''' </summary>
    Friend Function FreshNames(ByVal markup As String) As String
        Dim parser As New ASPXParser()
        parser.Parse(markup)
        Dim tags As ArrayList = parser.GenAndAspInAllDomLevel
        tags.Reverse()
        For Each t As Tag In tags
            If t.HasIdentifier Then
                Dim name As String = NewId(t.Identifier)
                If name <> t.Identifier Then SetIdentifier(t, name)
            End If
        Next
        Return parser.ToString()
    End Function

#End Region

#Region " Tags, panels and the page directive "

    ''' <summary>
    ''' Renames the tag in its cell's markup, which the grid then writes back from t.Parser. A name
    ''' that is empty, unchanged or already used renames nothing.
    ''' </summary>
    Private Function RenameTag(ByVal t As Tag) As Boolean
        If t Is Nothing Then Return False
        Dim answer() As String = AskTexts("Rename " & t.LocalName, New String() {"Name:"}, New String() {t.Identifier})
        If answer Is Nothing Then Return False
        Dim name As String = answer(0).Trim()
        If name = "" OrElse name = t.Identifier OrElse UsedIds().ContainsKey(name) Then Return False
        _usedIds.Remove(t.Identifier)
        Return SetIdentifier(t, name)
    End Function

    ''' <summary>
    ''' Puts name in the attribute that t.Identifier reads (Name for gen: tags, ID for asp: tags,
    ''' each falling back on the other): t is replaced in its parser's tree by a tag parsed from its
    ''' markup with the new start tag. False when the value is not quoted.
    ''' </summary>
    Private Shared Function SetIdentifier(ByVal t As Tag, ByVal name As String) As Boolean
        Dim attribute As String = If(t.Name.StartsWith("asp:", StringComparison.OrdinalIgnoreCase), "ID", "Name")
        If t.GetAttribute(attribute) = "" Then attribute = If(attribute = "ID", "Name", "ID")
        Dim pattern As New Regex("(\s" & attribute & "\s*=\s*([""']))" & Regex.Escape(t.GetAttribute(attribute)) & "\2", RegexOptions.IgnoreCase)
        If Not pattern.IsMatch(t.Value) Then Return False
        Dim startTag As String = pattern.Replace(t.Value, Function(m As Match) m.Groups(1).Value & name & m.Groups(2).Value, 1)
        Dim scratch As New ASPXParser()
        scratch.Parse(startTag & t.GetFullTagValueWithChild().Substring(t.Value.Length))
        t.Parent.ChildTags.InsertBefore(t, DirectCast(scratch.GetRoot().ChildTags.ToArrayList()(0), Tag))
        t.Parser.Remove(t, True)
        Return True
    End Function

    ''' <summary>
    ''' The markup with each tab container at its top level replaced by the content of its tab
    ''' panels.
    ''' </summary>
    Private Function RemoveTabContainers(ByVal markup As String) As String
        Dim parser As New ASPXParser()
        parser.Parse(markup)
        For Each container As Tag In parser.GenAndAspInCurrentDomLevel
            If container.Name.ToUpperInvariant() <> "GEN:TABCONTAINER" Then Continue For
            For Each panel As Tag In container.ChildTags.ToArrayList()
                If panel.Name.ToUpperInvariant() = "GEN:TABPANEL" Then
                    _usedIds.Remove(panel.Identifier)
                    parser.Remove(panel, False)
                End If
            Next
            _usedIds.Remove(container.Identifier)
            parser.Remove(container, False)
        Next
        Return parser.ToString()
    End Function

    ''' <summary>
    ''' A layout carrying the Prolog and Epilog the user gives, or Nothing when cancelled.
    ''' </summary>
    Private Function EditPageDirective(ByVal layout As DataLayout) As DataLayout
        Dim answer() As String = AskTexts("Page Directive", New String() {"Prolog:", "Epilog:"}, _
                                          New String() {If(layout.Prolog Is Nothing, "", layout.Prolog.Value), If(layout.Epilog Is Nothing, "", layout.Epilog.Value)})
        If answer Is Nothing Then Return Nothing
        Dim result As New DataLayout()
        result.Prolog.Value = answer(0)
        result.Epilog.Value = answer(1)
        Return result
    End Function

#End Region

End Class
