Imports System.Windows.Forms
Imports GalvaVik.Designer.CustomDataGrid

''' <summary>
''' The program's Edit menu on the grid: cut, copy, paste and delete, enabled as the editor
''' answers, and the page directive; and its Layout menu with the table attributes. None of the
''' grid's context menus offers those two.
''' </summary>
Public Class EditMenu
    Inherits MenuStrip

    Public Sub New(ByVal editor As DataGridEditor)
        Dim grid As Grid = editor.CurrentGrid
        Dim cut As New ToolStripMenuItem("Cu&t", Nothing, AddressOf grid.cutMI_Click)
        Dim copy As New ToolStripMenuItem("&Copy", Nothing, AddressOf grid.copyMI_Click)
        Dim paste As New ToolStripMenuItem("&Paste", Nothing, AddressOf grid.pasteMI_Click)
        Dim delete As New ToolStripMenuItem("&Delete", Nothing, AddressOf grid.deleteMI_Click)
        Dim edit As New ToolStripMenuItem("&Edit")
        edit.DropDownItems.AddRange(New ToolStripItem() {cut, copy, paste, delete, New ToolStripSeparator(), _
                                                         New ToolStripMenuItem("Page D&irective...", Nothing, AddressOf grid.pageDirMI_Click)})
        AddHandler edit.DropDownOpening, Sub()
                                             cut.Enabled = editor.CanCut()
                                             copy.Enabled = editor.CanCopy()
                                             paste.Enabled = editor.CanPaste()
                                             delete.Enabled = editor.CanDelete()
                                         End Sub
        Items.Add(edit)
        Items.Add(New ToolStripMenuItem("&Layout", Nothing, New ToolStripMenuItem("&Table Attributes...", Nothing, AddressOf grid.tableAttributesMI_Click)))
    End Sub

End Class
