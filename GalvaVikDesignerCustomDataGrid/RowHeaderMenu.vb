''' <summary>
''' Builds and refreshes the context menu for selected grid rows, the row counterpart of the column
''' header menu. The Set overrides give the merge and layout items row wording and place Above and
''' Below as sub-items of Insert Row. The Reset overrides derive enabled and checked states from
''' _grid's row selection. Merge is decided column by column: the owners of the selected cells must
''' lie in one column, and some column must hold more than one owner. Split is decided from the
''' merge flags of the edge rows.
''' </summary>
Public Class RowHeaderMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub


    Protected Overrides Sub SetMergeMIGroupItem()

        ' Both merge items get a 116×22 size and row-specific text, added as merge then split.
        mergeMI.Size = New Size(116, 22)
        mergeMI.Text = "Merge Rows"


        unmergeMI.Size = New Size(116, 22)
        unmergeMI.Text = "Split Rows"

        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})
    End Sub

    Protected Overrides Sub SetLayoutMIGroupItem()

        insertRowMI.Text = "Insert Row"

        insertRowAboveMI.Size = New Size(116, 22)
        insertRowAboveMI.Text = "Above"

        insertRowBelowMI.Size = New Size(116, 22)
        insertRowBelowMI.Text = "Below"

        removeRowMI.Size = New Size(116, 22)
        removeRowMI.Text = "Remove Row"

        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertRowMI, removeRowMI})

        ' insertRowMI gets Above and Below as children. Only Insert Row and Remove Row sit
        ' directly in the layout group.
        subMenuItem.Add(insertRowMI, New ToolStripItem() {insertRowAboveMI, insertRowBelowMI})

    End Sub

    Protected Overrides Sub ResetCutMIGroupItem()
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()
        mergeMI.Enabled = False
        unmergeMI.Enabled = False

        Dim rows As ArrayList

        rows = _grid.GetSelectedRows
        ' With fewer than two selected rows, merge and split stay disabled.
        If rows.Count > 1 Then
            Dim column As GridColumn
            Dim row As GridRow
            Dim cell, topLeftCell As GridCell
            Dim columnIndex As Object
            Dim selectedRow As GridRow

            Dim segmentCellEnable, anyCellSpannedByOther As Boolean

            segmentCellEnable = True
            anyCellSpannedByOther = False


            ' Every grid column is scanned, walking the selected rows in list order. columnIndex
            ' and topLeftCell are reset for each column.
            For Each column In _grid.Columns
                columnIndex = -1
                topLeftCell = Nothing

                For Each row In rows
                    cell = _grid.GetCell(row.Index, column.Index)
                    'if found spanned cell is not same column
                    If columnIndex = -1 Then
                        ' The first owner's column becomes the reference. Any owner in another
                        ' column, such as a cell merged from the left, disables merge for the
                        ' whole selection.
                        columnIndex = cell.SpannedBy.ColumnIndex
                    End If

                    If columnIndex <> cell.SpannedBy.ColumnIndex Then
                        segmentCellEnable = False
                    End If

                    'get the top left cell
                    If topLeftCell Is Nothing Then
                        ' A second distinct owner in any column means at least two areas can be
                        ' joined. For example, in rows 1–3 where rows 1–2 are merged and row 3 is
                        ' plain, the owners differ.
                        topLeftCell = cell.SpannedBy
                    End If

                    If Not topLeftCell Is cell.SpannedBy Then
                        anyCellSpannedByOther = True
                    End If

                Next
            Next

            'if selected cell needs to be splited and all columns RowIndex > -1 and all
            'columns with same RowIndex
            'no need to resize since all columns with same size after merge
            Dim enableUnMerge As Boolean = False
            For Each selectedRow In rows
                ' The first selected row counts only a merge downward, the last only a merge
                ' upward, and middle rows count either. Position comes from IndexOf in the
                ' selection list.
                If rows.IndexOf(selectedRow) = 0 Then
                    If selectedRow.HasCellMergeToBottom Then
                        enableUnMerge = True
                    End If

                ElseIf rows.IndexOf(selectedRow) = rows.Count - 1 Then
                    If selectedRow.HasCellMergeToTop Then
                        enableUnMerge = True
                    End If
                ElseIf selectedRow.HasCellMergeToBottom OrElse selectedRow.HasCellMergeToTop Then
                    enableUnMerge = True
                End If

            Next selectedRow

            ' Merge needs owners aligned in every column and at least one column spanning separate
            ' areas.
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
        cellAttributesMI.Enabled = False
        alignMI.Enabled = False
        rowAttributesMI.Enabled = False

        Dim topRow, bottomRow As GridRow


        topRow = _grid.GetSelectedTopRow
        bottomRow = _grid.GetSelectedBottomRow

        ' Each Nothing check runs before its member access. Unlike the column menu, no
        ' section-emptiness test applies here, and row attributes are enabled along with the other
        ' two items.
        If Not topRow Is Nothing AndAlso Not topRow.HasCellMergeToTop AndAlso _
            Not bottomRow Is Nothing AndAlso Not bottomRow.HasCellMergeToBottom Then
            alignMI.Enabled = True
            cellAttributesMI.Enabled = True
            rowAttributesMI.Enabled = True

        End If

        'reset align menu
        Dim cells As ArrayList

        ' The alignment checks reflect all cells in the selected rows, combined by Utils. An item
        ' is checked only on an exact match with its value.
        cells = _grid.GetCellsInSelectedRows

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

        ' Only middle, bottom and top are tested, so any other value leaves all three unchecked.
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
        ' The group is cleared first and rebuilt on each call.
        cbfMIGroup.Clear()

        'display specified cell data source object menu
        Dim propertyMenuMI, queryMenuMI As ToolStripMenuItem


        ' The property menu is always requested with Nothing, and a Nothing result adds no item.
        propertyMenuMI = _grid.GetPropertyMenuMI(Nothing)

        If Not propertyMenuMI Is Nothing Then
            cbfMIGroup.Add(propertyMenuMI)
        End If

        ' The query item is added only when the grid returns one.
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
