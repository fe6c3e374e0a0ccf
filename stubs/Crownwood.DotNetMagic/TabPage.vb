' Stand-in for Crownwood DotNetMagic's Controls.TabPage (not served by any registry): a Windows Forms TabPage with the members GalvaVik Designer sets and reads.
Imports System.Drawing

Namespace Global.Crownwood.DotNetMagic.Controls

    ''' <summary>A page of a TabControl: its tab's title, image and tool tip, and whether it is the selected page.</summary>
    Public Class TabPage
        Inherits System.Windows.Forms.TabPage

        Private _image As Image

        ' Tab colours of the selected and the other pages; Color.Empty keeps the control's own.
        Public InactiveBackColor As Color
        Public InactiveTextBackColor As Color
        Public InactiveTextColor As Color
        Public SelectBackColor As Color
        Public SelectTextBackColor As Color
        Public SelectTextColor As Color

        Public Property Title() As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return ToolTipText
            End Get
            Set(ByVal value As String)
                ToolTipText = value
            End Set
        End Property

        Public Property Image() As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                Dim owner As TabControl = TryCast(Parent, TabControl)
                If owner IsNot Nothing Then owner.ShowImage(Me)
            End Set
        End Property

        ''' <summary>True when this is its TabControl's selected page; setting it selects the page.</summary>
        Public Property Selected() As Boolean
            Get
                Dim owner As TabControl = TryCast(Parent, TabControl)
                Return owner IsNot Nothing AndAlso owner.SelectedTab Is Me
            End Get
            Set(ByVal value As Boolean)
                Dim owner As TabControl = TryCast(Parent, TabControl)
                If value AndAlso owner IsNot Nothing Then owner.SelectedTab = Me
            End Set
        End Property

    End Class

End Namespace
