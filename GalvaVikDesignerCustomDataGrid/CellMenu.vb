''' <summary>
''' Refreshes the context menu shown for a cell selection, setting each item's enabled or checked
''' state from the grid passed to the constructor and held in the inherited _grid. Copy, cut, paste
''' and delete follow the grid's Can* flags. Merge and split are decided from each selected cell's
''' SpannedBy owner, and the layout items from the cells' text and tab containers. cbfMIGroup and
''' configureMIGroup are cleared and rebuilt on every call. The configure items come back in the
''' ReturnObj of commands handed to _grid.RaiseSendCommand.
''' </summary>
Public Class CellMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Object)
        ' The argument is typed Object and cast to Grid here, so an object of any other type
        ' throws InvalidCastException before the base constructor runs.
        MyBase.New(CType(grid, Grid))
    End Sub

  
    Protected Overrides Sub ResetCutMIGroupItem()
        ' Each item copies the grid's matching Can* flag, so this menu keeps no clipboard rules of
        ' its own.
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    ''' <summary>
    ''' Split needs a selected cell lying inside an area owned by another cell. Merge needs selected
    ''' cells of at least two distinct areas.
    ''' </summary>
    Protected Overrides Sub ResetMergeMIGroupItem()
        Dim cells As ArrayList
        Dim spannedCells As New ArrayList

        cells = _grid.GetSelectedCells

        ' Split starts disabled and is switched on by any selected cell owned by another cell.
        ' Merge's True here is always replaced by the test after the loop.
        unmergeMI.Enabled = False
        mergeMI.Enabled = True
        'check if any of selected cell spanned to other cell or other cell
        'can spanned to these selected cells
        Dim cell As GridCell
        For Each cell In cells


            If Not cell.SpannedBy Is cell Then
                unmergeMI.Enabled = True
            End If

            ' spannedCells keeps each distinct owning cell once. For example, two cells from one
            ' merged area plus one plain cell give two owners, so merge enables.
            If Not spannedCells.Contains(cell.SpannedBy) Then
                spannedCells.Add(cell.SpannedBy)
            End If


        Next
        ' An empty selection, or a single cell or area, leaves merge disabled.
        mergeMI.Enabled = spannedCells.Count > 1 AndAlso cells.Count <> 0
    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()

        ' Utils.GetTextAlignment reduces all selected cells to one value. Each item is checked
        ' only when that value equals it, so a value matching none of the four leaves all of them
        ' unchecked.
        Dim cells As ArrayList = _grid.GetSelectedCells
        'reset align menu

        Dim textAlignment As TextAlignmentType = Utils.GetTextAlignment(cells)

        If textAlignment = TextAlignmentType.Left Then
            leftAlignMI.Checked = True
        Else
            leftAlignMI.Checked = False
        End If

        If textAlignment = TextAlignmentType.Center Then
            centerAlignMI.Checked = True
        Else
            centerAlignMI.Checked = False
        End If

        If textAlignment = TextAlignmentType.Right Then
            rightAlignMI.Checked = True
        Else
            rightAlignMI.Checked = False
        End If

        If textAlignment = TextAlignmentType.Justify Then
            justifyAlignMI.Checked = True
        Else
            justifyAlignMI.Checked = False
        End If

        'reset vertical align menu

        Dim verticalAlignment As VerticalAlignmentType = Utils.GetVerticalAlignment(cells)

        ' The vertical items follow the same rule: only middle, bottom and top are tested, and a
        ' value matching none of them leaves all three unchecked.
        If verticalAlignment = VerticalAlignmentType.Middle Then
            middleAlignMI.Checked = True
        Else
            middleAlignMI.Checked = False
        End If

        If verticalAlignment = VerticalAlignmentType.Bottom Then
            bottomAlignMI.Checked = True

        Else
            bottomAlignMI.Checked = False
        End If

        If verticalAlignment = VerticalAlignmentType.Top Then
            topAlignMI.Checked = True

        Else
            topAlignMI.Checked = False
        End If
    End Sub

    Protected Overrides Sub ResetCBFMIGroupItem()

        ' The group is emptied first so that entries from an earlier call don't pile up.
        cbfMIGroup.Clear()
        Dim tags As ArrayList
        Dim propertyMenuMI As ToolStripMenuItem
        Dim queryMenuMI As ToolStripMenuItem

        tags = _grid.GetTagsInSelectedCells
        'if cast contains single tag and single cell, display specified tag data source object menu
        'elseif only single cell is selected, display selected cell data source object menu
        'otherwise, display any cell data source object menu

        propertyMenuMI = Nothing
        If tags.Count = 1 Then
            ' The single entry is cast to Parser.Tag, which throws if the list holds anything
            ' else.
            propertyMenuMI = _grid.GetPropertyMenuMI(CType(tags(0), Parser.Tag))
        ElseIf _grid.HasSelectedTag(Nothing) Then
            propertyMenuMI = _grid.GetPropertyMenuMI(_grid.GetSelectedTag)
        Else
            propertyMenuMI = _grid.GetPropertyMenuMI(Nothing)
        End If

        ' A Nothing result adds no item, so the group can end up empty.
        If Not propertyMenuMI Is Nothing Then
            cbfMIGroup.Add(propertyMenuMI)
        End If

        queryMenuMI = _grid.GetQueryMenuMI

        If Not queryMenuMI Is Nothing Then
            cbfMIGroup.Add(queryMenuMI)
        End If
    End Sub

    Protected Overrides Sub ResetLayoutMIGroupItem()

        ' All three items start disabled, and only the checks below can enable them. Rename
        ' depends only on whether the grid has a context-menu tag.
        removeTabMI.Enabled = False
        insertTabMI.Enabled = False

        insertBlankPanelMI.Enabled = False

        renameMI.Enabled = Not _grid.GetTagForContextMenu Is Nothing

        Dim loneBlankCellSelected As Boolean

        Dim cells As ArrayList
        Dim cell As GridCell

        cells = _grid.GetSelectedCells

        For Each cell In cells
            
            ' Remove tab needs some selected cell whose owning cell has non-blank trimmed text and
            ' which itself has a tab container.
            If cell.SpannedBy.StringValue.Trim <> "" AndAlso _
                 cell.HasTabContainer Then
                removeTabMI.Enabled = True
            End If
        Next


        For Each cell In cells
            ' This test compares the untrimmed text, so a cell holding only spaces also enables
            ' insert tab.
            If cell.StringValue <> "" Then
                insertTabMI.Enabled = True
            End If
        Next
 

        ' AndAlso means cells(0) is read only when the grid reports exactly one selected cell, so
        ' that case needs GetSelectedCells to hold at least one entry. A lone blank cell also
        ' enables insert tab.
        loneBlankCellSelected = _grid.IsOnlyOneCellSelected AndAlso _
            CType(cells(0), GridCell).StringValue.Trim = ""

        If loneBlankCellSelected Then
            insertTabMI.Enabled = True
        End If

        ' Insert blank panel needs exactly one selected cell, whether or not it is blank.
        If _grid.IsOnlyOneCellSelected Then
            insertBlankPanelMI.Enabled = True
        End If
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        configureMIGroup.Clear()

        Dim enableExpressionCommand As DataGridCommand
        Dim spannedCells As ArrayList
        Dim spannedCell As GridCell

        'get tag for single cell, single cell is not merged

        'get selected tag
        spannedCells = _grid.GetSelectedSpannedCells

        spannedCell = Nothing

        ' Configure items are built only when the selection covers exactly one spanned cell, that
        ' is one merged area or one plain cell. Otherwise the group stays empty.
        If spannedCells.Count = 1 Then
            spannedCell = CType(spannedCells(0), GridCell)

            Dim currentCellTag As Parser.Tag

            currentCellTag = _grid.GetTagForContextMenu


            ' The command carries the context-menu tag, which may be Nothing. Whatever
            ' RaiseSendCommand leaves in ReturnObj is added, and Nothing adds no item.
            enableExpressionCommand = New DataGridCommand(CommandType.GetEnableExpressionActionMI, _
             New Object() {currentCellTag})

            _grid.RaiseSendCommand(enableExpressionCommand)

            If Not enableExpressionCommand.ReturnObj Is Nothing Then
                configureMIGroup.Add(enableExpressionCommand.ReturnObj)
            End If


            ' The enable-expression item is requested even without a tag. The visible and
            ' CSS-class items need one, so the method returns early here.
            If currentCellTag Is Nothing Then
                Return
            End If


            ' The same variable is reused for each new command. Items are added in the order
            ' enable, visible, then CSS class.
            enableExpressionCommand = New DataGridCommand(CommandType.GetVisibleExpressionActionMI, _
                   New Object() {currentCellTag})


            _grid.RaiseSendCommand(enableExpressionCommand)

            If Not enableExpressionCommand.ReturnObj Is Nothing Then
                configureMIGroup.Add(enableExpressionCommand.ReturnObj)
            End If

            enableExpressionCommand = New DataGridCommand(CommandType.GetCssClassExpressionActionMI, _
                New Object() {currentCellTag})

            _grid.RaiseSendCommand(enableExpressionCommand)

            If Not enableExpressionCommand.ReturnObj Is Nothing Then
                configureMIGroup.Add(enableExpressionCommand.ReturnObj)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Cells add no page-directive items.
    ''' </summary>
    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
        'nothing
    End Sub


End Class
