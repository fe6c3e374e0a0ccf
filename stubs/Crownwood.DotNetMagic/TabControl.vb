' Stand-in for Crownwood DotNetMagic's Controls.TabControl (not served by any registry): a Windows Forms TabControl with the members GalvaVik Designer sets and reads.
Imports System.Windows.Forms

Namespace Global.Crownwood.DotNetMagic.Controls

    ''' <summary>How the tabs are drawn: as document tabs.</summary>
    Public Enum VisualAppearance
        MultiDocument
    End Enum

    Public Delegate Sub SelectionChangedHandler(ByVal sender As TabControl, ByVal oldPage As TabPage, ByVal newPage As TabPage)

    ''' <summary>
    ''' Tabbed pages. TabPages, Controls(name) and SelectedIndex are those of the Windows Forms
    ''' control; SelectionChanged tells which page was left and which one was chosen.
    ''' </summary>
    Public Class TabControl
        Inherits System.Windows.Forms.TabControl

        Private _lastPage As TabPage
        Private _images As ImageList
        ' The pages' own Image objects, in the order of _images.
        Private ReadOnly _shownImages As New List(Of System.Drawing.Image)

        Public Shadows Appearance As VisualAppearance
        Public Style As Common.VisualStyle
        Public OfficeDockSides As Boolean
        Public ShowClose As Boolean
        Public ShowDropSelect As Boolean
        Public AllowDragReorder As Boolean

        ''' <summary>Raised when another page is selected. oldPage is Nothing when the page left is no longer in the control.</summary>
        Public Event SelectionChanged As SelectionChangedHandler

        ''' <summary>Shows each page's ToolTip when the mouse rests on its tab.</summary>
        Public Property TextTips() As Boolean
            Get
                Return ShowToolTips
            End Get
            Set(ByVal value As Boolean)
                ShowToolTips = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim newPage As TabPage = TryCast(SelectedTab, TabPage)
            If newPage IsNot _lastPage Then
                Dim oldPage As TabPage = _lastPage
                _lastPage = newPage
                RaiseEvent SelectionChanged(Me, oldPage, newPage)
            End If
        End Sub

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page As TabPage = TryCast(e.Control, TabPage)
            If page IsNot Nothing Then
                ShowImage(page)
                If _lastPage Is Nothing AndAlso SelectedTab Is page Then _lastPage = page
            End If
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
            MyBase.OnControlRemoved(e)
            If e.Control Is _lastPage Then _lastPage = Nothing
        End Sub

        ''' <summary>Puts the page's Image on its tab.</summary>
        Friend Sub ShowImage(ByVal page As TabPage)
            If page.Image Is Nothing Then
                page.ImageIndex = -1
                Return
            End If
            If _images Is Nothing Then
                _images = New ImageList()
                _images.ColorDepth = ColorDepth.Depth32Bit
                ImageList = _images
            End If
            If Not _shownImages.Contains(page.Image) Then
                _shownImages.Add(page.Image)
                _images.Images.Add(page.Image)
            End If
            page.ImageIndex = _shownImages.IndexOf(page.Image)
        End Sub

    End Class

End Namespace
