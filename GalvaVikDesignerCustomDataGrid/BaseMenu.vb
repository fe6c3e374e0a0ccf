Imports System.ComponentModel

''' <summary>
''' Base of the grid's four context menus. It holds every item they use, each wired to its Grid
''' handler, and the groups that make up the menu. The Set* methods fill the groups once, when the
''' menu is built (the defaults give the cell menu); the Reset* overrides run each time the menu
''' opens, before the menu is rebuilt from the groups, one separated block per non-empty group.
''' </summary>
Public MustInherit Class BaseMenu
    Inherits ContextMenuStrip

    Protected _grid As Grid

    Protected cutMI As New ToolStripMenuItem("Cut")
    Protected copyMI As New ToolStripMenuItem("Copy")
    Protected pasteMI As New ToolStripMenuItem("Paste")
    Protected deleteMI As New ToolStripMenuItem("Delete")

    Protected mergeMI As New ToolStripMenuItem("Merge Cells")
    Protected unmergeMI As New ToolStripMenuItem("Split Cells")

    Protected alignMI As New ToolStripMenuItem("Align")
    Protected leftAlignMI As New ToolStripMenuItem("Left")
    Protected centerAlignMI As New ToolStripMenuItem("Center")
    Protected rightAlignMI As New ToolStripMenuItem("Right")
    Protected justifyAlignMI As New ToolStripMenuItem("Justify")
    Protected topAlignMI As New ToolStripMenuItem("Top")
    Protected middleAlignMI As New ToolStripMenuItem("Middle")
    Protected bottomAlignMI As New ToolStripMenuItem("Bottom")
    Protected cellAttributesMI As New ToolStripMenuItem("Cell Attributes...")
    Protected rowAttributesMI As New ToolStripMenuItem("Row Attributes...")

    Protected insertRowMI As New ToolStripMenuItem("Insert Row")
    Protected insertRowAboveMI As New ToolStripMenuItem("Above")
    Protected insertRowBelowMI As New ToolStripMenuItem("Below")
    Protected removeRowMI As New ToolStripMenuItem("Remove Row")
    Protected insertColMI As New ToolStripMenuItem("Insert Column")
    Protected insertColLeftMI As New ToolStripMenuItem("Left")
    Protected insertColRightMI As New ToolStripMenuItem("Right")
    Protected removeColMI As New ToolStripMenuItem("Remove Column")
    Protected renameMI As New ToolStripMenuItem("Rename...")
    Protected insertTabMI As New ToolStripMenuItem("Insert Tab Container")
    Protected removeTabMI As New ToolStripMenuItem("Remove Tab Container")
    Protected insertBlankPanelMI As New ToolStripMenuItem("Insert Blank Panel")

    ' The groups, in menu order. Each holds ToolStripItems; cbf and configure are filled by the
    ' Reset overrides with the items the host returns.
    Protected cutMIGroup As New ArrayList
    Protected mergeMIGroup As New ArrayList
    Protected attributeMIGroup As New ArrayList
    Protected cbfMIGroup As New ArrayList
    Protected layoutMIGroup As New ArrayList
    Protected configureMIGroup As New ArrayList

    ' Parent item -> ToolStripItem() of its submenu, attached once the Set* methods have run.
    Protected subMenuItem As New Hashtable

    Protected Sub New(ByVal grid As Grid)
        _grid = grid

        AddHandler cutMI.Click, AddressOf _grid.cutMI_Click
        AddHandler copyMI.Click, AddressOf _grid.copyMI_Click
        AddHandler pasteMI.Click, AddressOf _grid.pasteMI_Click
        AddHandler deleteMI.Click, AddressOf _grid.deleteMI_Click
        AddHandler mergeMI.Click, AddressOf _grid.mergeMI_Click
        AddHandler unmergeMI.Click, AddressOf _grid.unmergeMI_Click
        AddHandler leftAlignMI.Click, AddressOf _grid.alignLeftMI_Click
        AddHandler centerAlignMI.Click, AddressOf _grid.alignCenterMI_Click
        AddHandler rightAlignMI.Click, AddressOf _grid.alignRightMI_Click
        AddHandler justifyAlignMI.Click, AddressOf _grid.alignJustifyMI_Click
        AddHandler topAlignMI.Click, AddressOf _grid.alignTopMI_Click
        AddHandler middleAlignMI.Click, AddressOf _grid.alignMiddleMI_Click
        AddHandler bottomAlignMI.Click, AddressOf _grid.alignBottomMI_Click
        AddHandler cellAttributesMI.Click, AddressOf _grid.cellAttributesMI_Click
        AddHandler rowAttributesMI.Click, AddressOf _grid.rowAttributesMI_Click
        AddHandler insertRowAboveMI.Click, AddressOf _grid.insertRowAboveMI_Click
        AddHandler insertRowBelowMI.Click, AddressOf _grid.insertRowBelowMI_Click
        AddHandler removeRowMI.Click, AddressOf _grid.removeRowMI_Click
        AddHandler insertColLeftMI.Click, AddressOf _grid.insertColLeftMI_Click
        AddHandler insertColRightMI.Click, AddressOf _grid.insertColRightMI_Click
        AddHandler removeColMI.Click, AddressOf _grid.removeColMI_Click
        AddHandler renameMI.Click, AddressOf _grid.renameMI_Click
        AddHandler insertTabMI.Click, AddressOf _grid.insertTabContainerMI_Click
        AddHandler removeTabMI.Click, AddressOf _grid.removeTabMI_Click
        AddHandler insertBlankPanelMI.Click, AddressOf _grid.insertBlankPanelMI_Click

        cutMI.Image = LoadImageResource("Cut.gif", Me)
        copyMI.Image = LoadImageResource("Copy.gif", Me)
        pasteMI.Image = LoadImageResource("Paste.gif", Me)
        deleteMI.Image = LoadImageResource("Delete.gif", Me)

        SetCutMIGroupItem()
        SetMergeMIGroupItem()
        SetAttributeMIGroupItem()
        SetCBFMIGroupItem()
        SetLayoutMIGroupItem()
        SetConfigureMIGroupItem()
        For Each parent As ToolStripMenuItem In subMenuItem.Keys
            parent.DropDownItems.AddRange(DirectCast(subMenuItem(parent), ToolStripItem()))
        Next
    End Sub

    ''' <summary>
    ''' Loads an image embedded in the control's assembly under the control's namespace, e.g.
    ''' "GalvaVik.Designer.CustomDataGrid.Copy.gif" for a menu or the Grid. Nothing when it is not
    ''' there. The names loaded are Cut.gif, Copy.gif, Paste.gif and Delete.gif (here) and
    ''' CodeEditorMaximize.gif and CodeEditorRestore.gif (DataGridEditor).
    ''' </summary>
    Public Shared Function LoadImageResource(ByVal name As String, ByVal control As Control) As Image
        Dim type As Type = control.GetType()
        Dim stream As IO.Stream = type.Assembly.GetManifestResourceStream(type, name)
        If stream Is Nothing Then
            Return Nothing
        End If
        Return New Bitmap(stream)
    End Function

    ''' <summary>
    ''' The Reset overrides bring the items up to date for the current selection; the menu is then
    ''' rebuilt, since a strip's items cannot be changed while it shows.
    ''' </summary>
    Protected Overrides Sub OnOpening(ByVal e As CancelEventArgs)
        ResetCutMIGroupItem()
        ResetMergeMIGroupItem()
        ResetAttributeMIGroupItem()
        ResetCBFMIGroupItem()
        ResetLayoutMIGroupItem()
        ResetConfigureMIGroupItem()
        ResetPageDirectiveMIGroupItem()

        Items.Clear()
        For Each group As ArrayList In New ArrayList() {cutMIGroup, mergeMIGroup, attributeMIGroup, cbfMIGroup, layoutMIGroup, configureMIGroup}
            If group.Count > 0 AndAlso Items.Count > 0 Then
                Items.Add(New ToolStripSeparator())
            End If
            For Each item As ToolStripItem In group
                Items.Add(item)
            Next
        Next
        ' A strip that was empty when asked to show comes here already cancelled.
        e.Cancel = Items.Count = 0
        MyBase.OnOpening(e)
    End Sub

    Protected Overridable Sub SetCutMIGroupItem()
        cutMIGroup.AddRange(New ToolStripMenuItem() {cutMI, copyMI, pasteMI, deleteMI})
    End Sub

    Protected Overridable Sub SetMergeMIGroupItem()
        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})
    End Sub

    Protected Overridable Sub SetAttributeMIGroupItem()
        attributeMIGroup.AddRange(New ToolStripMenuItem() {alignMI, cellAttributesMI, rowAttributesMI})
        subMenuItem.Add(alignMI, New ToolStripItem() {leftAlignMI, centerAlignMI, rightAlignMI, justifyAlignMI, _
                                                      New ToolStripSeparator(), topAlignMI, middleAlignMI, bottomAlignMI})
    End Sub

    Protected Overridable Sub SetCBFMIGroupItem()
    End Sub

    Protected Overridable Sub SetLayoutMIGroupItem()
        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertRowMI, insertColMI, removeRowMI, removeColMI, _
                                                        renameMI, insertTabMI, removeTabMI, insertBlankPanelMI})
        subMenuItem.Add(insertRowMI, New ToolStripItem() {insertRowAboveMI, insertRowBelowMI})
        subMenuItem.Add(insertColMI, New ToolStripItem() {insertColLeftMI, insertColRightMI})
    End Sub

    Protected Overridable Sub SetConfigureMIGroupItem()
    End Sub

    Protected MustOverride Sub ResetCutMIGroupItem()
    Protected MustOverride Sub ResetMergeMIGroupItem()
    Protected MustOverride Sub ResetAttributeMIGroupItem()
    Protected MustOverride Sub ResetCBFMIGroupItem()
    Protected MustOverride Sub ResetLayoutMIGroupItem()
    Protected MustOverride Sub ResetConfigureMIGroupItem()
    Protected MustOverride Sub ResetPageDirectiveMIGroupItem()

End Class
