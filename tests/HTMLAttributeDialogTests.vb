Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.AttributeEditor
Imports Xunit

Public Class HTMLAttributeDialogTests

    ''' <summary>
    ''' The result starts as Nothing and AddOrUpdateAttribute builds the array from it. The pairs
    ''' must come in name and value order and be even in number, or pairs(i + 1) runs past the end.
    ''' </summary>
    Private Shared Function Attrs(ParamArray pairs() As String) As AttributeType()
        Dim result As AttributeType() = Nothing
        For i As Integer = 0 To pairs.Length - 1 Step 2
            AttributeType.AddOrUpdateAttribute(result, pairs(i), pairs(i + 1))
        Next
        Return result
    End Function

    <Fact>
    Public Sub UpdateAttributesAppliesOnlyTheUsersEditsToEachTag()
        Dim cell1 As AttributeType() = Attrs("class", "x", "width", "10", "id", "c1")
        Dim cell2 As AttributeType() = Attrs("class", "y", "width", "10")
        Using dlg As New HTMLAttributeDialog()
            dlg.LoadAttributes(cell1, True)
            ' A second load with True adds the second tag to the first, so the list shows only
            ' values that are the same on both tags.
            dlg.LoadAttributes(cell2, True)
            Dim list As DataGridView = dlg.Controls.OfType(Of DataGridView)().First()
            ' class differs and id is not common to both, so neither shows a value; width does.
            Dim shown = list.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value)
            Assert.Equal("class=;width=10;id=", String.Join(";", shown))
            ' Row 1 is width; changing it to 20 should reach both tags. Removing row 2 drops id,
            ' and the added row brings align=left.
            list.Rows(1).Cells(1).Value = "20"
            list.Rows.RemoveAt(2)
            list.Rows.Add("align", "left")

            ' class is not edited, so each tag keeps its own class (x here, y below). id goes away
            ' and width and align come from the edits.
            Assert.Equal("class=x;width=20;align=left", DragDropTests.Pairs(dlg.UpdateAttributes(cell1)))
            Assert.Equal("class=y;width=20;align=left", DragDropTests.Pairs(dlg.UpdateAttributes(cell2)))
            ' UpdateAttributes returns a new array; cell1 itself still holds its loaded values.
            Assert.Equal("class=x;width=10;id=c1", DragDropTests.Pairs(cell1))
        End Using
    End Sub

End Class
