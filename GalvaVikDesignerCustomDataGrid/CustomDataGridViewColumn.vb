' Column of read-only, unsortable custom cells with a custom header cell, so that row order stays
' as built.
Imports System.Windows.Forms

Public Class CustomDataGridViewColumn
    Inherits DataGridViewTextBoxColumn

    Public Sub New()
        MyBase.New()
        Me.CellTemplate = New CustomDataGridViewCell
        Me.ReadOnly = True
        Me.HeaderCell = New CustomDataGridViewColumnHeaderCell()
        Me.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable

    End Sub

End Class
