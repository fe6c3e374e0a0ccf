' Declares two delegate signatures inside the partial Grid control, which derives from
' DataGridView: one receives a DataGridCommand and the other receives a Boolean.
Imports System.Drawing.Design

Imports ActiproSoftware.Controls

Imports GalvaVik.Designer
Imports GalvaVik.Grid
Imports GalvaVik.Grid.QuickEdit


Partial Public Class Grid

    Inherits DataGridView
    Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit

#Region "QuickEdit to Compilable Code Conversion"


#Region "Update command code"

    ''' <summary>
    ''' Any Sub that takes a single DataGridCommand argument can be bound to this delegate.
    ''' </summary>
    Public Delegate Sub SendCommandEventHandler(ByVal command As DataGridCommand)

    ''' <summary>
    ''' Methods bound to this delegate receive the commitPreviousChanges flag as their only
    ''' argument.
    ''' </summary>
    Public Delegate Sub UpdateQuickEditorDelegate(ByVal commitPreviousChanges As Boolean)

#End Region

#End Region

End Class
