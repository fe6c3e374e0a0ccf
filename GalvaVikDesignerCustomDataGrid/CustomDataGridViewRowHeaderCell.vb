' Row header cell that keeps its text in _headerText, copies it into Value, and draws it itself.
' Painting runs in three steps: the base background, then the text in a shared 8.25 pt font at an
' 8-pixel offset, then the base border. The base content pass is skipped, and the grid state is
' forced to Visible so selection never changes the header's look.
Imports System.Windows.Forms

Public Class CustomDataGridViewRowHeaderCell
    Inherits DataGridViewRowHeaderCell

    Private _headerText As String = ""

    ''' <summary>
    ''' One font for all row header cells; the Paint text uses it in place of the cell style's font.
    ''' </summary>
    Public Shared _font As System.Drawing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
    Public Shared ReadOnly Property Font() As System.Drawing.Font
        Get
            Return _font
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only this constructor sets Style.Font; the parameterless one leaves the style unchanged.
    ''' </summary>
    Public Sub New(ByVal headerText As String)
        MyBase.New()
        _headerText = headerText
        Me.Value = headerText
        Style.Font = Font
    End Sub

    Public Property HeaderText() As String
        Get
            Return _headerText
        End Get
        Set(ByVal Value As String)
            _headerText = Value
            ' Keeps Value equal to HeaderText, so Paint's formattedValue carries the same text.
            Me.Value = HeaderText
        End Set
    End Property


    Protected Overloads Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        cellState = DataGridViewElementStates.Visible
        paintParts = DataGridViewPaintParts.Background
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
             value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        ' The text is drawn in black at a fixed 8-pixel inset, so style colours and alignment do
        ' not affect it.
        If Not formattedValue Is Nothing AndAlso formattedValue.ToString <> "" Then
            graphics.DrawString(formattedValue.ToString(), Font, Brushes.Black, _
                                    cellBounds.X + 8, cellBounds.Y + 8)
        End If
        ' The border is drawn last, over the text.
        paintParts = DataGridViewPaintParts.Border
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
             value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
    End Sub

End Class
