''' <summary>
''' Section header menu whose only item is Insert Row.
''' </summary>
Public Class SectionHeaderMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub
    ''' <summary>
    ''' These overrides add nothing, so of the Set steps only the layout group gets an item.
    ''' </summary>
    Protected Overrides Sub SetCutMIGroupItem()
        'nothing
    End Sub

    Protected Overrides Sub SetMergeMIGroupItem()
        'nothing
    End Sub

    Protected Overrides Sub SetAttributeMIGroupItem()
        'nothing
    End Sub

    Protected Overrides Sub SetCBFMIGroupItem()
        'nothing
    End Sub

    ''' <summary>
    ''' A section header offers only inserting a row below, sized like the items in the other menus.
    ''' </summary>
    Protected Overrides Sub SetLayoutMIGroupItem()
        'just insert a row below
        insertRowBelowMI.Size = New Size(116, 22)
        insertRowBelowMI.Text = "Insert Row"

        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertRowBelowMI})
    End Sub

    Protected Overrides Sub SetConfigureMIGroupItem()
        'nothing
    End Sub


    'just a temp table, since contextmenustrip does not support content 
    'change after display each time, have to redo by populate the menu item

    Private Sub ResetMIItem()

        ' Items are cleared first so each rebuild starts from an empty strip.
        ' ResetPageDirectiveMIGroupItem is not called here.
        Me.Items.Clear()


        ResetCutMIGroupItem()
        ResetMergeMIGroupItem()
        ResetAttributeMIGroupItem()
        ResetCBFMIGroupItem()
        ResetLayoutMIGroupItem()
        ResetConfigureMIGroupItem()
    End Sub

    ''' <summary>
    ''' There is no state to enable or check. Insert Row is left as set.
    ''' </summary>
    Protected Overrides Sub ResetCutMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetCBFMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetLayoutMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        'Nothing
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
        'Nothing
    End Sub


End Class
