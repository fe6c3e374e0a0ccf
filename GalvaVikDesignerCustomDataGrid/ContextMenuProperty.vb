''' <summary>
''' Works out which context menu items should be enabled for the current selection in a
''' CustomDataGridView, computing every flag once in the constructor and exposing it through
''' read-only properties. The constructor first loops over the selected cells, where some checks
''' switch items on and others switch them off, then clears the tab and merge items when any
''' selected cell has selected tags. Later steps look at the right-clicked process tag, whether
''' several cells are selected, and whether a cut or to-be-pasted block can land at the selection.
''' The flags are written only in the constructor, so they show the grid as it was when the object
''' was built.
''' </summary>
Public Class ContextMenuProperty

#Region "Fields"

    Private _cells As ArrayList
    ''' <summary>
    ''' Defaults below hold until the constructor overrides them; each later step only moves a flag
    ''' in one direction, so the order of steps decides the final value.
    ''' </summary>
    Private _insertTabEnabled As Boolean = True
    Private _removeTabEnabled As Boolean = False
    Private _cutEnabled As Boolean = True
    Private _pasteEnabled As Boolean = False
    Private _mergeEnabled As Boolean = False
    Private _unmergeEnabled As Boolean = False
    Private _renameEnabled As Boolean = False
    Private _deleteEnabled As Boolean = False
    Private _insertEnabled As Boolean = True
    Private _removeEnabled As Boolean = True
    Private _cellAttributesEnabled As Boolean = True
    Private _rowAttributesEnabled As Boolean = True
    Private _codeEnabled As Boolean = False
    Private _docEnabled As Boolean = False
    Private _propertiesEnabled As Boolean = True
    Private _stylesEnabled As Boolean = False
    Private _panelWizardEnabled As Boolean = True
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Used to get the context menu property from the current cell
    ''' </summary>
    Public Sub New(ByVal datagrid As CustomDataGridView)

        Dim selectedcells As ArrayList = datagrid.GetSelectedCells()
        Dim hasSelectedTags As Boolean = False

        For Each SelectedCell As CustomDataGridViewCell In selectedcells

            ' Uses Is, a reference comparison, so merge turns on as soon as any selected cell
            ' belongs to a different span owner than the first selected cell. The loop never runs
            ' on an empty selection, so index 0 is not read then.
            If (CType(selectedcells(0), CustomDataGridViewCell).SpannedBy Is _
               SelectedCell.SpannedBy) = False Then
                _mergeEnabled = True
            End If

            ' Unmerge turns on for any selected cell that lacks at least one of its four borders.
            If SelectedCell.Border.Left = True AndAlso SelectedCell.Border.Right = True AndAlso _
                SelectedCell.Border.Top = True AndAlso SelectedCell.Border.Bottom = True Then
            Else
                _unmergeEnabled = True
            End If
            ' Insert tab is only ever switched off, so a single failing cell disables it for the
            ' whole selection.
            If SelectedCell.SpannedBy.Value.ToString.Trim = "" OrElse _
                datagrid.CellHasTabContainer(SelectedCell) = True Then
                _insertTabEnabled = False
            End If
            ' Remove tab can be switched back on by a later cell. With a header cell first and
            ' then a non-header cell that has a tab container, it ends up True, unless a tagged
            ' cell cancels it after the loop.
            If SelectedCell.SpannedBy.Value.ToString.Trim <> "" AndAlso _
                datagrid.CellHasTabContainer(SelectedCell) = True Then
                _removeTabEnabled = True
            End If

            ' Delete turns on if any selected cell has a non-empty value.
            If SelectedCell.Value.ToString <> "" Then
                _deleteEnabled = True
            End If

            ' This runs after the merge and tab checks for the same cell, so a cell with
            ' selected tags turns those items off again for that pass; after the loop they are
            ' turned off once more, so a later cell cannot turn them back on.
            If SelectedCell.HasSelectedTags = True Then
                hasSelectedTags = True
                ' cannot insert tab because it can only be inserted along the boundaries
                ' of a "top" or "bottom" but NOT "header".
                _insertTabEnabled = False
                _removeTabEnabled = False
                _cutEnabled = True
                ' cannot merge cell because merging cell can only happen for a continuos
                ' section of cells that does NOT contain tag
                _mergeEnabled = False
                _unmergeEnabled = False
            End If

            If datagrid.GetCellSection(SelectedCell) = SectionNameType.Header Then
                _insertTabEnabled = False
                _removeTabEnabled = False
            End If
        Next
        ' Insert tab needs no reset here because nothing in the loop sets it back to True.
        If hasSelectedTags Then
            _removeTabEnabled = False
            _mergeEnabled = False
            _unmergeEnabled = False
        End If

        ' rename context menu item only applies to tags

        Dim processtag As ASPXParser.Parser.Tag = datagrid.GetRightClickProcessTag()
        ' Without a right-clicked tag, rename, doc and code stay False and properties stays True.
        If processtag IsNot Nothing Then
            ' Rename needs a single selected cell. Doc and code also need a case-insensitive
            ' "gen:" prefix and a non-empty "name" attribute.
            If datagrid.IsMultipleCellSelected = False Then
                If processtag.Name.StartsWith("gen:", StringComparison.InvariantCultureIgnoreCase) Then
                    If processtag.GetAttribute("name") <> "" Then
                        _docEnabled = True
                        _codeEnabled = True
                    End If
                End If
                _renameEnabled = True
            End If

            ' Checked whether or not several cells are selected, so any non-"gen:" tag hides
            ' properties.
            If processtag.Name.StartsWith("gen:", StringComparison.InvariantCultureIgnoreCase) = False Then
                _propertiesEnabled = False
            End If
        End If

        ' Under a multiple selection the cell and row attribute items and insert are turned off.
        If datagrid.IsMultipleCellSelected Then
            _cellAttributesEnabled = False
            _rowAttributesEnabled = False
            _insertEnabled = False
        End If

        ' These two flags change only in the block above, so styles ends up enabled exactly when a
        ' single cell is selected.
        If _cellAttributesEnabled = True OrElse _rowAttributesEnabled = True Then
            _stylesEnabled = True
        End If

        ' enable paste if there is a selected cut cell
        For Each Row As CustomDataGridViewRow In datagrid.Rows
            For Each Cell As CustomDataGridViewCell In Row.Cells
                If selectedcells.Count > 0 AndAlso _
                   datagrid.CurrentCell IsNot Nothing AndAlso _
                   Cell.HasCtrlToBeCut = True AndAlso _
                   datagrid.GetCellSection(Cell) = datagrid.GetCellSection(CType(selectedcells(0), _
                   CustomDataGridViewCell)) Then
                    _pasteEnabled = True
                End If
            Next
        Next

        ' X is used as the column and Y as the row, as the bounds test below shows.
        Dim selectedcelllocation As Point = datagrid.GetFirstSelectedCellLocation
        Dim firstselectedcell As CustomDataGridViewCell = _
            datagrid.GetCell(selectedcelllocation.Y, selectedcelllocation.X)

        ' An outer list of rows, each holding an ArrayList of cells. The outer count gives the
        ' block height and the count of its first row gives the width.
        Dim tobepastecellArray As ArrayList = datagrid.GetToBePasteCellsInRowAndCol
        If tobepastecellArray.Count > 0 Then
            Dim tobepastecellarraylistcount As Integer = tobepastecellArray.Count
            Dim tobepastecellarraylist0count As Integer = CType(tobepastecellArray(0), ArrayList).Count
            Dim selectedcellArray As ArrayList = datagrid.GetSelectedCellsInRowAndCol
            Dim selectedcellarraylistcount As Integer = selectedcellArray.Count
            Dim selectedcellarraylist0count As Integer = CType(selectedcellArray(0), ArrayList).Count
            Dim tobepastecell As CustomDataGridViewCell = datagrid.GetFirstToBePasteCell

            ' The block must fit inside the grid. For a block 2 rows high and 3 wide, placed at
            ' column 4 of a 6-column grid, 4+3=7 exceeds 6 and this path does not enable paste. At
            ' column 3, 3+3=6 passes.
            If selectedcelllocation.X + tobepastecellarraylist0count <= _
                    datagrid.Rows(0).Cells.Count AndAlso _
                    selectedcelllocation.Y + tobepastecellarraylistcount <= _
                    datagrid.Rows.Count Then

                ' Pasting is only offered within the section that the copied cells came from.
                If datagrid.GetCellSection(firstselectedcell) = _
                   datagrid.GetCellSection(tobepastecell) Then
                    ' select enough cell
                    If datagrid.GetSpannedCells(CType(firstselectedcell.ColumnIndex, _
                                                    Integer), CType(firstselectedcell.RowIndex, _
                                                    Integer), _
                                                    tobepastecellarraylist0count, _
                                                    tobepastecellarraylistcount).Count = _
                       tobepastecellarraylistcount * tobepastecellarraylist0count Then
                        _pasteEnabled = True
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Each property returns the flag as the constructor left it. None of them can change
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property InsertTabEnabled() As Boolean
        Get
            InsertTabEnabled = _insertTabEnabled
        End Get
    End Property

    Public ReadOnly Property RemoveTabEnabled() As Boolean
        Get
            RemoveTabEnabled = _removeTabEnabled
        End Get
    End Property

    Public ReadOnly Property CutEnabled() As Boolean
        Get
            CutEnabled = _cutEnabled
        End Get
    End Property

    Public ReadOnly Property PasteEnabled() As Boolean
        Get
            PasteEnabled = _pasteEnabled
        End Get
    End Property

    Public ReadOnly Property MergeEnabled() As Boolean
        Get
            MergeEnabled = _mergeEnabled
        End Get
    End Property

    Public ReadOnly Property UnMergeEnabled() As Boolean
        Get
            UnMergeEnabled = _unmergeEnabled
        End Get
    End Property

    Public ReadOnly Property RenameEnabled() As Boolean
        Get
            RenameEnabled = _renameEnabled
        End Get
    End Property

    Public ReadOnly Property CodeEnabled() As Boolean
        Get
            CodeEnabled = _codeEnabled
        End Get
    End Property

    Public ReadOnly Property DocEnabled() As Boolean
        Get
            DocEnabled = _docEnabled
        End Get
    End Property

    Public ReadOnly Property DeleteEnabled() As Boolean
        Get
            DeleteEnabled = _deleteEnabled
        End Get
    End Property

    Public ReadOnly Property InsertEnabled() As Boolean
        Get
            InsertEnabled = _insertEnabled
        End Get
    End Property

    Public ReadOnly Property RemoveEnabled() As Boolean
        Get
            ' Always True, since the constructor never changes it.
            RemoveEnabled = _removeEnabled
        End Get
    End Property

    Public ReadOnly Property CellAttributesEnabled() As Boolean
        Get
            CellAttributesEnabled = _cellAttributesEnabled
        End Get
    End Property

    Public ReadOnly Property RowAttributesEnabled() As Boolean
        Get
            RowAttributesEnabled = _rowAttributesEnabled
        End Get
    End Property

    Public ReadOnly Property StylesEnabled() As Boolean
        Get
            StylesEnabled = _stylesEnabled
        End Get
    End Property

    ''' <summary>
    ''' False only when a right-clicked tag exists and its name lacks the "gen:" prefix.
    ''' </summary>
    Public ReadOnly Property PropertiesEnabled() As Boolean
        Get
            PropertiesEnabled = _propertiesEnabled
        End Get
    End Property

    ''' <summary>
    ''' Always True, since the constructor never changes it.
    ''' </summary>
    Public ReadOnly Property PanelWizardEnabled() As Boolean
        Get
            PanelWizardEnabled = _panelWizardEnabled
        End Get
    End Property
#End Region

End Class
