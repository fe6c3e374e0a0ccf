Imports ActiproSoftware.SyntaxEditor

''' <summary>
''' The cell editor in the lower pane: shows the markup of the grid's current cell and writes the
''' edited text back into the cell on CommitChanges.
''' </summary>
Public Class CellEditor
    Inherits UserControl

    Public Event RequireUndoRedoButtonChange()
    Public Event LayoutChanged(ByVal e As LayoutChangedArgs)
    Public Event GenTagChangingOnQuickEditor(ByVal e As ChangeOnQEEventArgs)

    Public WithEvents btnExpandCollapse As Button
    Private WithEvents _editor As SyntaxEditor
    Private ReadOnly _grid As Grid
    Private ReadOnly _owner As DataGridEditor
    Private _cell As GridCell
    ' The markup as SetCell or the last commit left it; edits are measured against it.
    Private _loadedText As String = ""
    Private _loading As Boolean

    Public Sub New(ByVal grid As Grid, ByVal owner As DataGridEditor)
        _grid = grid
        _owner = owner

        _editor = New SyntaxEditor()
        _editor.Dock = DockStyle.Fill
        _editor.ReadOnly = True

        btnExpandCollapse = New Button()
        btnExpandCollapse.FlatStyle = FlatStyle.Flat
        btnExpandCollapse.FlatAppearance.BorderSize = 0
        btnExpandCollapse.Size = New Size(22, 22)
        btnExpandCollapse.Dock = DockStyle.Top
        btnExpandCollapse.Image = BaseMenu.LoadImageResource("CodeEditorMaximize.gif", grid)

        Dim tools As New Panel()
        tools.Dock = DockStyle.Right
        tools.Width = 24
        tools.Controls.Add(btnExpandCollapse)

        Controls.Add(_editor)
        Controls.Add(tools)
    End Sub

    Public Property ScrollBarType() As ScrollBarType
        Get
            Return _editor.ScrollBarType
        End Get
        Set(ByVal value As ScrollBarType)
            _editor.ScrollBarType = value
        End Set
    End Property

    ''' <summary>Shows the cell's markup for editing; Nothing empties the editor and makes it read-only.</summary>
    Public Sub SetCell(ByVal cell As GridCell)
        _cell = cell
        _loading = True
        If cell Is Nothing Then
            _loadedText = ""
        Else
            _loadedText = cell.StringValue
        End If
        _editor.Text = _loadedText
        _editor.ReadOnly = (cell Is Nothing)
        _loading = False
    End Sub

    Public Function HasChanges() As Boolean
        Return _cell IsNot Nothing AndAlso _editor.Text <> _loadedText
    End Function

    ''' <summary>
    ''' Writes the edited markup into the cell. When the edit removes or adds identified gen: or
    ''' asp: tags, GenTagChangingOnQuickEditor is raised before the cell changes; LayoutChanged
    ''' follows with the new layout.
    ''' </summary>
    Public Sub CommitChanges()
        If Not HasChanges() Then Return
        Dim newText As String = _editor.Text

        Dim newParser As New ASPXParser()
        newParser.Parse(newText)
        If Not Identifiers(_cell.GetGenAndASPXTagsInAllDomLevel()).SetEquals(Identifiers(newParser.GenAndAspInAllDomLevel)) Then
            RaiseEvent GenTagChangingOnQuickEditor(New ChangeOnQEEventArgs())
        End If

        _cell.StringValue = newText
        _loadedText = newText
        RaiseEvent LayoutChanged(New LayoutChangedArgs(_grid.GetDataLayout(False, False), _grid.CurrentCell, _grid.FirstDisplayedCell))
        _grid.Refresh()
        _grid.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    ''' <summary>The identifiers of the identified tags among tags.</summary>
    Private Shared Function Identifiers(ByVal tags As ArrayList) As HashSet(Of String)
        Dim ids As New HashSet(Of String)
        For Each t As Tag In tags
            If t.HasIdentifier Then ids.Add(t.Identifier)
        Next
        Return ids
    End Function

    Private Sub _editor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _editor.TextChanged
        If Not _loading Then OnTextChanged(e)
    End Sub

    Private Sub _editor_FocusChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _editor.GotFocus, _editor.LostFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub btnExpandCollapse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpandCollapse.Click
        _owner.MaximizeEditor()
    End Sub

End Class
