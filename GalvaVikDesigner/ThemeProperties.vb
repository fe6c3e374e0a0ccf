''' <summary>
''' Carries one theme's display state: a checked flag and a name that can change later, plus an
''' enable flag and an edition that are fixed when the object is built and exposed read-only.
''' </summary>
Public Class ThemeProperties
    Private _Checked As Boolean
    Private _ThemeName As String
    Private _Enable As Boolean
    Private _Edition As String

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            _Checked = Value
        End Set
    End Property


    Public Property ThemeName() As String
        Get
            Return _ThemeName
        End Get
        Set(ByVal Value As String)
            _ThemeName = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed from ThemeName on every read, so it follows any later change to the name.
    ''' </summary>
    Public ReadOnly Property ThemeImageURL() As String
        Get
            Return SharedUtils.GetThemeThumbnailPath(ThemeName)
        End Get
    End Property

    Public Sub New(ByVal checked As Boolean, ByVal themeName As String, ByVal enable As Boolean, ByVal edition As String)
        Me.Checked = checked
        Me.ThemeName = themeName
        ' Enable and edition have no setters, so this constructor is the only place they are set.
        _Enable = enable
        _Edition = edition
    End Sub

    Public ReadOnly Property ShouldEnable() As Boolean
        Get
            Return _Enable
        End Get
    End Property

    Public ReadOnly Property Edition() As String
        Get
            Return _Edition
        End Get
    End Property

End Class
