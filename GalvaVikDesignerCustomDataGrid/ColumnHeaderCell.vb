''' <summary>
''' The Grid's column header cell: a CustomDataGridViewColumnHeaderCell, which always paints as
''' unselected.
''' </summary>
Public Class ColumnHeaderCell
    Inherits CustomDataGridViewColumnHeaderCell

End Class
