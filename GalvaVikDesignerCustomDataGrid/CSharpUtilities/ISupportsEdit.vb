Namespace Global.GalvaVik.CSharpUtilities.MenuManagers

    ''' <summary>
    ''' A control whose selection the Edit menu can cut, copy, paste, delete, undo and redo. The
    ''' Can* answers enable the menu items; the *Visible answers show or hide undo and redo.
    ''' </summary>
    Public Interface ISupportsEdit
        ReadOnly Property CanCut() As Boolean
        ReadOnly Property CanCopy() As Boolean
        ReadOnly Property CanPaste() As Boolean
        ReadOnly Property CanDelete() As Boolean
        ReadOnly Property CanUndo() As Boolean
        ReadOnly Property CanRedo() As Boolean
        ReadOnly Property CanSelectAll() As Boolean
        ReadOnly Property CanShowProperties() As Boolean
        ReadOnly Property RedoVisible() As Boolean
        ReadOnly Property UndoVisible() As Boolean
        Sub Copy()
        Sub Cut()
        Sub Paste()
        Sub Delete()
        Sub Redo()
        Sub Undo()
    End Interface

End Namespace
