Imports System.IO
Imports System.Management
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports Xunit

''' <summary>
''' The designer's settings, themes, application options and utilities. Files are written to temp folders; the repo's Designer.config and
''' Kilimanjaro Defaults.xml are put back as they were after each test.
''' </summary>
Public Class CoreTests
    Implements IDisposable

    Private ReadOnly _tmp As String = Path.Combine(Path.GetTempPath(), "gvcore-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Each kept path maps to its original bytes, or to Nothing when the file did not exist, so
    ''' Dispose can delete it again.
    ''' </summary>
    Private ReadOnly _saved As New Dictionary(Of String, Byte())
    Private ReadOnly _config As String = SharedUtils.GetDesignerPath("", "Designer.config")

    Public Sub New()
        Directory.CreateDirectory(_tmp)
        ' Both files must be saved before ClearSettings deletes Designer.config and before a test
        ' rewrites the theme defaults.
        Keep(_config)
        Keep(SharedUtils.GetDesignThemesPath("Kilimanjaro", "Defaults.xml"))
        ClearSettings()
        ' Drops any cached application settings so each test starts from its own AppDirectory.
        AppInfoSettings.Reset()
    End Sub

    ' While Designer.config is missing, DesignerSettings keeps the editor of the last file it read,
    ' so an empty file is read before it is deleted.
    Private Sub ClearSettings()
        File.WriteAllText(_config, "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings></appSettings></configuration>")
        DesignerSettings.ReInitialize(Nothing)
        ' Each test then starts with no Designer.config, so DesignerSettings gives its defaults.
        File.Delete(_config)
    End Sub

    Private Sub Keep(ByVal p As String)
        _saved(p) = If(File.Exists(p), File.ReadAllBytes(p), Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kv As KeyValuePair(Of String, Byte()) In _saved
            ' Files that did not exist before the test are deleted; the rest are written back byte
            ' for byte.
            If kv.Value Is Nothing Then File.Delete(kv.Key) Else File.WriteAllBytes(kv.Key, kv.Value)
        Next
        ' Reloads the settings so they match the restored file. When no file existed, the
        ' write-then-delete sequence is repeated so no setting from the test stays loaded.
        If _saved(_config) Is Nothing Then ClearSettings() Else DesignerSettings.ReInitialize(Nothing)
        ' ThemeDefaults_ReadAndWrite rewrites Kilimanjaro's Defaults.xml, so the theme settings
        ' are read again from the restored file.
        ThemeSettings.ReInitialize("Kilimanjaro")
        Directory.Delete(_tmp, True)
    End Sub

    Private Function NewDir(ByVal name As String) As String
        Return Directory.CreateDirectory(Path.Combine(_tmp, name)).FullName
    End Function

    ' A missing Designer.config gives defaults; setters save at once (creating the file) and
    ' a fresh instance reads them back; the recent-applications list.
    <Fact>
    Public Sub Preferences_SaveReload_AndRecentApplications()
        Dim ds As DesignerSettings = DesignerSettings.Current
        Assert.Equal(CodeLanguage.CSharp, ds.CodeLanguage)
        Assert.Equal(DesignerSettings.WhichFrameworkVersion.v2_0, ds.FrameworkVersion)
        ' With no config file, no setting counts as set.
        Assert.False(ds.HasSetting(DesignerSettings.ConfigurationKey.CodeLanguage))

        ds.CodeLanguage = CodeLanguage.VB
        Dim a As String = NewDir("AppA"), b As String = NewDir("AppB")
        ds.LastOpenApplication = a
        ' Opening b after a makes b the most recent. On reload the list reads b, then a, then ""
        ' for the third slot.
        ds.LastOpenApplication = b
        ds.PageFooter = False
        ds.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.Oracle
        ds.BlankPage = True
        ds.DefaultDeploymentFolder = a
        DesignerSettings.ReInitialize(Nothing)

        ' Current is fetched again after ReInitialize so the values come from the file just
        ' written.
        ds = DesignerSettings.Current
        Assert.Equal(CodeLanguage.VB, ds.CodeLanguage)
        Assert.True(ds.HasSetting(DesignerSettings.ConfigurationKey.CodeLanguage))
        Assert.Equal(b, ds.RecentApplication1)
        Assert.Equal(a, ds.RecentApplication2)
        Assert.Equal("", ds.RecentApplication3)
        Assert.False(ds.PageFooter)
        Assert.Equal(DesignerSettings.WhichDatabaseTypeValue.Oracle, ds.DatabaseType)
        Assert.True(ds.BlankPage)
        Assert.Equal(a, ds.DefaultDeploymentFolder)
    End Sub

    ' EditRecordRow* reload from their own keys, not the ShowRecordRow* ones; the two PanelHeading setters keep False.
    <Fact>
    Public Sub Preferences_EditRecordRowAndPanelHeadings_KeepTheirValues()
        Dim ds As DesignerSettings = DesignerSettings.Current
        ds.EditRecordRowEdit = False
        ds.ShowTablePanelHeading = False
        ds.EditTablePanelHeading = False
        Assert.False(ds.ShowTablePanelHeading)
        Assert.False(ds.EditTablePanelHeading)
        DesignerSettings.ReInitialize(Nothing)
        ' EditRecordRowEdit must reload as False from its own key.
        Assert.False(DesignerSettings.Current.EditRecordRowEdit)
    End Sub

    ' Themes of the shipped Design Themes folder, editions from HashData, thumbnails.
    <Fact>
    Public Sub Themes_AreListedWithEditionAndThumbnail()
        Assert.Contains("Kilimanjaro", SharedUtils.GetAvailableThemeNames())
        Assert.Equal("Kilimanjaro", SharedUtils.GetDefaultThemeName())
        Assert.True(SharedUtils.AreAllThemesLoaded())
        Dim saved As Hashtable = SharedUtils.HashData
        Try
            ' HashData is shared process-wide, so the Finally block restores it. The theme name is
            ' the upper-case key.
            SharedUtils.HashData = New Hashtable From {{"KILIMANJARO", New Boolean() {True, True, False}}}
            Dim k As ThemeProperties = Array.Find(SharedUtils.GetAvailableThemes(""), Function(t) t.ThemeName = "Kilimanjaro")
            ' And evaluates both properties, so both are read.
            Assert.True(k.Checked And k.ShouldEnable)
            Assert.Equal("Professional", k.Edition)
        Finally
            SharedUtils.HashData = saved
        End Try
        Assert.Equal(SharedUtils.GetDesignThemesPath("Kilimanjaro", Path.Combine("Thumbnails", "PageStyle.gif")), SharedUtils.GetThemeThumbnailPath("Kilimanjaro"))
        ' A theme with no thumbnail falls back to the no-image thumbnail.
        Assert.Equal(SharedUtils.GetNoImageThumbnailPath(), SharedUtils.GetThemeThumbnailPath("NoSuchTheme"))
        Assert.True(File.Exists(SharedUtils.GetNoImageSmallThumbnailPath()))
    End Sub

    ' A theme's Defaults.xml is read and written.
    <Fact>
    Public Sub ThemeDefaults_ReadAndWrite()
        Dim ts As ThemeSettings = ThemeSettings.Current
        Assert.Equal("Pages\Page with Header and Menu.html", ts.Page("Kilimanjaro"))
        Assert.Equal("Horizontal", ThemeSettings.GetThemeValue("MenuStyle", "Kilimanjaro"))
        ' This setter writes Defaults.xml; Dispose restores the original file.
        ts.MenuStyle("Kilimanjaro") = "Menu Panels\Vertical Menu.html"
        ThemeSettings.ReInitialize("Kilimanjaro")
        Assert.Equal("Menu Panels\Vertical Menu.html", ts.Menu("Kilimanjaro"))
        ' The orientation follows the menu file just chosen.
        Assert.Equal("Vertical", ts.MenuOrientation)
        Assert.Null(ThemeSettings.GetThemeValue("NoSuchKey", "Kilimanjaro"))
        Dim defaults As String = SharedUtils.GetDesignThemesPath("Kilimanjaro", "Defaults.xml")
        ' Removes the EditTable entry from Defaults.xml, so EditTable must fall back to its
        ' built-in value.
        File.WriteAllLines(defaults, File.ReadAllLines(defaults).Where(Function(l) Not l.Contains("""EditTable""")))
        ThemeSettings.ReInitialize("Kilimanjaro")
        Assert.Equal("Table Panels\Table Panel.html", ts.EditTable("Kilimanjaro"))
    End Sub

    ' AppInfo.xml of an application folder: create, typed values, set, copy, remove, save, reload.
    <Fact>
    Public Sub AppOptions_CreateSetCopyRemoveSave()
        Dim app As String = NewDir("App")
        ' GetApplicationSettings with no argument reads AppInfo.xml from this AppDirectory.
        SessionState.Item("AppDirectory") = app
        Dim ais As AppInfoSettings = AppInfoSettings.GetApplicationSettings()
        Assert.Equal(SharedUtils.GetVersion(), ais.GetVersionAsVersion())
        Assert.Equal(CodeLanguage.CSharp, ais.GetCodeLanguageFromString())
        Assert.Equal("C#", ais.GetOptionGroup("/").Item("CodeLanguage").Value)
        Assert.Equal(10, ais.GetOptionInteger("PageSize", "New Page Options/ShowTablePanel"))

        Assert.True(ais.SetOptionValue("CodeLanguage", "VB"))
        Assert.True(ais.SetOptionValue("PageSize", 25, "NewPageOptions/ShowTablePanel"))
        ' An unknown option group returns False instead of creating it.
        Assert.False(ais.SetOptionValue("PageSize", 5, "NewPageOptions/NoSuchGroup"))
        ' The test expects Nothing from a successful copy. GetPageOptionValue then reads the
        ' copied PageSize as the string "25".
        Assert.Null(ais.CopyOptionsToNewPath("NewPageOptions/ShowTablePanel", "NewPageOptions/EditTablePanel"))
        Assert.Equal("25", ais.GetPageOptionValue("PageSize", "EditTablePanel"))
        ais.RemoveOptionGroup("NewPageOptions/PageOptions")
        Assert.Null(ais.GetOptionGroup("NewPageOptions/PageOptions"))
        ais.SaveAppSettings()

        ' Reset discards the cached settings so the next call reads the saved AppInfo.xml from
        ' disk.
        AppInfoSettings.Reset()
        ais = AppInfoSettings.GetApplicationSettings(app)
        Assert.Equal(Path.Combine(app, "AppInfo.xml"), ais.PropertyTablePath)
        Assert.Equal(CodeLanguage.VB, ais.GetCodeLanguageFromString())
        Assert.Equal(25, ais.GetOptionInteger("PageSize", "NewPageOptions/EditTablePanel"))
        Assert.True(ais.GetOptionBoolean("PageHeader", "NewPageOptions/PageOptions", False))
        Assert.Equal(SharedUtils.GetVersion(), ais.GetVersionAsVersion())
    End Sub

    ' A "Design Theme Default" option whose theme has no such key keeps its own value, not Nothing.
    <Fact>
    Public Sub AppOptions_DesignThemeDefault_UsesThemeValueOnlyWhenThemeHasOne()
        Dim ais As AppInfoSettings = AppInfoSettings.CreateApplicationSettings()
        ais.SetOptionValue("Page", "Design Theme Default")
        ais.SetOptionValue("HeaderStyle", "Design Theme Default")
        ' "Design Theme Default" resolves to the theme's own Page value. HeaderStyle has no theme
        ' value, so it keeps the literal text.
        Assert.Equal("Pages\Page with Header and Menu.html", ais.GetOptionValue("Page"))
        Assert.Equal("Design Theme Default", ais.GetOptionValue("HeaderStyle"))
    End Sub

    ' Paths, and cached files that see new content after a write or a change on disk.
    <Fact>
    Public Sub PathsAndCachedFiles()
        Dim root As String = SharedUtils.GetCodePath()
        Assert.True(Directory.Exists(Path.Combine(root, "Design Themes")))
        ' Leading and trailing backslashes in the folder argument do not double the separators.
        Assert.Equal(Path.Combine(root, "Designer", "XML", "a.xsd"), SharedUtils.GetDesignerPath("\XML\", "a.xsd"))
        Assert.Equal(Path.Combine(root, "Designer", "DesignerUI", "Images", "Tool", "x.gif"), SharedUtils.GetDesignerImages("Tool", "x.gif"))
        SessionState.Item("AppDirectory") = _tmp
        Assert.Equal(Path.Combine(_tmp, "Bin", "a.dll"), SharedUtils.GetApplicationPath("\Bin", "a.dll"))
        Assert.Equal(Path.Combine(_tmp, "App_Themes", "Kilimanjaro"), SharedUtils.GetApplicationCurrentStyleDirectory("Kilimanjaro"))

        Dim f As String = Path.Combine(_tmp, "sub", "a.xml")
        SharedUtils.WriteTextFile(f, "<a>1</a>")
        ' WriteTextFile creates the sub folder, and the cache returns the new content after each
        ' write.
        Assert.Equal("<a>1</a>", CacheUtilsCommon.GetFile(f))
        SharedUtils.WriteTextFile(f, "<a>2</a>")
        Assert.Equal("<a>2</a>", CacheUtilsCommon.GetFile(f))
        SharedUtils.WriteTextFile(Path.Combine(_tmp, "new.txt"), "n", False, False)
        Assert.Equal("n", File.ReadAllText(Path.Combine(_tmp, "new.txt")))
        File.WriteAllText(f, "<a>3</a>")
        ' The cached item's FileDependency compares last write times, so the time is pushed a
        ' minute ahead to make sure the external write is seen as a change.
        File.SetLastWriteTimeUtc(f, DateTime.UtcNow.AddMinutes(1))
        Assert.Equal("<a>3</a>", CacheUtilsCommon.GetFile(f))

        Dim doc As New XmlDocument
        doc.LoadXml("<b/>")
        SharedUtils.WriteXmlFile(Path.Combine(_tmp, "x", "b.xml"), doc, New UTF8Encoding(False))
        ' UTF8Encoding(False) writes no byte-order mark, and the output has no XML declaration.
        Assert.Equal("<b />", File.ReadAllText(Path.Combine(_tmp, "x", "b.xml")))
    End Sub

    ' Product facts.
    <Fact>
    Public Sub ProductFacts()
        Dim v As Version = GetType(SharedUtils).Assembly.GetName().Version
        Assert.Equal("GalvaVikDesigner", SharedUtils.GetAssemblyName())
        Assert.Equal(v.Major & "." & v.Minor & "." & v.Build, SharedUtils.GetVersionMajorMinorBuild())
        ' These expect a machine without those IDE versions installed and with Ctrl not held.
        Assert.False(SharedUtils.IsVS2008Installed())
        Assert.Null(SharedUtils.GetVS2005Directory())
        Assert.False(SharedUtils.IsCtrlKeyDown())

        Dim outer As New Panel, inner As New Panel, btn As New Button
        inner.Controls.Add(btn)
        outer.Controls.Add(inner)
        Assert.True(SharedUtils.IsParentAndChild(outer, btn))
        ' The check finds a child two levels down, but not in the reverse direction.
        Assert.False(SharedUtils.IsParentAndChild(btn, outer))
    End Sub

    ' The right-to-left check finds the style sheet on a "/" file system too.
    <Fact>
    Public Sub RightToLeft_ReadsTheStyleSheetOfTheAppVersion()
        Dim app As String = NewDir("Rtl")
        AppInfoSettings.CreateApplicationSettings()
        SharedUtils.WriteTextFile(Path.Combine(app, "App_Themes", "Kilimanjaro", "BaseStyles.css"), "body { direction: rtl; }")
        SharedUtils.WriteTextFile(Path.Combine(app, "Styles", "BaseStyles.css"), "body { direction: ltr; }")
        ' With no version given, the check reads App_Themes\Kilimanjaro\BaseStyles.css (rtl). For
        ' version 6.0 it reads Styles\BaseStyles.css (ltr).
        Assert.True(SharedUtils.IsAppThemeRightToLeft(app))
        Assert.False(SharedUtils.IsAppThemeRightToLeft(app, New Version(6, 0)))
    End Sub

    ' Application-wide named values (no web context: memory).
    <Fact>
    Public Sub ApplicationState_KeepsNamedValues()
        Assert.NotNull(ApplicationState.Instance)
        ApplicationState.Item("gv-core") = 1
        ApplicationState.Item("gv-core") = 2
        ' Setting the key twice replaces the value. Count - 1 indexes the last entry, which is
        ' this key.
        Assert.Equal(2, ApplicationState.Item("gv-core"))
        Assert.Equal(2, ApplicationState.Item(ApplicationState.Instance.Count - 1))
        ApplicationState.Remove("gv-core")
        Assert.Null(ApplicationState.Item("gv-core"))
    End Sub
End Class
