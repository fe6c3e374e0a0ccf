''' <summary>
''' Builds and refreshes the context menu for selected grid columns. The Set overrides give the
''' merge and layout items column wording and a 116×22 size, and place Left and Right as sub-items
''' of Insert Column. The Reset overrides recompute the enabled and checked states from the grid's
''' column selection. Merge is allowed when, in every row, the owners of the selected cells lie in
''' one row and some row has more than one owner. Split is allowed when a merge crosses an inner
''' edge of the selection. The layout, configure and page-directive resets change nothing.
''' </summary>
Public Class ColumnHeaderMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub


    Protected Overrides Sub SetMergeMIGroupItem()
        ' Both merge items get the same 116×22 size and column-specific text.
        mergeMI.Size = New Size(116, 22)
        mergeMI.Text = "Merge Columns"


        unmergeMI.Size = New Size(116, 22)
        unmergeMI.Text = "Split Columns"

        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})
    End Sub

    Protected Overrides Sub SetLayoutMIGroupItem()
        insertColMI.Text = "Insert Column"

        insertColLeftMI.Size = New Size(116, 22)
        insertColLeftMI.Text = "Left"

        insertColRightMI.Size = New Size(116, 22)
        insertColRightMI.Text = "Right"

        removeColMI.Size = New Size(116, 22)
        removeColMI.Text = "Remove Column"


        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertColMI, removeColMI})

        ' subMenuItem maps insertColMI to its Left and Right children. Only Insert Column and
        ' Remove Column are top-level entries in the layout group.
        subMenuItem.Add(insertColMI, New ToolStripItem() {insertColLeftMI, insertColRightMI})
    End Sub

    Protected Overrides Sub ResetCutMIGroupItem()
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()


        Dim columns As ArrayList

        mergeMI.Enabled = False
        unmergeMI.Enabled = False

        'if selected multiple columns
        columns = _grid.GetSelectedColumns

        ' With fewer than two selected columns, both items stay disabled.
        If columns.Count > 1 Then
            Dim column As GridColumn
            Dim row As GridRow
            Dim cell, topLeftCell As GridCell
            Dim rowIndex As Object
            Dim selectedColumn As GridColumn

            Dim segmentCellEnable, anyCellSpannedByOther As Boolean

            segmentCellEnable = True
            anyCellSpannedByOther = False

            ' Every grid row is scanned, walking the selected columns in list order. rowIndex and
            ' topLeftCell are reset for each row.
            For Each row In _grid.Rows

                rowIndex = -1
                topLeftCell = Nothing

                For Each column In columns
                    cell = _grid.GetCell(row.Index, column.Index)
                    'if found spanned cell is not same row
                    If rowIndex = -1 Then
                        ' The first owner's row becomes the reference for this row. An owner in
                        ' any other row, such as a cell merged down from above, clears
                        ' segmentCellEnable for the whole selection.
                        rowIndex = cell.SpannedBy.RowIndex
                    End If

                    If rowIndex <> cell.SpannedBy.RowIndex Then
                        segmentCellEnable = False
                    End If

                    'get the top left cell
                    If topLeftCell Is Nothing Then
                        ' The first column's owner is the reference. For example, in a row where
                        ' the first two selected columns are merged and the third is plain, the
                        ' third owner differs, which marks this as a mergeable area.
                        topLeftCell = cell.SpannedBy
                    End If

                    If Not topLeftCell Is cell.SpannedBy Then
                        anyCellSpannedByOther = True
                    End If

                Next column
            Next

            'if selected cell needs to be splited and all columns RowIndex > -1 and all
            'columns with same RowIndex
            'no need to resize since all columns with same size after merge
            Dim enableUnMerge As Boolean = False
            For Each selectedColumn In columns
                ' Position comes from IndexOf in the selection list. The first column counts only
                ' a merge to its right, the last only a merge to its left, and middle columns
                ' count either. With exactly two columns, only the merges facing each other count.
                If columns.IndexOf(selectedColumn) = 0 Then
                    If selectedColumn.HasCellMergeToRight Then
                        enableUnMerge = True
                    End If

                ElseIf columns.IndexOf(selectedColumn) = columns.Count - 1 Then
                    If selectedColumn.HasCellMergeToLeft Then
                        enableUnMerge = True
                    End If
                ElseIf selectedColumn.HasCellMergeToLeft OrElse selectedColumn.HasCellMergeToRight Then
                    enableUnMerge = True
                End If

            Next selectedColumn

            ' Merge needs both conditions: owners aligned in every row, and at least one row that
            ' spans separate areas.
            If segmentCellEnable Then
                If anyCellSpannedByOther Then
                    mergeMI.Enabled = True
                End If
            End If

            If enableUnMerge Then
                unmergeMI.Enabled = True
            End If
        End If


    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()
        ' Row attributes are never enabled from a column selection.
        rowAttributesMI.Enabled = False

        alignMI.Enabled = False
        cellAttributesMI.Enabled = False

        Dim leftColumn, rightColumn As GridColumn

        'if selected multiple columns
        leftColumn = _grid.GetSelectedLeftColumn()
        rightColumn = _grid.GetSelectedRightColumn()

        ' Align and cell attributes need both edge columns free of merges leaving the selection,
        ' and a section holding rows. Each Nothing check runs before its member access.
        If Not leftColumn Is Nothing AndAlso Not leftColumn.HasCellMergeToLeft AndAlso _
            Not rightColumn Is Nothing AndAlso Not rightColumn.HasCellMergeToRight AndAlso _
            Not _grid.IsAllSectionEmpty Then
            ' Both items are enabled together, or neither is.
            alignMI.Enabled = True
            cellAttributesMI.Enabled = True



        End If


        Dim cells As ArrayList

        cells = _grid.GetCellsInSelectedColumns(False)

        'reset align menu

        Dim textAlignment As TextAlignmentType = Utils.GetTextAlignment(cells)

        ' Checked only when the combined alignment of every cell in the selected columns is Left.
        ' The same rule applies to the three items after it.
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

        ' The vertical items follow the same equality rule, so a value matching none of them
        ' leaves all three unchecked.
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
        'display specified cell data source object menu

        cbfMIGroup.Clear()

        Dim propertyMenuMI, queryMenuMI As ToolStripMenuItem


        ' The property menu is always requested with Nothing. No tag is looked up for a column
        ' selection.
        propertyMenuMI = _grid.GetPropertyMenuMI(Nothing)

        If Not propertyMenuMI Is Nothing Then
            cbfMIGroup.Add(propertyMenuMI)
        End If

        ' A Nothing query item is skipped, so the group may end up holding zero, one or two items.
        queryMenuMI = _grid.GetQueryMenuMI

        If Not queryMenuMI Is Nothing Then
            cbfMIGroup.Add(queryMenuMI)
        End If

    End Sub

    Protected Overrides Sub ResetLayoutMIGroupItem()
        'nothing
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        'nothing
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
        'nothing
    End Sub

End Class
