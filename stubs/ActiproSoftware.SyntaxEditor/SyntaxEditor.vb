' Stand-in for Actipro SyntaxEditor (not served by any registry): a plain multi-line text editor on a Windows Forms TextBox, with only the members GalvaVik Designer calls.
Imports System.Windows.Forms

Namespace Global.ActiproSoftware.SyntaxEditor

    ''' <summary>
    ''' Which scroll bars the editor shows. With no flag set both show as they are needed;
    ''' Horizontal or Vertical alone limits them to that bar. Forced is accepted and has no
    ''' further effect here.
    ''' </summary>
    <Flags()> _
    Public Enum ScrollBarType
        Horizontal = 1
        Vertical = 2
        Forced = 4
    End Enum

    ''' <summary>A multi-line code editor: the text, its selection and its scroll bars.</summary>
    Public Class SyntaxEditor
        Inherits TextBox

        Private _scrollBarType As ScrollBarType
        Private ReadOnly _selectedView As EditorView

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            AcceptsTab = True
            WordWrap = False
            ScrollBars = ScrollBars.Both
            Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!)
            _selectedView = New EditorView(Me)
        End Sub

        ''' <summary>The view the user works in: its selection and what can be pasted into it.</summary>
        Public ReadOnly Property SelectedView() As EditorView
            Get
                Return _selectedView
            End Get
        End Property

        Public Property ScrollBarType() As ScrollBarType
            Get
                Return _scrollBarType
            End Get
            Set(ByVal value As ScrollBarType)
                _scrollBarType = value
                Select Case value And (ScrollBarType.Horizontal Or ScrollBarType.Vertical)
                    Case ScrollBarType.Horizontal
                        ScrollBars = ScrollBars.Horizontal
                    Case ScrollBarType.Vertical
                        ScrollBars = ScrollBars.Vertical
                    Case Else
                        ScrollBars = ScrollBars.Both
                End Select
            End Set
        End Property

    End Class

    Public Class EditorView

        Private ReadOnly _editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            _editor = editor
        End Sub

        Public ReadOnly Property SelectedText() As String
            Get
                Return _editor.SelectedText
            End Get
        End Property

        ''' <summary>True when the editor takes input and the clipboard holds text.</summary>
        Public ReadOnly Property CanPaste() As Boolean
            Get
                Return Not _editor.ReadOnly AndAlso Clipboard.ContainsText()
            End Get
        End Property

    End Class

End Namespace
