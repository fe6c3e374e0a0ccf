' Column header cell whose only change is in painting: the incoming state is replaced by Visible
' before the base paint runs. Selection or other grid states therefore never change how the header
' looks, while every paint part is still drawn as asked.
Imports System.Windows.Forms

Public Class CustomDataGridViewColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell

    Public Sub New()
        MyBase.New()
    End Sub


    Protected Overloads Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, _
        ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, _
        ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
        ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, _
        ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
        ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
        ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        cellState = DataGridViewElementStates.Visible
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
                value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

    End Sub

End Class
