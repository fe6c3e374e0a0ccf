' Row header cell for the designer's Grid that draws itself rather than relying on the standard
' header look. Paint asks the Grid for the matching GridRow and highlights the header when that
' row, or any cell in it, is selected. It then draws the header text at a fixed inset and, while a
' row is being dragged, a black line at the drop point that Grid.DragDropRowInfo reports. The
' neighbour properties reach the header cells directly above and below through the same Grid, so
' they assume every row uses this cell class.
Imports System.Drawing
Imports System.Windows.Forms
Imports GalvaVik.Designer

Public Class RowHeaderCell
    Inherits DataGridViewRowHeaderCell

    ''' <summary>
    ''' Shared by all instances: the text constructor puts it on the cell style, and Paint draws the
    ''' text with it whatever the cell style says.
    ''' </summary>
    Public Shared _font As New System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Private _headerText As String = ""

    ''' <summary>
    ''' Leaves the text empty and the style font unset; only the text constructor sets both.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Shared ReadOnly Property [Font]() As Font
        Get
            Return _font
        End Get
    End Property


    ''' <summary>
    ''' Keeps _headerText and the cell's Value in step, so the base class and this class report the
    ''' same text.
    ''' </summary>
    Public Sub New(ByVal headerText As String)
        _headerText = headerText
        MyBase.Value = headerText
        MyBase.Style.Font = Font
    End Sub

    Public Property HeaderText() As String
        Get
            Return _headerText
        End Get
        Set(ByVal value As String)
            ' The setter writes both the field and Value, so setting HeaderText also changes what
            ' Paint receives as formattedValue.
            _headerText = value
            MyBase.Value = HeaderText
        End Set
    End Property

    Public ReadOnly Property Grid() As Grid
        Get
            ' Everything else here that goes through Grid needs the cell to be hosted by a Grid;
            ' while the cell is outside any grid this cast gives Nothing.
            Return CType(DataGridView, Grid)
        End Get
    End Property

    Public ReadOnly Property AboveHeaderCell() As RowHeaderCell
        Get
            ' Row 0 has no row above it, so it returns Nothing.
            If RowIndex > 0 Then
                Return CType(Grid.Rows(RowIndex - 1).HeaderCell, RowHeaderCell)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property BelowHeaderCell() As RowHeaderCell
        Get
            ' On the last row RowIndex + 1 equals RowCount, e.g. with 5 rows index 4 gives 5 < 5,
            ' so it returns Nothing.
            If RowIndex + 1 < DataGridView.RowCount Then
                Return CType(Grid.Rows(RowIndex + 1).HeaderCell, RowHeaderCell)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Row() As GridRow
        Get
            Return Grid.GetRow(RowIndex)
        End Get
    End Property

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, _
                                  ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, _
                                  ByVal cellState As DataGridViewElementStates, ByVal value As Object, _
                                  ByVal formattedValue As Object, ByVal errorText As String, _
                                  ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
                                  ByVal paintParts As DataGridViewPaintParts)
        ' Passes only Visible to the base painter, so the base class never applies its own
        ' selected look; the highlight comes only from the two checks below.
        cellState = DataGridViewElementStates.Visible

        Dim currentRow As GridRow = CType(DataGridView, Grid).GetRow(rowIndex)

        ' Both checks set the same colour, so a selected row and a row with any selected cell look
        ' the same.
        If currentRow.Selected Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If

        ' If any cell in the row is selected, show the row header in the selection color
        If currentRow.GetSelectedCell().Count > 0 Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If

        ' Painting runs in three passes: the background only, then the text drawn here, then the
        ' border only, so the base class never draws its own content over the custom text.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, _
                     errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.Background)

        If formattedValue IsNot Nothing AndAlso formattedValue.ToString() <> "" Then
            ' The text is drawn 8 pixels in from the top-left corner in black, ignoring the
            ' alignment and fore colour in cellStyle.
            graphics.DrawString(formattedValue.ToString(), Font, Brushes.Black, cellBounds.X + 8, cellBounds.Y + 8)
        End If

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.Border)

        Dim drawTopLine As Boolean = False
        Dim drawBottomLine As Boolean = False

        ' Draw a drag and drop indicator, if needed
        If Grid.DragDropRowInfo IsNot Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex Then
            drawTopLine = True
        End If

        If Grid.DragDropRowInfo IsNot Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex + 1 Then
            drawBottomLine = True
        End If

        Dim pen As New Pen(Color.Black, 2)

        If drawTopLine Then
            ' The offsets of +1 here and -1 below keep the 2-pixel pen inside the cell bounds, so
            ' a neighbouring row's paint does not clip the line.
            graphics.DrawLine(pen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + 1))
        End If

        If drawBottomLine Then
            graphics.DrawLine(pen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1))
        End If
        ' A new pen is made and disposed on each paint.
        pen.Dispose()
    End Sub

End Class
