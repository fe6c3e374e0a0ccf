' Reads and writes the template file paths a design theme uses for pages, record panels, table
' panels and menus, kept as appSettings entries in that theme's Defaults.xml through an
' AppSettingsEditor. One shared instance, Current, caches the values of whichever theme was loaded
' last, and the editor and file path are shared as well. Each theme-indexed property first reloads
' everything when its theme argument differs from the loaded theme, then returns the cached value
' or a built-in default, while each setter saves straight to the file.
Imports System
Imports System.IO
Public Class ThemeSettings

#Region "Configuration Keys"

    ''' <summary>
    ''' Member names double as the appSettings keys through ToString, e.g.
    ''' ConfigurationKey.EditTable reads and writes the key "EditTable", so renaming a member
    ''' changes the stored key.
    ''' </summary>
    <Serializable()> _
    Public Enum ConfigurationKey
        Page
        PageNoMenu
        AddRecord
        EditRecord
        ShowRecord
        EditTable
        ShowTable
        Menu
    End Enum
#End Region

#Region "Shared Members"

    ''' <summary>
    ''' Opened on the loaded theme's Defaults.xml by ReInitialize and replaced on every theme
    ''' switch; all reads and writes go through it.
    ''' </summary>
    Private Shared _appSettingsEditor As AppSettingsEditor
    Private Shared _filePath As String
    ''' <summary>
    ''' The field initializer runs before the shared constructor body, so ReInitialize can already
    ''' fill this instance.
    ''' </summary>
    Private Shared _Current As New ThemeSettings
    ''' <summary>
    ''' Name of the theme whose values are cached; each property compares its theme argument against
    ''' it to decide whether to reload.
    ''' </summary>
    Private Shared _CurrentTheme As String

#End Region

#Region "Public Members"

    ''' <summary>
    ''' One cached value per ConfigurationKey; Nothing when the key is absent from the file, in
    ''' which case the getter caches a default without writing it back.
    ''' </summary>
    Private _Page As String
    Private _PageNoMenu As String
    Private _AddRecord As String
    Private _EditRecord As String
    Private _ShowRecord As String
    Private _EditTable As String
    Private _ShowTable As String
    Private _Menu As String
#End Region

#Region "Persistence Properties"

    ' Pick up the theme from the settings file, and
    ' initialize it
    Shared Sub New()
        Dim _theme = AppInfoSettings.Current.GetOptionValue("Theme", Nothing)
        ' A missing or blank "Theme" option falls back to the designer's theme.
        If _theme Is Nothing OrElse CStr(_theme).Trim = "" Then
            _theme = DesignerSettings.Current.Theme
        End If
        ' If the chosen theme has no Defaults.xml this throws, the type fails to initialize, and
        ' every later use of ThemeSettings raises TypeInitializationException.
        ReInitialize(CStr(_theme))
    End Sub

    Public Shared ReadOnly Property Current() As ThemeSettings
        Get
            Return _Current
        End Get
    End Property


    ''' <summary>
    ''' Default property, so Current(theme) returns this value. The setter reloads before assigning
    ''' so that a later reload does not overwrite the new value and so that it is saved to the named
    ''' theme's file.
    ''' </summary>
    Default Public Property Page(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_Page) Then
                _Page = "Pages\Page with Header and Menu.html"
            End If

            Return _Page
        End Get
        Set(ByVal value As String)
            ReInitializeIfNeeded(theme)
            _Page = value
            UpdateSetting(ConfigurationKey.Page, value)
        End Set
    End Property

    Public Property PageNoMenu(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_PageNoMenu) Then
                _PageNoMenu = "Pages\Page with Header.html"
            End If
            Return _PageNoMenu
        End Get
        Set(ByVal value As String)
            ReInitializeIfNeeded(theme)
            _PageNoMenu = value
            UpdateSetting(ConfigurationKey.PageNoMenu, value)
        End Set
    End Property


    Public Property AddRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_AddRecord) Then
                _AddRecord = "Record Panels\Record Panel.html"
            End If
            Return _AddRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _AddRecord = Value
            UpdateSetting(ConfigurationKey.AddRecord, Value)
        End Set
    End Property


    Public Property EditRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_EditRecord) Then
                _EditRecord = "Record Panels\Record Panel.html"
            End If
            Return _EditRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _EditRecord = Value
            UpdateSetting(ConfigurationKey.EditRecord, Value)
        End Set
    End Property
    Public Property ShowRecord(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_ShowRecord) Then
                _ShowRecord = "Record Panels\Record Panel.html"
            End If
            Return _ShowRecord
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _ShowRecord = Value
            UpdateSetting(ConfigurationKey.ShowRecord, Value)
        End Set
    End Property


    Public Property EditTable(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_EditTable) Then
                _EditTable = "Table Panels\Table Panel.html"
            End If
            Return _EditTable
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _EditTable = Value
            UpdateSetting(ConfigurationKey.EditTable, Value)
        End Set
    End Property


    Public Property ShowTable(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_ShowTable) Then
                _ShowTable = "Table Panels\Table Panel.html"
            End If
            Return _ShowTable
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _ShowTable = Value
            UpdateSetting(ConfigurationKey.ShowTable, Value)
        End Set
    End Property


    Public Property Menu(ByVal theme As String) As String
        Get
            ReInitializeIfNeeded(theme)
            If IsNothing(_Menu) Then
                _Menu = "Menu Panels\Horizontal Menu.html"
            End If
            Return _Menu
        End Get
        Set(ByVal Value As String)
            ReInitializeIfNeeded(theme)
            _Menu = Value
            UpdateSetting(ConfigurationKey.Menu, Value)
        End Set
    End Property


    ''' <summary>
    ''' Alias for Menu that returns the template path with the same reload and save behaviour,
    ''' whereas GetThemeValue("MenuStyle") returns an orientation word.
    ''' </summary>
    Public Property MenuStyle(ByVal theme As String) As String
        Get
            Return Menu(theme)
        End Get
        Set(ByVal value As String)
            Menu(theme) = value
        End Set
    End Property


    ''' <summary>
    ''' Reads the cached _Menu without reloading, so it reflects the theme loaded last. "Horizontal"
    ''' is tested first and is also the fallback: "Menu Panels\Vertical Menu.html" gives "Vertical",
    ''' while Nothing or a name containing neither word gives "Horizontal".
    ''' </summary>
    Public ReadOnly Property MenuOrientation() As String
        Get
            If Not IsNothing(_Menu) AndAlso _Menu.Contains("Horizontal") Then
                Return "Horizontal"
            ElseIf Not IsNothing(_Menu) AndAlso _Menu.Contains("Vertical") Then
                Return "Vertical"
            Else
                Return "Horizontal"
            End If
        End Get
    End Property

#End Region

#Region "Shared Methods for getting and updating values"
    Public Shared Sub ReInitialize(ByVal theme As String)
        ' K2 is served from the Everest files. _CurrentTheme then stores "Everest", so a later
        ' request for "K2" does not match and reloads again.
        If theme = "K2" Then
            theme = "Everest"
        End If

        _filePath = SharedUtils.GetDesignThemesPath(theme, "Defaults.xml")

        ' Checked before any shared state changes, so if it fails the previously loaded theme
        ' stays in place.
        If Not File.Exists(_filePath) Then
            Throw New ArgumentException("The file [" + _filePath + "] does not exist.")
        End If

        _appSettingsEditor = Nothing
        _appSettingsEditor = New AppSettingsEditor(_filePath)

        ' Every cached field is overwritten, and _CurrentTheme is set only after all of them have
        ' been read.
        Current._Page = GetSetting(ConfigurationKey.Page)
        Current._PageNoMenu = GetSetting(ConfigurationKey.PageNoMenu)
        Current._AddRecord = GetSetting(ConfigurationKey.AddRecord)
        Current._EditRecord = GetSetting(ConfigurationKey.EditRecord)
        Current._ShowRecord = GetSetting(ConfigurationKey.ShowRecord)
        Current._EditTable = GetSetting(ConfigurationKey.EditTable)
        Current._ShowTable = GetSetting(ConfigurationKey.ShowTable)
        Current._Menu = GetSetting(ConfigurationKey.Menu)

        _CurrentTheme = theme
    End Sub


    ''' <summary>
    ''' Any key name is accepted here, not only ConfigurationKey names; a key absent from the file
    ''' gives Nothing.
    ''' </summary>
    Public Shared Function GetThemeValue(ByVal optionName As String, ByVal theme As String) As String
        Current.ReInitializeIfNeeded(theme)
        Dim setting As String = Nothing

        Select Case optionName
            ' "MenuStyle" is not a stored key. It is derived as an orientation from the file's
            ' "Menu" entry, so a missing entry gives "Horizontal" even though the Menu property
            ' would return its default path.
            Case "MenuStyle"
                setting = GetSetting("Menu")
                If (IsNothing(setting)) Then
                    Return "Horizontal"
                ElseIf setting.Contains("Horizontal") Then
                    Return "Horizontal"
                ElseIf setting.Contains("Vertical") Then
                    Return "Vertical"
                Else
                    Return "Horizontal"
                End If
            Case Else
                Return GetSetting(optionName)
        End Select

    End Function

    Private Shared Function GetSetting(ByVal key As ConfigurationKey) As String
        Return GetSetting(key.ToString())
    End Function

    Private Shared Function GetSetting(ByVal key As String) As String
        Dim _appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(_appSettingsItem) Then
            Return _appSettingsItem.Value
        End If

        Return Nothing
    End Function

    Private Shared Function GetBooleanSetting(ByVal key As ConfigurationKey, _
        ByVal defaultVal As Boolean) As Boolean

        Return GetBooleanSetting(key.ToString(), defaultVal)
    End Function

    Private Shared Function GetBooleanSetting(ByVal key As String, _
        ByVal defaultVal As Boolean) As Boolean

        ' Both a missing key and text that Boolean.Parse rejects (anything other than True or
        ' False, ignoring case) return defaultVal, so a value of "yes" gives the default.
        Dim _appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(_appSettingsItem) Then
            Try
                Return Boolean.Parse(_appSettingsItem.Value)
            Catch
                ' Parse Exception
            End Try
        End If

        Return defaultVal
    End Function

    Private Shared Function GetDateTimeSetting(ByVal key As String, _
                                              ByVal defaultVal As DateTime) As DateTime
        Dim _appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key)

        If Not IsNothing(_appSettingsItem) Then
            Try
                ' Expects the "u" universal sortable pattern in invariant culture, the same form
                ' the DateTime overload of UpdateSetting writes; any other text returns
                ' defaultVal.
                Return DateTime.ParseExact(_appSettingsItem.Value, "u", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None)
            Catch
                ' Parse Exception
            End Try
        End If

        Return defaultVal
    End Function

    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As String)

        ' ReInitialize already requires this file, so this branch runs only if the file disappears
        ' after loading. It writes a minimal configuration with an empty appSettings section for
        ' the editor to fill.
        If Not File.Exists(_filePath) Then
            Try
                SharedUtils.WriteTextFile(_filePath, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings></appSettings></configuration>", False, True)
            Catch e As Exception
                Throw New Exception("Unable to update application setting.  Could not create file: " + _filePath, e)
            End Try
        End If

        If File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If

        ' Removing the existing entry before adding means that setting a key replaces its entry
        ' instead of adding a second one.
        Dim _appSettingsItem As AppSettingsItem = _appSettingsEditor.Item(key.ToString())
        If Not IsNothing(_appSettingsItem) Then
            _appSettingsEditor.Remove(_appSettingsItem)
        End If
        _appSettingsEditor.Add(key.ToString(), value)

        ' The setter has already changed the cached field before this point, so a failed save
        ' leaves the cache and the file holding different values; the wrapped error names the
        ' file.
        Try
            ' Make sure that the file is writeable
            _appSettingsEditor.Save()
        Catch e As Exception
            Throw New Exception("Unable to update application setting. Ensure that the following file is writeable " + _filePath, e)
        End Try

    End Sub

    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As DateTime)
        UpdateSetting(key, value.ToString("u", System.Globalization.CultureInfo.InvariantCulture))
    End Sub

    Private Shared Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As Boolean)
        ' Boolean.ToString writes "True" or "False", which GetBooleanSetting parses back.
        UpdateSetting(key, value.ToString())
    End Sub

    ' ReInitializes the current theme's setting if the user has changed the theme
    Private Sub ReInitializeIfNeeded(ByVal theme As String)
        ' String.Equals is ordinal and case-sensitive, so "everest" triggers a reload even when
        ' "Everest" is loaded. A Nothing theme throws here.
        If Not theme.Equals(_CurrentTheme) Then
            ReInitialize(theme)
        End If
    End Sub
#End Region


End Class
