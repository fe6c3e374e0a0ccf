Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A plain dialog asking for texts, each under its label: one single-line field, or several
''' multi-line ones.
''' </summary>
Public Class TextsDialog
    Inherits Form

    ''' <summary>
    ''' Filled in label order, so the texts Ask returns line up with the labels and values it was
    ''' given.
    ''' </summary>
    Private _boxes As New List(Of TextBox)

    Public Sub New(ByVal title As String, ByVal labels() As String, ByVal values() As String)
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ' y runs down the form: each label takes 20 pixels, each box its own height plus 8, so two
        ' multi-line fields put the buttons at 8+20+90+8+20+90+8 = 244.
        Dim y As Integer = 8
        For i As Integer = 0 To labels.Length - 1
            Controls.Add(New Label() With {.Text = labels(i), .Left = 8, .Top = y, .AutoSize = True})
            y += 20
            ' values must hold at least as many entries as labels.
            Dim box As New TextBox() With {.Left = 8, .Top = y, .Width = 460, .Text = values(i)}
            ' A single field stays one line, so Enter presses OK through AcceptButton; with
            ' several, AcceptsReturn lets Enter break lines instead.
            If labels.Length > 1 Then
                box.Multiline = True
                box.AcceptsReturn = True
                box.ScrollBars = ScrollBars.Both
                box.Height = 90
            End If
            Controls.Add(box)
            _boxes.Add(box)
            y += box.Height + 8
        Next
        Dim ok As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 312, .Top = y}
        Dim cancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Left = 393, .Top = y}
        Controls.Add(ok)
        Controls.Add(cancel)
        AcceptButton = ok
        CancelButton = cancel
        ' The height ends 8 pixels below the buttons placed at the final y.
        ClientSize = New Size(476, y + ok.Height + 8)
    End Sub

    ''' <summary>
    ''' The texts the user confirms, or Nothing when the dialog is cancelled.
    ''' </summary>
    Public Shared Function Ask(ByVal title As String, ByVal labels() As String, ByVal values() As String) As String()
        Using dialog As New TextsDialog(title, labels, values)
            ' Cancel, Escape or closing the window all give Nothing.
            If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
            Return dialog._boxes.ConvertAll(Function(b) b.Text).ToArray()
        End Using
    End Function

End Class
