' A user control that pairs a grid with a cell editor and a tab control of code tabs. It passes
' the grid's and cell editor's events outward by raising its own events of the same names.
' Initialize must run before the control is used: it binds the grid to a layout and position and
' then subscribes to cell-change notifications. Moving to another cell commits any pending editor
' text and loads the new cell. A tag change rebuilds the tabs, asking the host for them through
' SendCommand, and resize handlers nudge the scroll bars and splitter so they relayout.
Imports System.Windows.Forms
Imports System
Imports GalvaVik.Parser
Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

''' <summary>
''' Events not raised from a method of their own here are raised from handlers that forward the
''' grid's or cell editor's event of the same name unchanged.
''' </summary>
Public Class DataGridEditor

    ''' <summary>
    ''' Control name under which the base editor tab page is looked up in
    ''' tcEditorTabControl.Controls; ResetTabs keeps that page while discarding every other tab.
    ''' </summary>
    Public Const dge_BaseTabName As String = "tpgLayoutTagEditor"
    Private Const QuickEditorName As String = "Cell Editor"

    Public Delegate Sub NewControlDroppingEventHandler(ByVal e As DropEventArgs)
    Public Event NewControlDropping As NewControlDroppingEventHandler

    Public Delegate Sub RemoveFromGridEventHandler(ByVal e As RemoveFromGridEventArgs)
    Public Event RemoveFromGrid As RemoveFromGridEventHandler

    Public Delegate Sub GenTagChangingOnQuickEditorEventHandler(ByVal e As ChangeOnQEEventArgs)
    Public Event GenTagChangingOnQuickEditor As GenTagChangingOnQuickEditorEventHandler

    Public Delegate Sub LayoutChangedEventHandler(ByVal e As LayoutChangedArgs)
    Public Event LayoutChanged As LayoutChangedEventHandler

    ''' <summary>
    ''' Raised both to forward grid commands and by AddCodeTabs, which reads its reply back from the
    ''' command's ReturnObj after the event returns.
    ''' </summary>
    Public Delegate Sub SendCommandEventHandler(ByVal command As DataGridCommand)
    Public Event SendCommand As SendCommandEventHandler

    Public Delegate Sub RequireUndoRedoButtonChangeEventHandler()
    ''' <summary>
    ''' Raised when the grid gains or loses focus, when the cell editor text changes and when the
    ''' cell editor itself asks for it.
    ''' </summary>
    Public Event RequireUndoRedoButtonChange As RequireUndoRedoButtonChangeEventHandler

    Public Delegate Sub CellSelectionChangedEventHandler(ByVal pos As Position)
    Public Event CellSelectionChanged As CellSelectionChangedEventHandler

    Private _prevContentInQuickEditor As String

    Private _layoutMgr As BaseLayout

    ''' <summary>
    ''' Splitter sizing runs only once the control has a height. Above 450 px the lower pane gets a
    ''' fixed 300 px (height 800 gives the grid 500); otherwise the height is split in half (400
    ''' gives 200).
    ''' </summary>
    Private Sub DataGridEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Size.Height = 0 Then Return
        If Me.Size.Height > 450 Then
            SplitContainer1.SplitterDistance = Me.Size.Height - 300
        Else
            SplitContainer1.SplitterDistance = Me.Size.Height / 2
        End If
    End Sub

    ''' <summary>
    ''' Runs when the grid or the cell editor is resized. It records the first displayed column by
    ''' scanning row 0's cells. Index 0 is kept when nothing is displayed, the grid is empty or the
    ''' scan throws.
    ''' </summary>
    Private Sub SplitContainer1Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dataGridView.Resize, cellEditor.Resize
        Dim firstVisibleColumn As Integer = 0
        Dim idx As Integer
        Try
            If dataGridView.ColumnCount > 0 AndAlso dataGridView.RowCount > 0 Then
                For idx = 0 To dataGridView.ColumnCount - 1
                    If dataGridView.Rows(0).Cells(idx).Displayed Then
                        firstVisibleColumn = idx
                        Exit For
                    End If
                Next
            End If
        Catch
        End Try

        ' Turning the scroll bars off and back on forces the grid to recompute them for its new
        ' size.
        dataGridView.ScrollBars = ScrollBars.None
        dataGridView.ScrollBars = ScrollBars.Both

        Try
            ' The saved column is put back only when it is still in range and the grid reports a
            ' displayed scrolling column (the index is -1 when there is none), so the view stays
            ' on the same column.
            If firstVisibleColumn < dataGridView.ColumnCount AndAlso dataGridView.FirstDisplayedScrollingColumnIndex >= 0 Then
                dataGridView.FirstDisplayedScrollingColumnIndex = firstVisibleColumn
            End If
        Catch ex As Exception
        End Try

        ' As with the grid, the editor's scroll bar type is switched away and back, and the
        ' control's AutoScroll is toggled, to make each re-evaluate its scroll bars.
        cellEditor.ScrollBarType = CType(6, ActiproSoftware.SyntaxEditor.ScrollBarType)
        cellEditor.ScrollBarType = CType(0, ActiproSoftware.SyntaxEditor.ScrollBarType)
        Me.AutoScroll = False
        Me.AutoScroll = True
    End Sub

    Private Sub SplitContainer1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The host form is captured on the first Initialize, and its SizeChanged handler is attached
    ''' only then, guarded by the Nothing check.
    ''' </summary>
    Private WithEvents mainForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Title of the tab the user last switched to, kept by SelectionChanged and used by
    ''' UpdateCodeTabs to reselect the same tab after the tab set is rebuilt.
    ''' </summary>
    Public currentTabTitle As String = ""

    ''' <summary>
    ''' Detaching CurrentCellChanged before initializing the grid keeps cell moves during setup from
    ''' calling UpdateCellEditor, which would commit editor text. Re-attaching afterwards also keeps
    ''' repeated calls from subscribing twice, since removing a handler that is not attached does
    ''' nothing.
    ''' </summary>
    Public Sub Initialize(ByVal layoutMgr As BaseLayout, ByVal position As Position)

        RemoveHandler dataGridView.CurrentCellChanged, AddressOf Me.dataGridView_CurrentCellChanged

        dataGridView.Initialize(layoutMgr, position)

        ' The grid is handed this method so it can ask for a cell editor refresh itself.
        dataGridView.SetUpdateQuickEditorFunc(AddressOf Me.UpdateCellEditor)

        Me.UpdateCellEditor(False) 'If the previous one has changes, do NOT commit them

        AddHandler dataGridView.CurrentCellChanged, AddressOf Me.dataGridView_CurrentCellChanged

        If mainForm Is Nothing Then
            mainForm = Me.FindForm()
            AddHandler Me.mainForm.SizeChanged, AddressOf MainForm_SizeChanged
        End If

        _layoutMgr = layoutMgr

        SplitContainer1.BackColor = Color.DarkGray

        dataGridView.Focus()
    End Sub

    Private Sub dataGridView_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dataGridView.CellClick

    End Sub

    ''' <summary>
    ''' Subscribed in Initialize rather than through Handles, so it does nothing until Initialize
    ''' has run; the editor's pending text is committed before it switches cells.
    ''' </summary>
    Private Sub dataGridView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Update the Quick Editor
        UpdateCellEditor()
    End Sub

    Private Sub dataGridView_SendCommand(ByVal command As DataGridCommand) Handles dataGridView.SendCommand
        RaiseEvent SendCommand(command)
    End Sub

    Private Sub dataGridView_RemoveFromGrid(ByVal e As RemoveFromGridEventArgs) Handles dataGridView.RemoveFromGrid
        RaiseEvent RemoveFromGrid(e)
    End Sub

    Private Sub dataGridView_LayoutChanged(ByVal e As LayoutChangedArgs) Handles dataGridView.LayoutChanged
        'Force a tabitem reload on the currentCell as layout happens affest this tab.
        ' As in UpdateCellEditor, a section header clears the editor and a spanned cell is edited
        ' through the cell that spans it.
        If dataGridView.CurrentCell Is Nothing OrElse CType(dataGridView.CurrentCell, GridCell).IsSectionHeader Then
            cellEditor.SetCell(CType(Nothing, GridCell))
        Else
            cellEditor.SetCell(CType(dataGridView.CurrentCell, GridCell).SpannedBy)
        End If
        ' The editor is reloaded before the event goes out, so listeners see it showing the
        ' current cell.
        RaiseEvent LayoutChanged(e)
    End Sub

    Private Sub dataGridView_NewControlDropping(ByVal e As DropEventArgs) Handles dataGridView.NewControlDropping
        RaiseEvent NewControlDropping(e)
    End Sub

    Private Sub dataGridView_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles dataGridView.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub dataGridView_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles dataGridView.LostFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

#Region "Dynamic Context menu support"
    ''' <summary>
    ''' Each Can* check asks the grid when it has focus. Otherwise it looks at whatever control
    ''' inside this one has focus; if that is a syntax editor, cut is possible only with a non-empty
    ''' selection.
    ''' </summary>
    Public Function CanCut() As Boolean
        If dataGridView.Focused Then
            Return dataGridView.CanCut
        Else
            Dim control As Control = Utils.FindFocusedControl(Me)
            ' GetType Is matches the exact SyntaxEditor type only, so a subclass of it yields
            ' False.
            If (Not control Is Nothing) AndAlso (control.GetType Is GetType(SyntaxEditor)) Then
                Dim se As SyntaxEditor = CType(control, SyntaxEditor)
                Return (se.SelectedView.SelectedText <> "")
            End If
            Return False
        End If
    End Function

    Public Function CanCopy() As Boolean

        If dataGridView.Focused Then
            Return dataGridView.CanCopy
        Else
            Dim control As Control = Utils.FindFocusedControl(Me)
            If Not control Is Nothing AndAlso control.GetType Is GetType(SyntaxEditor) Then
                Dim se As SyntaxEditor = CType(control, SyntaxEditor)
                Return (se.SelectedView.SelectedText <> "")
            End If
            Return False
        End If

    End Function

    Public Function CanPaste() As Boolean

        If dataGridView.Focused Then
            Return dataGridView.CanPaste
        Else
            Dim control As Control = Utils.FindFocusedControl(Me)
            If Not control Is Nothing AndAlso control.GetType Is GetType(SyntaxEditor) Then
                Dim se As SyntaxEditor = CType(control, SyntaxEditor)
                ' Paste depends on the editor view's own paste check, not on whether text is
                ' selected.
                Return se.SelectedView.CanPaste
            End If
            Return False
        End If

    End Function

    Public Function CanDelete() As Boolean

        If dataGridView.Focused Then
            Return dataGridView.CanDelete
        Else
            Dim control As Control = Utils.FindFocusedControl(Me)
            If Not control Is Nothing AndAlso control.GetType Is GetType(SyntaxEditor) Then
                Dim se As SyntaxEditor = CType(control, SyntaxEditor)
                Return se.SelectedView.SelectedText <> ""
            End If
            Return False
        End If

    End Function

#End Region

    ''' <summary>
    ''' False when there is no cell editor, rather than failing.
    ''' </summary>
    Public Function HasChangesOnCellEditor() As Boolean
        If cellEditor Is Nothing Then Return False
        Return cellEditor.HasChanges()
    End Function

    Public Sub CommitChanges()
        If cellEditor Is Nothing Then Return
        cellEditor.CommitChanges()
        ' Refreshed so the grid repaints with the text just committed from the editor.
        dataGridView.Refresh()
    End Sub

    ''' <summary>
    ''' By default pending editor text is committed first, so the returned layout includes it;
    ''' passing False returns the layout without the uncommitted edits.
    ''' </summary>
    Public Function GetDataLayout(Optional ByVal commitQEUpdate As Boolean = True) As DataLayout
        If dataGridView Is Nothing Then Return Nothing

        If commitQEUpdate Then cellEditor.CommitChanges()
        Return dataGridView.GetDataLayout(False, False)
    End Function

    Public ReadOnly Property Position() As Position
        Get
            ' Nothing when there is no grid.
            If dataGridView IsNot Nothing Then
                Return dataGridView.Position
            End If
            Return Nothing
        End Get
    End Property

    Private Sub cellEditor_RequireUndoRedoButtonChange() Handles cellEditor.RequireUndoRedoButtonChange
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub cellEditor_LayoutChanged(ByVal e As LayoutChangedArgs) Handles cellEditor.LayoutChanged
        RaiseEvent LayoutChanged(e)
    End Sub

    Private Sub dataGridView_CellChanged() Handles dataGridView.CellChanged
        RaiseEvent CellSelectionChanged(dataGridView.Position)
    End Sub

    ''' <summary>
    ''' No tag or a proforma grid leaves only the base tab; any other tag gets the code tabs
    ''' provided for its identifier.
    ''' </summary>
    Private Sub dataGridView_CurrentTagChanged(ByVal tag As Tag) Handles dataGridView.CurrentTagChanged
        If tag Is Nothing Then
            ResetTabs()
        ElseIf Utils.IsProforma(dataGridView) Then
            ResetTabs()
        Else
            UpdateCodeTabs(tag)
        End If
    End Sub

    Private Sub cellEditor_GenTagChangingOnQuickEditor(ByVal e As ChangeOnQEEventArgs) Handles cellEditor.GenTagChangingOnQuickEditor
        RaiseEvent GenTagChangingOnQuickEditor(e)
    End Sub

    ''' <summary>
    ''' Shared by the grid callback and the cell-change handler. Pending edits for the old cell are
    ''' committed first unless the caller opts out. No current cell or a section header empties the
    ''' editor; otherwise the editor receives the cell that spans the current one, and focus goes
    ''' back to the grid.
    ''' </summary>
    Public Sub UpdateCellEditor(Optional ByVal commitPreviousChanges As Boolean = True)

        If commitPreviousChanges Then CommitChanges()

        If dataGridView.CurrentCell Is Nothing OrElse CType(dataGridView.CurrentCell, GridCell).IsSectionHeader Then
            cellEditor.SetCell(CType(Nothing, GridCell))
        Else
            cellEditor.SetCell(CType(dataGridView.CurrentCell, GridCell).SpannedBy)
            dataGridView.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild as the public string overload, driven by the tag's identifier. An empty
    ''' identifier leaves only the base tab.
    ''' </summary>
    Private Sub UpdateCodeTabs(ByVal tag As Tag)

        ' Layout is suspended while tabs are cleared and re-added so the control relayouts once
        ' instead of once per tab.
        tcEditorTabControl.SuspendLayout()

        Dim tagid As String = tag.Identifier

        ResetTabs()

        If tagid <> "" Then
            AddCodeTabs(tagid)
        End If

        ' Make the last tab active (the one that was active before the selection changed)
        If Not currentTabTitle Is Nothing AndAlso Not currentTabTitle.Trim = "" AndAlso Not tcEditorTabControl.TabPages.Count = 0 Then
            Dim tab As Crownwood.DotNetMagic.Controls.TabPage
            For Each tab In tcEditorTabControl.TabPages
                ' Titles are compared case-insensitively. The matching tab is marked selected, and
                ' it is also given focus unless it is named CellEditor.
                If tab.Title.Equals(currentTabTitle, System.StringComparison.InvariantCultureIgnoreCase) Then
                    tab.Selected = True
                    If Not tab.Name.Equals("CellEditor", System.StringComparison.InvariantCultureIgnoreCase) Then tab.Select()
                End If
            Next
        End If

        tcEditorTabControl.ResumeLayout()

        dataGridView.Focus()
    End Sub

    ''' <summary>
    ''' Public entry point taking an identifier directly; it rebuilds the tabs and restores the last
    ''' selected one in the same way as the Tag overload.
    ''' </summary>
    Public Sub UpdateCodeTabs(ByVal tagId As String)

        tcEditorTabControl.SuspendLayout()

        ResetTabs()

        If tagId <> "" Then
            AddCodeTabs(tagId)
        End If

        ' Make the last tab active (the one that was active before the selection changed)
        If Not currentTabTitle Is Nothing AndAlso Not currentTabTitle.Trim = "" AndAlso Not tcEditorTabControl.TabPages.Count = 0 Then
            Dim tab As Crownwood.DotNetMagic.Controls.TabPage
            For Each tab In tcEditorTabControl.TabPages
                If tab.Title.Equals(currentTabTitle, System.StringComparison.InvariantCultureIgnoreCase) Then
                    tab.Selected = True
                    If Not tab.Name.Equals("CellEditor", System.StringComparison.InvariantCultureIgnoreCase) Then tab.Select()
                End If
            Next
        End If

        tcEditorTabControl.ResumeLayout()

        dataGridView.Focus()

    End Sub

    ''' <summary>
    ''' The base tab is fetched by name before the clear, then added back first. If no control of
    ''' that name is found the field becomes Nothing and the tab control is left empty.
    ''' </summary>
    Private Sub ResetTabs()
        If Not IsNothing(tcEditorTabControl.Controls) Then
            tpgLayoutTagEditor = tcEditorTabControl.Controls(dge_BaseTabName)
            tcEditorTabControl.TabPages.Clear()
        End If

        If Not IsNothing(tpgLayoutTagEditor) Then
            tcEditorTabControl.TabPages.Add(tpgLayoutTagEditor)
        End If

        dataGridView.Focus()
    End Sub

    ''' <summary>
    ''' A GetCodeTabs command carries the control name. A handler may set ReturnObj to an ArrayList
    ''' of tab pages, which are appended after the base tab; Nothing adds no tabs.
    ''' </summary>
    Private Sub AddCodeTabs(ByVal ctrlName As String)
        Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetCodeTabs, New Object() {ctrlName})
        RaiseEvent SendCommand(cmd)

        ' Add the new, context-specific tabs
        If Not cmd.ReturnObj Is Nothing Then
            Dim tabPages As ArrayList = CType(cmd.ReturnObj, ArrayList)
            Dim tab As Crownwood.DotNetMagic.Controls.TabPage
            For Each tab In tabPages
                tcEditorTabControl.TabPages.Add(tab)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Any text change in the cell editor asks listeners to refresh their undo and redo buttons.
    ''' </summary>
    Public Sub QuickEditor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cellEditor.TextChanged
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    ''' <summary>
    ''' Prefers giving focus to the grid when it exists and is visible, and otherwise focuses the
    ''' control itself.
    ''' </summary>
    Public Overloads Sub Focus()

        If Not Me.dataGridView Is Nothing AndAlso Me.dataGridView.Visible Then
            Me.dataGridView.Focus()
        Else
            MyBase.Focus()
        End If

    End Sub

    Public Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim isCollapsed As Boolean

            ' The splitter is touched only when the height exceeds twice the first panel's
            ' minimum, e.g. more than 50 px with a minimum of 25. The first panel is uncollapsed
            ' temporarily so its distance can change.
            If Me.Size.Height > 0 Then
                If Me.Size.Height > SplitContainer1.Panel1MinSize * 2 Then
                    isCollapsed = SplitContainer1.Panel1Collapsed
                    SplitContainer1.Panel1Collapsed = False

                    ' Moving the splitter by one pixel and back forces a relayout. Taller controls
                    ' step down first and shorter ones step up first, and the collapsed state is
                    ' restored afterwards.
                    If Me.Size.Height > 300 Then
                        SplitContainer1.SplitterDistance -= 1
                        SplitContainer1.SplitterDistance += 1
                    Else
                        SplitContainer1.SplitterDistance += 1
                        SplitContainer1.SplitterDistance -= 1
                    End If

                    If isCollapsed Then
                        SplitContainer1.Panel1Collapsed = True
                    End If

                End If

            End If
        Catch
            ' This is a self-fixing thing (the Size property - probably focus related, will be correct eventually)
        End Try

    End Sub

#Region "Code Tag Editor Menu"

    ''' <summary>
    ''' Collapsing the grid panel gives the editor the whole height, and calling again restores it.
    ''' _isMaximized is flipped alongside so the button image matches the panel state.
    ''' </summary>
    Public Sub MaximizeEditor()

        ' Show or hide the grid
        SplitContainer1.Panel1Collapsed = Not SplitContainer1.Panel1Collapsed
        _isMaximized = Not _isMaximized

        SetMaximizeRestoreImage()
    End Sub

    Public _isMaximized As Boolean = False

    ''' <summary>
    ''' The title is recorded only when both the old and the new page exist, so selection changes
    ''' involving a Nothing page leave the remembered title alone.
    ''' </summary>
    Private Sub tcEditorTabControl_SelectionChanged(ByVal sender As Crownwood.DotNetMagic.Controls.TabControl, ByVal oldPage As Crownwood.DotNetMagic.Controls.TabPage, ByVal newPage As Crownwood.DotNetMagic.Controls.TabPage) Handles tcEditorTabControl.SelectionChanged
        If Not newPage Is Nothing AndAlso Not oldPage Is Nothing Then
            currentTabTitle = newPage.Title
        End If
    End Sub

    ''' <summary>
    ''' Entering the base tab refreshes the maximize/restore image so it matches _isMaximized.
    ''' </summary>
    Private Sub tpgLayoutTagEditor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpgLayoutTagEditor.Enter
        SetMaximizeRestoreImage()
    End Sub

    Private Sub SetMaximizeRestoreImage()

        ' While maximized the button shows the restore image, otherwise the maximize image; both
        ' are loaded through BaseMenu with the grid passed along.
        If _isMaximized Then
            cellEditor.btnExpandCollapse.Image = BaseMenu.LoadImageResource("CodeEditorRestore.gif", dataGridView)
        Else
            cellEditor.btnExpandCollapse.Image = BaseMenu.LoadImageResource("CodeEditorMaximize.gif", dataGridView)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' This is a hack to allow external access to the Actipro Syntax Editor.
    ''' In this config, the Actipro editor is not accessible (because it is fronted by the CellEditor)
    ''' If there are any changes to be made to this DLL, this hack will go away.
    ''' </summary>
    Public ReadOnly Property CurrentCellEditor() As CellEditor
        Get
            ' Returns the embedded cell editor control itself, so callers act on the live instance
            ' shown in this control.
            Return cellEditor
        End Get
    End Property

    Public ReadOnly Property CurrentGrid() As Grid
        Get
            ' Returns the embedded grid control itself.
            Return dataGridView
        End Get
    End Property


End Class
