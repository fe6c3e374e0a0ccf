' Holds application-level settings as one shared instance whose PropertyTable is a tree of named
' PropertySpec entries; a value that is itself a PropertyTable forms a nested group, addressed by
' a slash-delimited path. The CreateApplicationSettings and GetApplicationSettings overloads build
' that table from AppwizardOptions, read from an AppInfo.xml file or from the master settings, and
' install it through Reset and Current, so each call replaces the instance other callers get from
' Current. Reads locate a spec through GetOption and GetOptionGroup, then GetOptionValue turns
' display names, yes/no strings and theme defaults into real values; SetOptionValue applies the
' reverse mapping before storing. SaveToFile merges the table into freshly loaded master options
' and writes them as XML.
Imports System.Math
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Windows.Forms

Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Design
Imports BaseClasses.Utils

''' <summary>View the Application-level information settings.
''' </summary>
Public Class AppInfoSettings

    ''' <summary>
    ''' GetFilePath looks for this name under a "Source" subfolder first, then in the application
    ''' root.
    ''' </summary>
    Private Const FILE_NAME As String = "AppInfo.xml"

    ''' <summary>
    ''' Backs every option lookup; stays Nothing on an instance made by Current alone, in which case
    ''' GetOption and GetOptionGroup return Nothing.
    ''' </summary>
    Private _propertyTable As PropertyTable = Nothing

    ''' <summary>
    ''' The file the table was loaded from, or "" when it came from master settings or passed-in
    ''' options; GetApplicationSettings compares it with the resolved file path to decide whether
    ''' the cached instance can be reused.
    ''' </summary>
    Private _propertyTablePath As String

    Public ReadOnly Property [PropertyTable]() As PropertyTable
        Get
            Return _propertyTable
        End Get
    End Property

    ''' <summary>
    ''' Private so that only the factory methods in this class can swap the table.
    ''' </summary>
    Private Sub PropertyTableSet(ByVal value As PropertyTable)
        _propertyTable = value
    End Sub

    Public ReadOnly Property PropertyTablePath() As String
        Get
            Return _propertyTablePath
        End Get
    End Property

    Public Sub PropertyTablePathSet(ByVal value As String)
        _propertyTablePath = value
    End Sub

    ''' <summary>
    ''' Private, so instances come only from Current and GetClone.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Shared instance returned by Current; Reset, ReplaceWith and the factory methods replace it.
    ''' </summary>
    Private Shared _instance As AppInfoSettings

    ''' <summary>
    ''' Lazily creates an instance with no table, so callers needing data should first go through a
    ''' Create or Get method that loads one.
    ''' </summary>
    Public Shared ReadOnly Property Current() As AppInfoSettings
        Get
            If IsNothing(_instance) Then
                _instance = New AppInfoSettings
            End If

            Return _instance
        End Get

    End Property

    ''' <summary>
    ''' The clone's table comes from a new GetPropertyTable call on master options updated from the
    ''' original, rather than from the original's table reference, and its path is "", so
    ''' GetApplicationSettings reloads from file instead of reusing it. The clone is not installed
    ''' as the shared instance; ReplaceWith does that.
    ''' </summary>
    Public Shared Function GetClone(ByVal original As AppInfoSettings) As AppInfoSettings
        Dim options As AppwizardOptions = AppwizardOptions.GetFromXML
        options.UpdateAppwizardOptions(original.PropertyTable)

        Dim clone As New AppInfoSettings()
        clone.PropertyTableSet(options.GetPropertyTable(Nothing))
        clone.PropertyTablePathSet("")

        Return clone
    End Function


    ''' <summary>
    ''' Installs the given instance as the one Current returns, for example a clone built by
    ''' GetClone and edited.
    ''' </summary>
    Public Shared Sub ReplaceWith(ByVal ais As AppInfoSettings)
        _instance = ais
    End Sub

    ''' <summary>
    ''' After this the next Current call creates a new instance with no table.
    ''' </summary>
    Public Shared Sub Reset()
        _instance = Nothing
    End Sub

    ''' <summary>
    ''' Loads settings from the file, or from the master settings when it does not exist, ensures
    ''' Version and OriginalVersion are present, then writes the result back to the path as passed
    ''' in. Throws when the user declines to overwrite a read-only file.
    ''' </summary>
    Public Shared Function CreateApplicationSettings(ByVal filepath As String) As AppInfoSettings

        'returns the appinfo.xml file information in the form of AppwizardOptions
        Dim originalPath As String = filepath

        Dim options As AppwizardOptions

        If System.IO.File.Exists(filepath) Then

            options = AppwizardOptions.GetFromXML(New System.IO.FileInfo(filepath))

        Else

            'Default to just getting the master settings information
            options = AppwizardOptions.GetFromXML()
            ' An empty PropertyTablePath marks the settings as not read from a file, so a later
            ' GetApplicationSettings for the same root reloads, by which time the save below has
            ' created the file.
            filepath = ""

        End If

        ' Resetting first makes Current build a new object, so instances other code already holds
        ' keep their old table.
        Reset()

        Dim settings As AppInfoSettings = Current
        settings.PropertyTableSet(options.GetPropertyTable(Nothing))
        settings.PropertyTablePathSet(filepath)

        settings.GetOptionValue("Version", Nothing)
        ' Both keys are stamped with the running version only when Version is missing, so an
        ' existing file keeps its OriginalVersion.
        If IsNothing(settings.GetOptionValue("Version", Nothing)) Then
            settings.SetOptionValue("Version", SharedUtils.GetVersion(), Nothing)
            settings.SetOptionValue("OriginalVersion", SharedUtils.GetVersion(), Nothing)
        End If
        ' Copies the table back into options so that a Version added above is part of what is saved.
        options.UpdateAppwizardOptions(settings.PropertyTable)


        ' Fix for Bug 21201 
        ' Overwrite the current file regardless if it is read only
        Dim res As DialogResult = DialogResult.Yes
        ' The prompt and the save use originalPath, the path as passed in. filepath may have been
        ' cleared to "" above when no file existed.
        If System.IO.File.Exists(originalPath) AndAlso ((System.IO.File.GetAttributes(originalPath) And System.IO.FileAttributes.ReadOnly) > 0) Then
            Dim message As String = originalPath & "  cannot be updated because the file is write-protected." & vbCrLf & vbCrLf
            message = message & "• If this file is managed by a source code control system, check out this file before opening your application in GalvaVik Designer." & vbCrLf & vbCrLf
            message = message & "• If this file is in use by another program, close the other program before opening " & _
                     "your application in GalvaVik Designer." & vbCrLf & vbCrLf
            message = message & "Do you want to overwrite the file and open application?"
            ' Yes is the default button; answering No leads to the exception below.
            res = MessageBox.Show(message, "Unable to Open Application", MessageBoxButtons.YesNo, _
                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If
        If res = DialogResult.Yes Then
            'we're going to over write the file even if it's readonly!
            If System.IO.File.Exists(originalPath) AndAlso ((System.IO.File.GetAttributes(originalPath) And System.IO.FileAttributes.ReadOnly) > 0) Then
                ' The read-only attribute has to be cleared so SaveToXML can write to the file.
                BaseClasses.Utils.FileUtils.SetFileReadOnly(originalPath, False)
            End If
            AppwizardOptions.SaveToXML(originalPath, options)
        Else
            ' At this point the shared instance already holds the loaded settings, even though the
            ' call fails.
            Throw New Exception(Cdf.Constants.Exceptions.FailedOpeningReadOnlyAppInfo)
        End If

        Return settings
    End Function


    ''' <summary>
    ''' Installs a table from the given options without reading or writing any file; the empty path
    ''' means a later GetApplicationSettings will not reuse it.
    ''' </summary>
    Public Shared Function CreateApplicationSettings(ByVal awOptions As AppwizardOptions) As AppInfoSettings
        Dim filepath As String = ""
        Reset()
        Dim s As AppInfoSettings = Current
        s.PropertyTableSet(awOptions.GetPropertyTable(Nothing))
        s.PropertyTablePathSet(filepath)

        Return s
    End Function

    ''' <summary>
    ''' Uses only the master settings and writes nothing to disk.
    ''' </summary>
    Public Shared Function CreateApplicationSettings() As AppInfoSettings
        Dim filepath As String = ""
        Dim options As AppwizardOptions = AppwizardOptions.GetFromXML()

        Reset()

        Dim s As AppInfoSettings = Current

        s.PropertyTableSet(options.GetPropertyTable(Nothing))
        s.PropertyTablePathSet(filepath)
        Return s
    End Function

    ''' <summary>
    ''' Reuses the shared instance only when it was loaded from the same resolved file; otherwise
    ''' CreateApplicationSettings reloads it, which also rewrites the file and may prompt the user.
    ''' </summary>
    Public Shared Function GetApplicationSettings(ByVal appRootPath As String) As AppInfoSettings

        Dim result As AppInfoSettings = _instance
        Dim filepath As String = GetFilePath(appRootPath)
        ' Plain string equality, so the same file written with different case or separators causes
        ' a reload.
        If Not IsNothing(result) AndAlso result.PropertyTablePath = filepath Then
            Return result
        Else
            Return CreateApplicationSettings(filepath)
        End If
    End Function

    Public Shared Function GetApplicationSettings() As AppInfoSettings
        Dim appRootPath As String = SharedUtils.GetApplicationDirectory()
        Return GetApplicationSettings(appRootPath)
    End Function

    ''' <summary>
    ''' Same as the AppwizardOptions overload of CreateApplicationSettings: always resets and
    ''' installs a table with an empty path.
    ''' </summary>
    Public Shared Function GetApplicationSettings(ByVal master As AppwizardOptions) As AppInfoSettings
        Reset()
        Dim s As AppInfoSettings = Current
        s.PropertyTableSet(master.GetPropertyTable(Nothing))
        s.PropertyTablePathSet("")
        Return s
    End Function

    ''' <summary>
    ''' Returns root\Source\AppInfo.xml when that file exists, otherwise root\AppInfo.xml whether or
    ''' not that one exists.
    ''' </summary>
    Public Shared Function GetFilePath(ByVal appRootPath As String) As String
        Dim filepath As String = Path.Combine(Path.Combine(appRootPath, "Source"), FILE_NAME)
        If Not File.Exists(filepath) Then
            filepath = Path.Combine(appRootPath, FILE_NAME)
        End If

        Return filepath
    End Function

    ''' <summary>
    ''' The file content is built from the master options updated from this table, not from the
    ''' table alone.
    ''' </summary>
    Public Sub SaveToFile(ByVal filePath As String)
        Dim awo As AppwizardOptions = AppwizardOptions.GetFromXML
        awo.UpdateAppwizardOptions(Me.PropertyTable)

        AppwizardOptions.SaveToXML(filePath, awo)
    End Sub

    Public Sub SaveAppSettings(ByVal appRootPath As String)
        'save the data
        Dim filepath As String = GetFilePath(appRootPath)

        'if the file already exists, we need to make sure we can write to it
        Dim res As DialogResult = DialogResult.Yes

        'save the file
        If Not System.IO.File.Exists(filepath) OrElse res = DialogResult.Yes Then
            ' A read-only attribute is cleared first so the write is not refused.
            If System.IO.File.Exists(filepath) AndAlso ((System.IO.File.GetAttributes(filepath) And System.IO.FileAttributes.ReadOnly) > 0) Then
                BaseClasses.Utils.FileUtils.SetFileReadOnly(filepath, False)
            End If
            SaveToFile(filepath)
        End If


    End Sub

    Public Sub SaveAppSettings()
        Dim appRootPath As String = SharedUtils.GetApplicationDirectory()
        SaveAppSettings(appRootPath)
    End Sub

    'does not return GROUP
    Private Function GetOption(ByVal optionName As String, ByVal optionPath As String) As PropertySpec

        ' With no table loaded, every lookup reports the option as missing.
        Dim pt As PropertyTable = Me.PropertyTable
        If IsNothing(pt) Then
            Return Nothing
        End If

        Dim s As PropertySpec = pt(optionName)

        ' An empty or Nothing path means the option is looked up at the top level only.
        If IsNothing(optionPath) OrElse optionPath = "" Then
            Return s
        End If

        ' With a path, only the group the path reaches is searched; an option of the same name at
        ' the top level is not used.
        pt = GetOptionGroup(optionPath)
        If IsNothing(pt) Then
            Return Nothing
        End If

        s = pt(optionName)
        Return s

    End Function

    ''' <summary>
    ''' Walks the table one segment at a time, descending into each named group. Spaces are removed
    ''' and empty segments are skipped, so " NewPageOptions / Grid " and "NewPageOptions//Grid" both
    ''' reach the Grid group, and a path made only of slashes returns the root table. Returns
    ''' Nothing if any segment is missing or is not a group.
    ''' </summary>
    Public Function GetOptionGroup(ByVal optionPath As String) As PropertyTable
        If IsNothing(optionPath) OrElse optionPath = "" Then
            Return Nothing
        End If

        Dim pt As PropertyTable = Me.PropertyTable
        If IsNothing(pt) Then
            Return Nothing
        End If

        Dim opath = optionPath.Replace(" ", "")
        Dim bigpath = opath.Split(New Char() {"/"c})
        Dim ps As PropertySpec
        For Each p As String In bigpath
            If Not IsNothing(p) AndAlso p <> "" Then
                ps = pt(p)

                ' GetType is compared for the exact type, so only a value whose runtime type is
                ' PropertyTable itself counts as a group.
                If IsNothing(ps) OrElse
                    IsNothing(ps.Value) OrElse
                    ps.Value.GetType IsNot GetType(PropertyTable) Then
                    Return Nothing
                Else
                    pt = ps.Value
                End If
            End If
        Next

        Return pt

    End Function

    ''' <summary>
    ''' Walks the path the same way as GetOptionGroup while remembering the parent table, then
    ''' removes the last segment's spec from that parent. Nothing is removed unless every segment
    ''' resolves to a group; for example, "A/B" removes group B from A only when both A and B are
    ''' groups.
    ''' </summary>
    Public Sub RemoveOptionGroup(ByVal optionPath As String)
        'find the property
        If IsNothing(optionPath) Then
            Exit Sub
        End If
        If optionPath = "" Then
            Exit Sub
        End If
        Dim pt As PropertyTable = Me.PropertyTable
        Dim parentpt As PropertyTable = Me.PropertyTable
        If IsNothing(pt) Then
            Exit Sub
        End If
        Dim opath = optionPath.Replace(" ", "")
        Dim bigpath = opath.Split(New Char() {"/"c})
        Dim ps As PropertySpec = Nothing


        For Each p As String In bigpath

            If Not IsNothing(p) AndAlso p <> "" Then
                ' The parent is captured before descending, so after the loop it is the table that
                ' holds the final spec.
                parentpt = pt
                ps = pt(p)
                If IsNothing(ps) Then
                    Exit Sub
                ElseIf IsNothing(ps.Value) Then
                    Exit Sub
                ElseIf ps.Value.GetType IsNot GetType(PropertyTable) Then
                    Exit Sub
                Else
                    pt = ps.Value
                End If
            End If
        Next
        If Not IsNothing(parentpt) AndAlso Not IsNothing(ps) Then
            parentpt.Remove(ps)
        End If

    End Sub

    ''' <summary>
    ''' Recursively copies leaf values from pt into the matching location under newPath: each nested
    ''' group extends newPath by its name, and each leaf is set by name at the current newPath. For
    ''' example, a group Grid holding Rows, copied to "X", sets Rows at "X/Grid". SetOptionValue
    ''' refuses unknown options under a path, so target groups must already contain the names.
    ''' Failures are gathered as "X/Grid/Rows"; Nothing is returned when there are none.
    ''' </summary>
    Private Function SetAllOptions(ByVal pt As PropertyTable, ByVal newPath As String, ByVal thisPath As String) As System.Collections.ArrayList
        If IsNothing(pt) Then Return Nothing

        If IsNothing(newPath) OrElse newPath = "" Then Return Nothing

        Dim errorList As New System.Collections.ArrayList(0)
        For Each ps As PropertySpec In pt.Properties
            If Not IsNothing(ps) Then
                If Not IsNothing(ps.Value) Then
                    If ps.Value.GetType Is GetType(PropertyTable) Then

                        Dim newPathX As String = newPath & "/" & ps.Name
                        Dim thisPathX As String = thisPath
                        If IsNothing(thisPathX) Then
                            thisPathX = ""
                        Else
                            If thisPathX.Length > 0 Then
                                thisPathX = thisPathX & "/"
                            End If
                        End If
                        thisPathX = thisPathX & ps.Name
                        Dim nestedErrors As System.Collections.ArrayList = SetAllOptions(ps.Value, newPathX, thisPathX)
                        If Not IsNothing(nestedErrors) Then
                            errorList.AddRange(nestedErrors)
                        End If
                    Else
                        ' Writes go to the shared instance from Current, not to Me, so copying on
                        ' a different instance still changes the shared settings.
                        If Not AppInfoSettings.Current.SetOptionValue(ps.Name, ps.Value, newPath) Then
                            errorList.Add(newPath & "/" & ps.Name)
                        End If

                    End If
                End If
            End If
        Next
        If errorList.Count = 0 Then
            Return Nothing
        Else
            Return errorList
        End If

    End Function

    Public Sub CopyOptionObject(ByVal oldname As String, ByVal oldpath As String, ByVal newname As String, ByVal newpath As String)
        Dim OPS As PropertySpec = GetOption(oldname, oldpath)
        If IsNothing(OPS) Then
            Exit Sub
        End If

    End Sub
    ''' <summary>copy all the options from the old to the new path
    ''' </summary>
    Public Function CopyOptionsToNewPath(ByVal oldpath As String, ByVal newpath As String) As System.Collections.ArrayList
        ' Nothing is returned for an empty new path or an unresolvable old path, the same as when
        ' every copy succeeds.
        If IsNothing(newpath) OrElse newpath = "" Then Return Nothing

        Dim pt As PropertyTable = GetOptionGroup(oldpath)
        If IsNothing(pt) Then
            Return Nothing
        End If

        Return SetAllOptions(pt, newpath, oldpath)

    End Function

    ''' <summary>
    ''' Depth-first search for every spec named optionName at any depth, in table order. A matching
    ''' spec is collected but not searched further, even if it is a group. When no table is passed,
    ''' the search starts at the root, which must already be loaded. Returns Nothing rather than an
    ''' empty array when nothing matches.
    ''' </summary>
    Friend Function GetAllOptions(ByVal optionName As String, Optional ByVal pth As String = "", Optional ByVal pt As PropertyTable = Nothing) As PropertySpec()
        If IsNothing(pt) Then
            pt = Me.PropertyTable
            pth = ""
        End If
        Dim ReturnList As New System.Collections.ArrayList
        Dim nestedOptions As PropertySpec()
        For Each ps As PropertySpec In pt.Properties
            If ps.Name = optionName Then
                ReturnList.Add(ps)
            Else
                If Not IsNothing(ps.Value) AndAlso ps.Value.GetType Is GetType(PropertyTable) Then
                    nestedOptions = GetAllOptions(optionName, pth & "/" & ps.Name, ps.Value)
                    If Not IsNothing(nestedOptions) AndAlso nestedOptions.Length > 0 Then
                        ReturnList.AddRange(nestedOptions)
                    End If
                End If
            End If
        Next

        If ReturnList.Count > 0 Then
            ' VB array bounds are upper indexes, so Count - 1 gives an array of exactly Count
            ' elements.
            Dim t(ReturnList.Count - 1) As PropertySpec
            Dim count As Integer = 0
            For count = 0 To ReturnList.Count - 1
                t(count) = ReturnList(count)
            Next
            Return t
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-sensitive match on the stored text; a missing or unrecognised value falls back to v1_0.
    ''' </summary>
    Public Function GetFrameworkFromString() As DesignerSettings.WhichFrameworkVersion
        Dim ov As Object = GetOptionValue("FrameworkVersion")
        If Not IsNothing(ov) Then
            Dim s As String = ov.ToString
            If s = "v1_0" Then
                Return DesignerSettings.WhichFrameworkVersion.v1_0
            ElseIf s = "v1_1" Then
                Return DesignerSettings.WhichFrameworkVersion.v1_1
            ElseIf s = "v2_0" Then
                Return DesignerSettings.WhichFrameworkVersion.v2_0
            ElseIf s = "v3_5" Then
                Return DesignerSettings.WhichFrameworkVersion.v3_5
            End If

        End If

        Return DesignerSettings.WhichFrameworkVersion.v1_0
    End Function

    ''' <summary>
    ''' Line breaks are stripped before parsing; a missing or empty value gives Nothing, while text
    ''' that System.Version cannot parse throws.
    ''' </summary>
    Public Function GetVersionAsVersion() As System.Version
        Dim v As System.Version = Nothing
        Dim s As String = CStr(GetOptionValue("Version"))

        If Not IsNothing(s) AndAlso Len(s) > 0 Then
            s = s.Replace(vbCrLf, "")
            v = New System.Version(s)
        End If

        Return v
    End Function

    ''' <summary>
    ''' Only "DEVENV" selects DEVENV; anything else, including a missing value, gives Framework.
    ''' </summary>
    Public Function GetCompilerFromString() As DesignerSettings.WhichCompilerValue
        Dim ov As Object = GetOptionValue("CompilerValue")
        If Not IsNothing(ov) Then
            Dim s As String = ov.ToString
            If s = "DEVENV" Then
                Return DesignerSettings.WhichCompilerValue.DEVENV
            ElseIf s = "Framework" Then
                Return DesignerSettings.WhichCompilerValue.Framework
            End If

        End If

        Return DesignerSettings.WhichCompilerValue.Framework
    End Function

    ''' <summary>
    ''' Only "VB" selects VB; anything else, including a missing value, gives CSharp.
    ''' </summary>
    Public Function GetCodeLanguageFromString() As System.Management.CodeLanguage
        Dim ov As Object = GetOptionValue("CodeLanguage")
        If Not IsNothing(ov) Then
            Dim s As String = ov.ToString
            If s = "VB" Then
                Return CodeLanguage.VB
            ElseIf s = "CSharp" Then
                Return CodeLanguage.CSharp
            End If

        End If

        Return CodeLanguage.CSharp
    End Function

    ''' <summary>Determines whether a specific option exists
    ''' </summary>
    Public Function HasOption(ByVal optionName As String, Optional ByVal optionPath As String = Nothing) As Boolean
        ' True whenever the spec exists, even if its value is Nothing.
        Dim s As PropertySpec = GetOption(optionName, optionPath)
        If IsNothing(s) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>Returns the value for a specific option
    '''<param name="optionName">The Display name which is used in the Options Listview.</param>
    '''<param name="optionPath">This path will be "/" delimited</param>
    '''</summary>
    Public Function GetOptionValue(ByVal optionName As String, Optional ByVal optionPath As String = Nothing) As Object
        ' A missing spec and a spec with no value both yield Nothing.
        Dim ps As PropertySpec = GetOption(optionName, optionPath)
        If IsNothing(ps) OrElse IsNothing(ps.Value) Then
            Return Nothing
        End If
        Dim valu As Object

        valu = ps.Value

        ' A value list on the spec means the stored text is a display name, which is mapped back
        ' to the real value.
        Dim vDes As ValueDescriptor = ps.ValueDescriptor
        If Not IsNothing(vDes) Then
            valu = GetRealFromDisplayValue(valu.ToString, vDes)
        End If

        'use the data type
        Dim t As Type = valu.GetType
        Dim ns As String = ps.TypeName
        ' A spec with no declared type is treated as a string.
        If IsNothing(ns) OrElse ns = "" Then ns = "system.string"

        'get valu here??
        'bool 
        'if string convert that to true

        If optionName = "MenuStyle" Then
            ' A non-empty top-level DefaultMenuStyle overrides any stored MenuStyle; the nested
            ' GetOptionValue call asks for a different name, so it does not reach these branches
            ' again.
            Dim ms As String = GetOptionString("DefaultMenuStyle")
            If ms <> "" Then
                Return ms
            End If
        ElseIf optionName = "MenuType" Then
            Dim ms As String = GetOptionString("DefaultMenuType")
            If ms <> "" Then
                Return ms
            End If
        End If


        ' Conversion applies only when the runtime value is a String and the declared type is
        ' string; the match ignores case, so a stored "YES" comes back as Boolean True.
        If t Is GetType(System.String) Then
            If StringUtils.InvariantLCase(ns) = "system.string" Then
                Dim svalu As String = StringUtils.InvariantLCase(CType(valu, System.String))

                'Actually it needs to go from yes-->true if the string property
                'may be the wrong place to do it, but it works. ITS A CABBAGE!

                If svalu = "yes" Then
                    valu = True

                ElseIf svalu = "no" Then
                    valu = False

                ElseIf svalu = "design theme default" OrElse svalu = "designthemedefault" Then
                    ' For MenuStyle the theme-default text maps to a fixed constant. For other
                    ' options the value is taken from ThemeSettings for the top-level Theme, and
                    ' an empty result leaves the original text in place.
                    If optionName = "MenuStyle" Then
                        Return Cdf.Constants.Menu.ThemeDefaultValue
                    End If
                    Dim s As PropertySpec = GetOption("Theme", "")
                    If Not IsNothing(s) AndAlso Not IsNothing(s.Value) Then
                        Dim sTheme As String = s.Value
                        Dim tvalu As String = ThemeSettings.GetThemeValue(optionName, sTheme)
                        If Not IsNothing(tvalu) AndAlso tvalu <> "" Then
                            valu = tvalu
                        End If
                    End If
                End If
            End If
        End If


        Return valu
    End Function


    Public Function GetPageOptionValue(ByVal optionName As String, ByVal optionPath As String) As Object
        ' Page options live under the NewPageOptions group, so "Grid/Style1" is read from
        ' "NewPageOptions/Grid/Style1".
        Return GetOptionValue(optionName, "NewPageOptions" & "/" & optionPath)
    End Function




    ''' <summary>
    ''' Builds a path relative to NewPageOptions ending in the style name. For a tree NewPageOptions
    ''' &gt; Grid &gt; Style1, GetPagePath returns "/NewPageOptions/Grid", which becomes "Grid" and
    ''' then "Grid/Style1". A style group directly under the root gives "/Style1".
    ''' </summary>
    Public Function GetPanelOptionPath(ByVal stylename As String) As String

        Dim thepath As String = GetPagePath("", Me.PropertyTable, stylename)

        If IsNothing(thepath) Then
            Return ""
        End If

        thepath = thepath.Replace("/NewPageOptions/", "")
        thepath = thepath & "/" & stylename
        Return thepath

    End Function

    ''' <summary>
    ''' Backslashes become slashes and the last segment is replaced by "PageOptions", so
    ''' "Grid\Style1" becomes "Grid/PageOptions". Any exception, such as one from a Nothing
    ''' argument, yields "".
    ''' </summary>
    Public Function GetPageOptionPath(ByVal panelOptionPath As String) As String

        Try
            Dim res As String = ""
            Dim temp() As String = (panelOptionPath.Replace("\", "/")).Split(New Char() {"/"c})
            temp.SetValue("PageOptions", temp.Length - 1)

            For i As Integer = 0 To temp.Length - 1
                If i = 0 Then
                    res = CStr(temp.GetValue(i))
                Else
                    res = res & "/" & CStr(temp.GetValue(i))
                End If
            Next

            Return res
        Catch ex As System.Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns "" both when no group has the name and when the group sits directly under the root.
    ''' </summary>
    Public Function GetPagePath(ByVal stylename As String) As String
        Dim thepath As String = GetPagePath("", Me.PropertyTable, stylename)

        If IsNothing(thepath) Then
            Return ""
        Else
            Return thepath
        End If

    End Function

    ''' <summary>
    ''' Searches only group-valued specs, depth first in table order, and returns the path of the
    ''' parent of the matching group, not the group's own path. Inside a match it keeps searching
    ''' for a deeper group with the same name, and the deeper one wins. The first branch that yields
    ''' a path ends the search.
    ''' </summary>
    Private Function GetPagePath(ByVal currentPath As String, ByVal currPropTable As PropertyTable, ByVal target As String) As String

        If Me.PropertyTable Is Nothing Then Return Nothing


        Dim temp As String = Nothing
        For Each ps As PropertySpec In currPropTable.Properties
            ' Comparing with the root table's type restricts matches to groups; leaf options never
            ' match the target.
            If Not IsNothing(ps.Value) AndAlso ps.Value.GetType Is Me.PropertyTable.GetType Then

                Dim pt As PropertyTable = ps.Value
                If ps.Name = target Then
                    temp = GetPagePath(currentPath & "/" & ps.Name, pt, target)
                    If temp Is Nothing Then
                        ' No deeper match exists, so the parent path is the result; for a match at
                        ' the root this is "", not Nothing.
                        Return currentPath
                    Else
                        Return temp
                    End If

                ElseIf ps.Value.GetType Is Me.PropertyTable.GetType Then

                    temp = GetPagePath(currentPath & "/" & ps.Name, pt, target)
                    If Not temp Is Nothing Then
                        Return temp
                    End If
                End If
            End If
        Next ps

        'if the current property table has no children and is not the target..return nothing
        Return Nothing

    End Function
    Private Function FindOptionPath(ByVal stylename As String, ByVal optGroups() As OptionGroup) As String
        Dim path As String
    End Function

    ''' <summary>Returns the value for a specific option
    '''<param name="optionName">The Display name which is used in the Options Listview.</param>
    '''<param name="optionPath">This path will be "/" delimited</param>
    '''<param name="defaultValue">The raw string value for an options, NOT converted.</param>
    '''</summary>
    Public Function GetOptionString(ByVal optionName As String, Optional ByVal optionPath As String = Nothing, Optional ByVal defaultValue As String = "") As String
        ' CType formats a converted value as text, so an option stored as "Yes" comes back as
        ' "True", not "Yes".
        Dim valu As Object = GetOptionValue(optionName, optionPath)
        If IsNothing(valu) Then
            Return defaultValue
        End If
        Return CType(valu, String)
    End Function

    Public Function GetOptionBoolean(ByVal optionName As String, Optional ByVal optionPath As String = Nothing, Optional ByVal defaultValue As Boolean = True) As Boolean
        Dim valu As Object = GetOptionValue(optionName, optionPath)
        ' A missing or empty value gives the default, which is True unless the caller passes
        ' another.
        If IsNothing(valu) OrElse valu.ToString = "" Then
            Return defaultValue
        End If
        Return CType(valu, Boolean)
    End Function

    Public Function GetOptionInteger(ByVal optionName As String, Optional ByVal optionPath As String = Nothing, Optional ByVal defaultValue As Integer = 0) As Integer
        Dim valu As Object = GetOptionValue(optionName, optionPath)

        If IsNothing(valu) OrElse valu.ToString = "" Then
            Return defaultValue
        End If
        ' Val reads the leading numeric part, so "12px" gives 12 and "abc" gives 0; "12.5" becomes
        ' 12 because the conversion to Integer rounds half to even.
        Return Val(valu)

    End Function


    Public Function GetOptionDate(ByVal optionName As String, Optional ByVal optionPath As String = Nothing, Optional ByVal defaultValue As Date = #12:00:00 AM#) As Date
        Dim valu As Object = GetOptionValue(optionName, optionPath)
        Dim result As Date
        Dim isDateTime As Boolean
        Dim dateValueLong As Long = 0


        isDateTime = False
        ' A numeric value is read as a DateTime in binary form; CLng overflow on very large
        ' numbers is caught and the value is then treated as text.
        If Not valu Is Nothing AndAlso IsNumeric(valu) Then
            Try
                dateValueLong = CLng(valu)
                isDateTime = True
            Catch ex As Exception
                isDateTime = False
            End Try
        End If
        ' A missing value, empty text or a binary value of 0 gives the default.
        If IsNothing(valu) OrElse ((Not (isDateTime) AndAlso CStr(valu) = "") OrElse (isDateTime AndAlso dateValueLong = 0)) Then
            If IsNothing(defaultValue) Then
                defaultValue = Date.Now
            End If
            Return defaultValue
        End If

        Try
            If Not isDateTime Then
                result = CType(CStr(valu), Date)
            Else
                result = System.DateTime.FromBinary(dateValueLong)
            End If
        Catch ex As Exception
            result = defaultValue
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Looks up a value list item by its display name and returns the item's real value;
    ''' case-sensitive, and text with no match is returned unchanged.
    ''' </summary>
    Friend Shared Function GetRealFromDisplayValue(ByVal valu As String, ByVal vDes As ValueDescriptor) As String
        Dim v As ValueList

        If IsNothing(vDes) Then
            Return valu
        End If

        If TypeOf (vDes.Item) Is ValueList Then
            v = vDes.Item
            For Each oi As OptnListItem In v.optionitem
                If valu = oi.displayname Then
                    Return oi.value
                End If
            Next
        End If

        Return valu

    End Function


    ''' <summary>
    ''' The reverse of GetRealFromDisplayValue: looks up an item by real value and returns its
    ''' display name, or the input when nothing matches.
    ''' </summary>
    Friend Shared Function GetDisplayFromRealValue(ByVal valu As String, ByVal vDes As ValueDescriptor) As String
        Dim v As ValueList

        If IsNothing(vDes) Then
            Return valu
        End If

        If TypeOf (vDes.Item) Is ValueList Then
            v = vDes.Item
            For Each oi As OptnListItem In v.optionitem
                If valu = oi.value Then
                    Return oi.displayname
                End If
            Next
        End If

        Return valu

    End Function

    ''' <summary>
    ''' An unknown option is created only at the top level, as a hidden string spec with order -1;
    ''' under a path it returns False instead. optionValue must not be Nothing, since its type is
    ''' read below. For example, setting True on a string-typed spec stores "Yes", which
    ''' GetOptionValue reads back as Boolean True.
    ''' </summary>
    Public Function SetOptionValue(ByVal optionName As String, ByVal optionValue As Object, Optional ByVal optionPath As String = Nothing) As Boolean
        'returns true if the option goes in, may return false if the option does not exist.

        'handle the default condition, don't throw an exception

        Dim ps As PropertySpec = GetOption(optionName, optionPath)
        If IsNothing(ps) Then
            If Not IsNothing(optionPath) AndAlso optionPath <> "" Then
                Return False
            End If

            ps = New PropertySpec(optionName, "System.String")
            ps.Browsable = False
            ps.PropertyOrder = -1
            Dim pt As PropertyTable = Me.PropertyTable
            pt.Add(ps)
        End If

        Dim t As Type = optionValue.GetType
        Dim ns As String = ps.TypeName
        If IsNothing(ns) OrElse ns = "" Then ns = "system.string"

        'get valu here??
        'bool 
        'if string convert that to true

        If t Is GetType(Boolean) Then
            If StringUtils.InvariantLCase(ns) = "system.string" Then
                optionValue = BooleanToYN(CType(optionValue, Boolean))
            End If
        ElseIf t Is GetType(System.String) Then
            ' Text "true" or "false" in any case is normalised to "Yes" or "No", matching what
            ' GetOptionValue turns back into Booleans.
            Dim s As String = StringUtils.InvariantLCase(optionValue.ToString)
            Select Case s
                Case "true"
                    optionValue = "Yes"
                Case "false"
                    optionValue = "No"
            End Select
        End If


        'Look for the value descriptor for the propertyspec.
        'if not null, then look for the displayvalue.
        'then convert the value to the real value before assigning to propertyspec
        Dim vDes As ValueDescriptor = ps.ValueDescriptor
        If Not IsNothing(vDes) Then
            ' The spec keeps the display name, and GetOptionValue maps it back to the real value
            ' when reading.
            optionValue = GetDisplayFromRealValue(optionValue.ToString, vDes)
        End If

        ps.Value = optionValue
        ' Marked as changed even when the new value equals the old one.
        ps.ValueChanged = True


        Return True

    End Function

    ''' <summary>Function ShowOptions
    '''  Not a pretty function.  It is for debugging purposes only.  To show
    '''  you what value settings are in which PropertySpec.name.  Useful if you
    '''  get something wrong, such as nested PropertySpec tables, if you get something
    '''  wrong like a key to a PropertySpec.
    '''  </summary>
    Public Function ShowOptionTree(Optional ByVal pt As PropertyTable = Nothing, Optional ByVal level As Integer = 0, Optional ByVal valueflg As Boolean = True) As StringBuilder
        ' Called without a table, it starts at the root and forces level 0.
        If IsNothing(pt) Then
            pt = Me.PropertyTable
            level = 0
        End If

        'Divide the options into two lists, values and tables
        Dim valuelist As New System.Collections.ArrayList
        Dim tablelist As New System.Collections.ArrayList

        'First, pass through, all the values
        'and make two lists.
        Dim ps As PropertySpec
        For Each ps In pt.Properties
            If Not IsNothing(ps.Value) AndAlso ps.Value.GetType Is GetType(PropertyTable) Then
                tablelist.Add(ps.Name)
            Else
                valuelist.Add(ps.Name)
            End If
        Next

        Dim buf As New StringBuilder

        'Display the values
        Dim vname As String
        Dim tname As String
        ' Plain values are listed first, sorted by name, and then groups, each prefixed with 4 *
        ' (level + 1) dashes, so a top-level value prints as "----Name = value".
        valuelist.Sort()
        For Each vname In valuelist
            Dim valu As String = ""
            If valueflg Then
                valu = " = " & Convert.ToString(pt(vname).Value)
            End If

            buf.AppendLine("".PadLeft(4 * (level + 1), "-"c) & vname & valu)
        Next

        'Display the tables
        tablelist.Sort()
        For Each tname In tablelist

            buf.AppendLine("".PadLeft(4 * (level + 1), "-"c) & tname)
            Dim psx As PropertySpec = pt(tname)
            ' Each group is printed recursively one level deeper, with its contents indented by
            ' four more dashes.
            Dim newbuf As StringBuilder = ShowOptionTree(psx.Value, level + 1, True)
            buf.Append(newbuf)
        Next

        Return buf

    End Function

    ''' <summary>
    ''' Produces the "Yes"/"No" text that string-typed specs store for Booleans.
    ''' </summary>
    Private Function BooleanToYN(ByVal valu As Boolean) As String
        If valu Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

    Private Function YNToBoolean(ByVal valu As String) As Boolean
        ' Only "yes", in any case, counts as True; any other text gives False.
        If StringUtils.InvariantLCase(valu) = "yes" Then Return True
        Return False
    End Function


End Class ' End AppInfoSettings
