Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Parser

''' <summary>
''' Answers the commands the layout grid sends through DataGridEditor.SendCommand. Commands
''' for parts of the designer that this program does not hold are left unanswered (ReturnObj
''' stays Nothing), which the grid already handles.
''' </summary>
Public Class GridCommands

    Private _editor As DataGridEditor
    Private _usedIds As New Hashtable(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal editor As DataGridEditor)
        _editor = editor
    End Sub

    Public Sub Answer(ByVal command As DataGridCommand)
        Select Case command.CommandType
            Case CommandType.GetNewID, CommandType.NewGUID
                command.ReturnObj = NewId(CStr(command.Param(0)))
            Case CommandType.ProcessAttributeID
                command.ReturnObj = NewId(CStr(command.Param))
        End Select
    End Sub

    ''' <summary>
    ''' The given id when no cell, row or tag of the layout uses it yet, else the id with the
    ''' first free number in place of its trailing digits.
    ''' </summary>
    Public Function NewId(ByVal baseId As String) As String
        CollectIds(_editor.GetDataLayout(False))
        Dim stem As String = baseId.TrimEnd("0123456789".ToCharArray())
        If stem = "" Then stem = "id"
        Dim id As String = baseId
        Dim n As Integer = 1
        Do While id = "" OrElse _usedIds.ContainsKey(id)
            id = stem & n
            n += 1
        Loop
        _usedIds(id) = True
        Return id
    End Function

    ''' <summary>
    ''' An id given out or removed from the grid is free again.
    ''' </summary>
    Public Sub ReleaseIds(ByVal ids As ArrayList)
        If ids Is Nothing Then Return
        For Each id As Object In ids
            If id IsNot Nothing Then _usedIds.Remove(id.ToString())
        Next
    End Sub

    Private Sub CollectIds(ByVal layout As DataLayout)
        If layout Is Nothing OrElse layout.Row Is Nothing Then Return
        For Each row As RowControl In layout.Row
            AddId(AttributeType.GetAttributeValue(row.RowAttributes, "id"))
            If row.Cell Is Nothing Then Continue For
            For Each cell As ColumnControl In row.Cell
                AddId(AttributeType.GetAttributeValue(cell.CellAttributes, "id"))
                If String.IsNullOrEmpty(cell.Value) Then Continue For
                Dim parser As New ASPXParser()
                parser.Parse(cell.Value)
                For Each tag As Tag In parser.GenAndAspInAllDomLevel
                    AddId(tag.Identifier)
                Next
            Next
        Next
    End Sub

    Private Sub AddId(ByVal id As String)
        If Not String.IsNullOrEmpty(id) Then _usedIds(id) = True
    End Sub

End Class
