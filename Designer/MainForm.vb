Imports System.IO
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid

''' <summary>
''' The designer's main window: a DataGridEditor on the layout file named on the command line,
''' or on the Table Panel prototype when none is named. Size, location and state come from
''' DesignerSettings and are stored there on close, when a pending cell editor edit is committed.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents editor As New DataGridEditor()
    Private _toolbox As New Toolbox()
    Private _layoutFile As String = ""
    Private _definition As LayoutDefinition
    Private _layoutManager As BaseLayout
    Private _commands As GridCommands

    Public Sub New(ByVal args() As String)
        Dim gridKind As GridType = GridType.TableControlDataView
        If args.Length > 1 Then gridKind = CType([Enum].Parse(GetType(GridType), args(1), True), GridType)

        If args.Length > 0 Then
            _layoutFile = Path.GetFullPath(args(0))
            _definition = LayoutDefinition.GetFromXML(_layoutFile)
        Else
            _definition = New GridLayout(gridKind, Nothing).GetPrototype()
        End If

        Dim sections As New ArrayList
        For Each layout As DataLayout In _definition.DataLayout
            sections.Add(New LayoutSection(layout, ""))
        Next
        _layoutManager = New BaseLayout(New GridLayout(gridKind, DirectCast(sections.ToArray(GetType(LayoutSection)), LayoutSection()), True))

        Text = "GalvaVik Designer - " & If(_layoutFile = "", "Table Panel prototype", Path.GetFileName(_layoutFile))
        _commands = New GridCommands(editor)
        editor.Dock = DockStyle.Fill
        Controls.Add(editor)
        Controls.Add(_toolbox)
        Controls.Add(New EditMenu(editor))
        LoadWindowSettings()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        editor.Initialize(_layoutManager, Nothing)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' The grid takes the focus first, as at a press on it: the commit empties the cell editor's
        ' tab control, and Mono's TabControl fails when the focus moves out of a removed page into it.
        editor.CurrentGrid.Focus()
        If editor.HasChangesOnCellEditor() Then editor.CommitChanges()
        SaveWindowSettings()
        MyBase.OnFormClosing(e)
    End Sub

    Private Sub editor_SendCommand(ByVal command As DataGridCommand) Handles editor.SendCommand
        _commands.Answer(command)
        ' The grid stores a new page directive after this handler and raises no LayoutChanged for it.
        If command.CommandType = CommandType.PageDirective AndAlso command.ReturnObj IsNot Nothing Then BeginInvoke(New MethodInvoker(Sub() SaveLayout(editor.GetDataLayout(False))))
    End Sub

    Private Sub editor_RemoveFromGrid(ByVal e As RemoveFromGridEventArgs) Handles editor.RemoveFromGrid
        _commands.ReleaseIds(e)
    End Sub

    Private Sub editor_NewControlDropping(ByVal e As DropEventArgs) Handles editor.NewControlDropping
        Toolbox.Fill(e, _commands)
    End Sub

    Private Sub editor_LayoutChanged(ByVal e As LayoutChangedArgs) Handles editor.LayoutChanged
        SaveLayout(e.Layout)
    End Sub

    ''' <summary>
    ''' Writes the edited layout back to the layout file the program was started on. Nothing is
    ''' written when it shows the prototype.
    ''' </summary>
    Private Sub SaveLayout(ByVal layout As DataLayout)
        If _layoutFile <> "" Then LayoutFile.Save(_layoutFile, _definition, layout)
    End Sub

    Friend ReadOnly Property Commands() As GridCommands
        Get
            Return _commands
        End Get
    End Property

    Private Sub LoadWindowSettings()
        Dim settings As DesignerSettings = DesignerSettings.Current
        Size = New Drawing.Size(1024, 700)
        If settings.WindowWidth <> "" AndAlso settings.WindowHeight <> "" Then
            Size = New Drawing.Size(CInt(settings.WindowWidth), CInt(settings.WindowHeight))
        End If
        If settings.WindowLocationX <> "" AndAlso settings.WindowLocationY <> "" Then
            StartPosition = FormStartPosition.Manual
            Location = New Drawing.Point(CInt(settings.WindowLocationX), CInt(settings.WindowLocationY))
        End If
        Select Case settings.WindowState.ToLower()
            Case "maximized"
                WindowState = FormWindowState.Maximized
            Case "minimized"
                WindowState = FormWindowState.Minimized
        End Select
    End Sub

    Private Sub SaveWindowSettings()
        Dim settings As DesignerSettings = DesignerSettings.Current
        settings.WindowState = WindowState.ToString().ToLower()
        Dim bounds As Drawing.Rectangle = If(WindowState = FormWindowState.Normal, Me.Bounds, RestoreBounds)
        settings.WindowWidth = bounds.Width.ToString()
        settings.WindowHeight = bounds.Height.ToString()
        settings.WindowLocationX = bounds.X.ToString()
        settings.WindowLocationY = bounds.Y.ToString()
    End Sub

End Class
