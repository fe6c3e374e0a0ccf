' Holds shared string constants (template placeholders, style file names, folder names, and panel,
' page and layout style labels) and the helper routines the designer uses for files, paths,
' themes, versions and small UI checks. Paths are built from two roots: application paths start at
' the directory kept in SessionState under "AppDirectory", and designer paths start at a code path
' found by climbing from the executing assembly's folder to a "bin" folder and then two more
' levels. The file writers create the target folder, call FileUtils.SetFileReadOnly with False,
' write, and then ask CacheUtilsCommon to drop the file so that later cached reads see the new
' content. Theme and feature checks depend on the HashData and HashData2 tables, which callers
' must assign first; while they are unset, every theme reports as disabled and every named feature
' as off. Module-level fields cache the code path, the assembly name and the version for the life
' of the process.
Imports System.IO
Imports System.Xml

Imports BaseClasses.Utils
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Security.Principal
Imports System.Text
Imports System.Management
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.Security.AccessControl
''' <summary>
''' Module members are shared process-wide, so the cached fields and both hashtables below are one
''' copy for every caller.
''' </summary>
Public Module SharedUtils
#Region "Template Constants"
    Public Const TEMPLATE_DEFAULT_PROJECT As String = "ProjectTemplate"
    Public Const TEMPLATE_DEFAULT_NAMESPACE As String = "ProjectNamespace"
    Public Const TEMPLATE_DEFAULT_VIRTUAL_DIR As String = "ProjectVirtualDir"
    Public Const PROJECT_ENCRYPTION_KEY As String = "ProjectEncryptionKey"
    Public Const TEMPLATE_PROJECT_LOCATION As String = "ProjectLocation"
    Public Const TEMPLATE_PROJECT_DEPLOYMENT As String = "ProjectDeployment"
    Public Const TEMPLATE_PROJECT_INSTALLER As String = "ProjectInstaller"
    Public Const PROJECT_DEPLOYMENT_LOCATION As String = "DeploymentLocation"
    Public Const PROJECT_INSTALLER_LOCATION As String = "InstallerLocation"
    Public Const DEPLOYMENT_GUID As String = "DeploymentGUID"
    Public Const INSTALLER_GUID As String = "InstallerGUID"
    Public Const PROJECT_NAME As String = "MyProjectName"

#End Region
#Region "Application Style file name"
    ''' <summary>
    ''' DEFAULT_STYLE is the file that AreAllThemesLoaded requires in every theme folder.
    ''' </summary>
    Public Const LEFT_TO_RIGHT_STYLE As String = "BaseStyles.LeftToRight.css"
    Public Const RIGHT_TO_LEFT_STYLE As String = "BaseStyles.RightToLeft.css"
    Public Const DEFAULT_STYLE As String = "BaseStyles.css"
#End Region
#Region "Application Directory Name"
    Public Const THEME_DIR_NAME As String = "ApplicationThemes"
    Public Const APPLICATION_BIN As String = "Bin"
    Public Const APPLICATION_DOCUMENTATION As String = "doc"
    Public Const APPLICATION_STORED_PROCEDURES As String = "StoredProcedures"
    Public Const APPLICATION_WEB_REFERENCES As String = "Web References"
    Public Const APPLICATION_FRONT_PAGE_EXTENSIONS As String = "_vti_cnf"
    Public Const APPLICATION_TEST_CONFIGURATION As String = "TestConfiguration"
    Public Const APPLICATION_TROUBLESHOOTING As String = "Troubleshooting"
    Public Const APPLICATION_GLOBALRESOURCES As String = "App_GlobalResources"
    Public Const APPLICATION_APP_CODE As String = "App_Code"
    ''' <summary>
    ''' APPLICATION_APP_THEMES is the application subfolder that both application theme path helpers
    ''' below are rooted at.
    ''' </summary>
    Public Const APPLICATION_APP_THEMES As String = "App_Themes"

    Public Const APPLICATION_REPORT As String = "Reports"

    Public Const APPLICATION_DATA_ACCESS_LAYER_2003 As String = "DataAccess"
    Public Const APPLICATION_DATA_ACCESS_LAYER_2005 As String = "Data Access Layer"
    Public Const APPLICATION_BUSINESS_LAYER As String = "Business Layer"
    Public Const CODE_PARSER As String = "CodeParser"
    Public Const CODE_PARSER_DATA As String = "LanguageGrammar"

    'Designer Subdirectory Names
    Public Const DESIGNER_STYLES As String = "Styles"
    Public Const DESIGNER_IMAGES As String = "Images"
    Public Const DESIGNER_HEADER_FOOTER As String = "Header and Footer"
    Public Const DESIGNER_SHARED As String = "Shared"
    Public Const DESIGNER_PAGES As String = "Pages"
    Public Const DESIGNER_MENUS As String = "Menu Panels"
    Public Const DESIGNER_SECURITY As String = "Security"
    Public Const DESIGNER_LANGUAGE As String = "Language"

    ''' <summary>
    ''' DESIGN_THEMES is the top folder under the code path for GetDesignThemesPath. A subfolder
    ''' named DESIGN_THEMES_COMMON is never listed as a theme, and DESIGN_THEMES_THUMBNAILS is the
    ''' per-theme folder searched for PageStyle.gif.
    ''' </summary>
    Public Const DESIGN_THEMES As String = "Design Themes"
    Public Const DESIGN_THEMES_COMMON As String = "Common"
    Public Const DESIGN_THEMES_THUMBNAILS As String = "Thumbnails"

    Public Const CODE_CUSTOMIZATIONS As String = "Code Customizations"
    Public Const TOOLBOX_CONTROLS As String = "Toolbox Controls"

    Public Const APPLICATION_FCKEDITOR As String = "FCKeditor"
    Public Const APPLICATION_AZMANDEMOSTORE As String = "AzManDemoStore"

    ''' <summary>
    ''' Each extension is wrapped in brackets, so a search of this string for "[bat]" finds only a
    ''' whole entry and never part of a longer one.
    ''' </summary>
    Public Const INVALID_PROJECT_FILES As String = "[sln][vbproj][csproj][vdproj][webinfo][vsdisco][msi][bat][rsp][scc][old][back]"

    ''' <summary>
    ''' Fallback used by GetDefaultThemeName when the Theme option is blank; it is returned only if
    ''' a theme folder of that name exists.
    ''' </summary>
    Public Const DefaultTheme As String = "Kilimanjaro"

    ''' <summary>
    ''' Both no-image files are resolved at the root of the Design Themes folder, not inside a
    ''' theme.
    ''' </summary>
    Public Const NoImageFile As String = "NoImageAvailable.gif"
    Public Const SmallNoImageFile As String = "NoImageAvailable.small.gif"
#End Region
#Region "PANEL STYLES"
    Public Const AddOneRecord As String = "Add One Record"
    Public Const EditOneRecord As String = "Edit One Record"
    Public Const ViewOneRecord As String = "Show One Record"
    Public Const InformationDisplay As String = "Information Display"
    Public Const EditMultipleRecords As String = "Edit Multiple Records"
    Public Const ViewMultipleRecords As String = "Show Multiple Records"
    Public Const ShowTableRecord As String = "Show Table Record"
    Public Const EditTableRecord As String = "Edit Table Record"
    Public Const ShowDetailDetail As String = "Show Detail Detail"
    Public Const BlankPanel As String = "Blank Panel"
    Public Const SignIn As String = "Sign In"
    Public Const SignOut As String = "Sign Out"
    Public Const Page As String = "Page"
    Public Const Header As String = "Header"
    Public Const Footer As String = "Footer"
    Public Const Generic As String = "Generic"
    Public Const MultipleTemplates As String = "Multiple Templates"

#End Region
#Region "PAGE STYLES"
    Public Const BlankPage As String = "Blank Page"
    Public Const HeaderPage As String = "Page with Header and Menu"
    Public Const ShowTablePage As String = "Show Table Page"
    Public Const EditTablePage As String = "Edit Table Page"
#End Region
#Region "LAYOUT"
    Public Const ShowTableScrolling As String = "Show Table - scrolling"
    Public Const ShowTable As String = "Show Table"
    Public Const ShowSearchTable As String = "Search and Show Table"
    Public Const EditTableScrolling As String = "Edit Table - scrolling"
    Public Const EditTable As String = "Edit Table"
    Public Const AddRecordLabelonSide As String = "Add Record - detail table below"
    Public Const EditRecordLabelonSide As String = "Edit Record - detail table below"
    Public Const ShowRecordLabelonSide As String = "Show Record - detail table below"
    Public Const AddRecordDetailonSide As String = "Add Record - detail table on side"
    Public Const EditRecordDetailonSide As String = "Edit Record - detail table on side"
    Public Const ShowRecordDetailonSide As String = "Show Record - detail table on side"
    Public Const WebReport As String = "Web Report"
    Public Const TableInTable As String = "Table in Table - detail in same row"
    Public Const TableInTableOnSeparateRow As String = "Table in Table - detail in separate row"
    Public Const RecordInsideTableRecordOnSameRow As String = "Record in Table - record in same row"
    Public Const RecordInsideTableRecordInColumn As String = "Record in Table - record in separate column"
    Public Const RecordInsideTableRecordOnSeparateRow As String = "Record in Table - record in separate row"
    Public Const ShowSelectRecord As String = "Select and Show Record - detail table below"
    Public Const EditSelectRecord As String = "Select and Edit Record - editable detail table below"
    Public Const ShowSearchRecord As String = "Search and Show Record - detail table below"
    Public Const EditSearchRecord As String = "Search and Edit Record - editable detail table below"
    Public Const ShowSelectRecordRecord As String = "Select and Show Record - detail record on side"
    Public Const EditSelectRecordRecord As String = "Select and Show Record - editable detail record on side"
    Public Const PrintableTable As String = "Printable Table"
    Public Const PrintableRecord As String = "Printable Record"
    Public Const SelectRec As String = "SelectRecord"
    Public Const SearchRec As String = "SearchRecord"
    Public Const XML As String = "XML"

#End Region

    Public Const PanelStyleFILE_NAME As String = "PanelStyles"


    ''' <summary>
    ''' The separator Char is stored as a one-character String. This is a public field, not a
    ''' constant, so any caller can reassign it.
    ''' </summary>
    Public PATHSEPR As String = Path.DirectorySeparatorChar
#Region "MISC Utils"
    ''' <summary>
    ''' Rebuilds a path one component at a time from the names Dir reports, for example turning
    ''' short 8.3 components into their stored long names. It expects a drive-letter path such as
    ''' "C:\...", because the separator scan starts at character 4 and Left(..., 2) keeps only the
    ''' "C:".
    ''' </summary>
    Public Function GetLongFilename(ByVal sShortName As String) As String
        Dim s As String = "", i As Integer

        ' Nothing, empty or all-blank input gives "" rather than an error.
        If IsNothing(sShortName) OrElse sShortName.Trim.Length < 1 Then Return ""

        sShortName = sShortName.Trim()

        ' Trailing backslashes are stripped (keeping at least one character), and then exactly one
        ' is appended, so the loop below always finds a separator after the last component.
        Do While sShortName.EndsWith("\") AndAlso sShortName.Length > 1
            sShortName = sShortName.Substring(0, sShortName.Length - 1)
        Loop

        sShortName = sShortName & "\"

        ' Starting at position 4 skips the root separator at position 3. For "C:\A~1\B", the text
        ' becomes "C:\A~1\B\"; the first stop is i=7 and resolves "C:\A~1", and the next is i=9
        ' and resolves "C:\A~1\B". Each stop appends "\" plus the name Dir returned.
        i = InStr(4, sShortName, "\")
        Do While i > 0
            ' Hidden, System and Directory are included in the attributes, so folders and hidden
            ' or system entries are matched as well as normal files.
            Dim ss As String = Dir( _
                Left(sShortName, i - 1), _
                FileAttribute.Hidden Or _
                FileAttribute.System Or _
                FileAttribute.Directory)

            ' If any single component does not exist, the whole result is "", even when the
            ' earlier parts resolved.
            If ss = "" Then GetLongFilename = "" : Exit Function
            s = s & "\" & ss

            i = InStr(i + 1, sShortName, "\")
        Loop

        ' The result keeps the drive prefix from the input and has no trailing separator.
        Return Left(sShortName, 2) & s

    End Function

    ''' <summary>
    ''' Reads the whole file as UTF-8. Exceptions from opening or reading reach the caller; only
    ''' errors from Close are swallowed, so they cannot hide the original failure.
    ''' </summary>
    Public Function GetFileContent(ByVal path As String) As String

        Dim stream As StreamReader = Nothing

        Try
            stream = New StreamReader(path, System.Text.Encoding.UTF8)
            Return stream.ReadToEnd()
        Finally
            If Not IsNothing(stream) Then
                Try
                    stream.Close()
                Catch
                End Try
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes text as UTF-8, creating the folder first and retrying failed attempts. The counter is
    ''' checked before it is incremented, so failures at counter 0 through 9 each sleep one second,
    ''' and the failure at counter 10 is rethrown. That makes 11 attempts and roughly ten seconds of
    ''' waiting.
    ''' </summary>
    Public Sub WriteTextFile(ByVal filename As String, ByVal text As String, Optional ByVal append As Boolean = False, Optional ByVal canOverride As Boolean = True)
        ' For "C:\App\x.txt" the folder is "C:\App".
        Dim dir As String = Path.GetDirectoryName(filename)
        If Not IO.Directory.Exists(dir) Then
            IO.Directory.CreateDirectory(dir)
        End If

        Dim writer As StreamWriter
        Dim written As Boolean = False
        writer = Nothing

        Dim counter As Integer = 0
        Do Until written

            Try

                ' With canOverride set, the read-only flag is cleared on every attempt. Otherwise
                ' an existing read-only file makes the Sub return without writing anything and
                ' without the cache removal at the end.
                If canOverride Then
                    FileUtils.SetFileReadOnly(filename, False)
                Else
                    ' check if the file is read only....
                    Dim attributes As FileAttributes = If(File.Exists(filename), File.GetAttributes(filename), FileAttributes.Normal)
                    If CBool(attributes And FileAttributes.ReadOnly) Then
                        Return
                    End If
                End If

                ' With append False the file is truncated; with append True the text is added to
                ' the end of the existing content.
                writer = New StreamWriter(filename, append, System.Text.Encoding.UTF8)
                writer.Write(text)
                writer.Flush()
                writer.Close()

                written = True

            Catch ex As System.Exception

                ' Closing a half-opened writer releases the file handle before the next attempt.
                ' Any error from that Close is ignored.
                Try
                    If Not IsNothing(writer) Then
                        writer.Close()
                    End If
                Catch
                End Try

                If counter >= 10 Then
                    Throw ex
                End If

                System.Threading.Thread.Sleep(1000) ' wait for a second
                counter = counter + 1

            End Try

        Loop

        ' need to remove the file from the cache after writing it so that other readers will
        ' get the updated file with the new content.
        Try
            ' Reached only after a successful write, so a rethrown failure never touches the
            ' cache. An error while removing the cache entry does not fail the write.
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As System.Exception
            ' don't worry if an file was not removed
        End Try
    End Sub

    ''' <summary>
    ''' Saves the document with XmlDocument.Save, which takes its encoding from the document's XML
    ''' declaration. Unlike WriteTextFile there is no retry: any exception reaches the caller before
    ''' the cache step runs.
    ''' </summary>
    Public Sub WriteXmlFile(ByVal filename As String, ByVal xmlDoc As XmlDocument)
        Dim dir As String = Path.GetDirectoryName(filename)
        If Not IO.Directory.Exists(dir) Then
            IO.Directory.CreateDirectory(dir)
        End If

        FileUtils.SetFileReadOnly(filename, False)
        xmlDoc.Save(filename)

        ' need to remove the file from the cache after writing it so that other readers will
        ' get the updated file with the new content.
        Try
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As System.Exception
            ' don't worry if an file was not removed
        End Try
    End Sub
    ''' <summary>
    ''' Counts files in the application folder and all its subfolders. It returns 0 for a missing
    ''' folder and also for any exception, such as a subfolder that cannot be read, so 0 does not
    ''' prove the folder is empty.
    ''' </summary>
    Public Function GetApplicationFilesCount() As Integer
        Try
            Dim dir As String = GetApplicationDirectory()
            If dir Is Nothing OrElse dir = "" OrElse Not IO.Directory.Exists(dir) Then
                Return 0
            End If
            Dim files() As String = IO.Directory.GetFiles(dir, "*", SearchOption.AllDirectories)
            Return files.Length
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Overload that writes through an XmlTextWriter with the caller's encoding, so the bytes
    ''' follow enc rather than the XML declaration. FileMode.Create replaces any existing content.
    ''' </summary>
    Public Sub WriteXmlFile(ByVal filename As String, ByVal xmlDoc As XmlDocument, ByVal enc As Encoding)
        Dim dir As String = Path.GetDirectoryName(filename)
        If Not IO.Directory.Exists(dir) Then
            IO.Directory.CreateDirectory(dir)
        End If

        FileUtils.SetFileReadOnly(filename, False)
        Dim s As Stream
        Dim xmlTextWriter As XmlTextWriter = Nothing
        Try
            s = New FileStream(filename, FileMode.Create)
            xmlTextWriter = New XmlTextWriter(s, enc)
            xmlDoc.WriteTo(xmlTextWriter)
            xmlTextWriter.Flush()
        Finally
            ' Closing the XmlTextWriter also closes the FileStream it wraps, so the stream needs
            ' no separate Close here.
            If Not IsNothing(xmlTextWriter) Then xmlTextWriter.Close()
        End Try
        ' need to remove the file from the cache after writing it so that other readers will
        ' get the updated file with the new content.
        Try
            CacheUtilsCommon.RemoveFile(filename)
        Catch ex As System.Exception
            ' don't worry if an file was not removed
        End Try
    End Sub
#End Region
#Region "Application Directory"
    Public Function GetApplicationDirectory() As String
        ' Callers treat Nothing or blank as "no application loaded".
        Return SessionState.ItemAsString("AppDirectory")
    End Function

    ''' <summary>
    ''' Combines application directory, folder and file. For application directory "C:\Apps\X",
    ''' directoryName "\App_Themes\" and fileName "Blue", the result is "C:\Apps\X\App_Themes\Blue".
    ''' With no application directory the result is "" whatever the other arguments are.
    ''' </summary>
    Public Function GetApplicationPath(ByVal directoryName As String, ByVal fileName As String) As String
        Dim applicationDirectory As String = GetApplicationDirectory()
        Dim dir As String = ""
        Dim file As String = ""
        If Not IsNothing(directoryName) AndAlso directoryName.Trim() <> "" Then
            ' Leading and trailing backslashes are trimmed because Path.Combine returns the second
            ' argument alone when it starts with "\", which would drop the application directory.
            ' Only backslashes are trimmed; spaces are not.
            dir = directoryName.Trim("\")
        End If
        If Not IsNothing(fileName) AndAlso fileName.Trim() <> "" Then
            ' The file name is used as given, without trimming; a Nothing or blank name is
            ' replaced by "", and Path.Combine then adds nothing.
            file = fileName
        End If
        If Not IsNothing(applicationDirectory) AndAlso applicationDirectory.Trim() <> "" Then
            Return Path.Combine(Path.Combine(applicationDirectory, dir), file)
        End If
        Return ""
    End Function
    Public Function GetApplicationCurrentStyleDirectory(ByVal theme As String) As String
        Return GetApplicationPath(APPLICATION_APP_THEMES, theme)
    End Function
    Public Function GetApplicationThemesDirectory() As String
        Return GetApplicationPath(APPLICATION_APP_THEMES, Nothing)
    End Function

#End Region
#Region "CodePath and DesignerPath"
    ''' <summary>
    ''' Set only after a lookup fully succeeds. A lookup that throws leaves it Nothing, so the next
    ''' call tries again.
    ''' </summary>
    Private _codePath As String = Nothing
    ''' <summary>
    ''' Climbs from the assembly's folder to the first folder whose full path ends in "bin"
    ''' (case-insensitive), then goes two levels higher. For an assembly in
    ''' "D:\P\Designer\bin\Debug", the climb stops at "D:\P\Designer\bin", then moves to
    ''' "D:\P\Designer" and then "D:\P", which becomes the code path.
    ''' </summary>
    Public Function GetCodePath() As String
        If IsNothing(_codePath) Then
            Dim path As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            Dim di As DirectoryInfo = System.IO.Directory.GetParent(path)

            ' The IsNothing test comes first, so the loop stops at the drive root instead of
            ' dereferencing Nothing.
            Do Until IsNothing(di) OrElse di.FullName.ToLower.EndsWith("bin")
                di = di.Parent
            Loop

            If IsNothing(di) Then
                Throw New Exception(path & " Invalid Code Path in Designer")
            End If

            ' One more level up....
            di = di.Parent
            If IsNothing(di) Then
                Throw New Exception(path & " Invalid Code Path in Designer")
            End If
            ' Once more ....
            di = di.Parent
            If IsNothing(di) Then
                Throw New Exception(path & " Invalid Code Path in Designer")
            End If
            _codePath = di.FullName
        End If

        Return _codePath
    End Function
    ''' <summary>
    ''' Appends each part that is given to the code path, after trimming backslashes so that
    ''' Path.Combine does not discard the earlier parts. Parts that are Nothing or "" are skipped,
    ''' so GetCombinedPath("X", "", "") is just the X folder. The two folder arguments are tested
    ''' without Trim, so a blank-only folder name is still appended.
    ''' </summary>
    Public Function GetCombinedPath(ByVal mainDirectoryName As String, ByVal subDirectoryName As String, ByVal fileName As String) As String
        Dim codePath As String = GetCodePath()
        If Not IsNothing(mainDirectoryName) AndAlso mainDirectoryName <> "" Then
            codePath = Path.Combine(codePath, mainDirectoryName.Trim("\"))
        End If
        If Not IsNothing(subDirectoryName) AndAlso subDirectoryName <> "" Then
            codePath = Path.Combine(codePath, subDirectoryName.Trim("\"))
        End If
        If Not IsNothing(fileName) AndAlso fileName.Trim() <> "" Then
            codePath = Path.Combine(codePath, fileName.Trim("\"))
        End If
        Return codePath
    End Function
    ''' <summary>
    ''' Rooted at the "Designer" folder under the code path.
    ''' </summary>
    Public Function GetDesignerPath(ByVal directoryName As String, ByVal fileName As String) As String
        Return GetCombinedPath("Designer", directoryName, fileName)
    End Function
    Public Function GetDesignThemesPath(ByVal directoryName As String, ByVal fileName As String) As String
        Return GetCombinedPath(DESIGN_THEMES, directoryName, fileName)
    End Function
    ''' <summary>
    ''' Same joining rules as GetCombinedPath, but rooted at the fixed folder
    ''' Designer\DesignerUI\Images under the code path.
    ''' </summary>
    Public Function GetDesignerImages(ByVal directoryName As String, ByVal fileName As String) As String
        ' designer code path
        Dim codePath As String = GetCodePath()
        codePath = Path.Combine(codePath, "Designer", "DesignerUI", "Images")
        If Not IsNothing(directoryName) AndAlso directoryName <> "" Then ' designer directory
            codePath = Path.Combine(codePath, directoryName.Trim("\"))
        End If
        If Not IsNothing(fileName) AndAlso fileName.Trim() <> "" Then
            codePath = Path.Combine(codePath, fileName.Trim("\"))
        End If
        Return codePath

    End Function

#End Region
#Region "Product version"
    Private _assemblyName As String = Nothing
    ''' <summary>
    ''' Cached after the first call; the executing assembly's name does not change while the process
    ''' runs.
    ''' </summary>
    Public Function GetAssemblyName() As String
        If IsNothing(_assemblyName) Then
            _assemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName.Name
        End If
        Return _assemblyName
    End Function

    Private _version As Version = Nothing
    ''' <summary>
    ''' The Major and Minor helpers read _version directly, which is why each of them calls this
    ''' method first when the field is still Nothing.
    ''' </summary>
    Public Function GetVersion() As Version
        If IsNothing(_version) Then
            _version = System.Reflection.Assembly.GetExecutingAssembly.GetName().Version
        End If
        Return _version
    End Function
    Public Function GetVersionMajorMinor() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        ' Only the first two components are joined with a dot, so revision and build never appear
        ' in this result.
        Return _version.Major.ToString() & "." & _version.Minor.ToString
    End Function
    Public Function GetVersionMajorMinorBuild() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        Return _version.Major.ToString() & "." & _version.Minor.ToString & "." & _version.Build.ToString
    End Function
    Public Function GetVersionFull() As String
        If IsNothing(_version) Then
            GetVersion()
        End If
        ' Version.ToString prints only the components the assembly's version defines.
        Return _version.ToString
    End Function
#End Region
#Region "Visual Studio Version"
    ''' <summary>
    ''' Each IsVS check is True only when the matching registry key holds an InstallDir value and
    ''' that folder currently exists.
    ''' </summary>
    Public Function IsVS2002Installed() As Boolean
        Return Not IsNothing(GetVS2002Directory())
    End Function
    Public Function IsVS2003Installed() As Boolean
        Return Not IsNothing(GetVS2003Directory())
    End Function
    Public Function IsVS2005Installed() As Boolean
        Return Not IsNothing(GetVS2005Directory())
    End Function

    Public Function IsVS2008Installed() As Boolean
        Return Not IsNothing(GetVS2008Directory())
    End Function

    ''' <summary>
    ''' Opens the key under HKEY_LOCAL_MACHINE read-only. It returns Nothing when the key is
    ''' missing, when InstallDir is absent, or when the folder it names no longer exists.
    ''' </summary>
    Public Function GetVS2002Directory() As String
        Dim regKey As String = "Software\Microsoft\VisualStudio\7.0"
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)
        If Not IsNothing(key) AndAlso Not IsNothing(key.GetValue("InstallDir")) Then
            Dim vs2002Dir As String = key.GetValue("InstallDir").ToString()
            If Directory.Exists(vs2002Dir) Then
                Return vs2002Dir
            End If
        End If
        Return Nothing
    End Function
    Public Function GetVS2003Directory() As String
        Dim regKey As String = "Software\Microsoft\VisualStudio\7.1"
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)
        If Not IsNothing(key) AndAlso Not IsNothing(key.GetValue("InstallDir")) Then
            Dim vs2003Dir As String = key.GetValue("InstallDir").ToString()
            If Directory.Exists(vs2003Dir) Then
                Return vs2003Dir
            End If
        End If
        Return Nothing
    End Function
    Public Function GetVS2005Directory() As String
        Dim regKey As String = "Software\Microsoft\VisualStudio\8.0"
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)
        If Not IsNothing(key) AndAlso Not IsNothing(key.GetValue("InstallDir")) Then
            Dim vs2005Dir As String = key.GetValue("InstallDir").ToString()
            If Directory.Exists(vs2005Dir) Then
                Return vs2005Dir
            End If
        End If
        Return Nothing
    End Function

    Public Function GetVS2008Directory() As String
        Dim regKey As String = "Software\Microsoft\VisualStudio\9.0"
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)
        If Not IsNothing(key) AndAlso Not IsNothing(key.GetValue("InstallDir")) Then
            Dim vs2008Dir As String = key.GetValue("InstallDir").ToString()
            If Directory.Exists(vs2008Dir) Then
                Return vs2008Dir
            End If
        End If
        Return Nothing
    End Function
#End Region
#Region "Various Themes Utilities"
    ''' <summary>
    ''' Must be assigned by callers. Keys are upper-case theme names and values are Boolean arrays:
    ''' index 0 is read as the enabled flag, and indexes 1 and 2 are read for the edition.
    ''' </summary>
    Private _myHashData As Hashtable
    Public Property HashData() As Hashtable
        Get
            Return _myHashData
        End Get
        Set(ByVal value As Hashtable)
            _myHashData = value
        End Set
    End Property

    ''' <summary>
    ''' If no table is set, every theme is disabled; a theme missing from a set table is enabled.
    ''' For example, the entry {False, True, True} makes the theme disabled.
    ''' </summary>
    Private Function IsThemeEnabled(ByVal name As String) As Boolean
        Dim hash As Hashtable = HashData
        If IsNothing(hash) Then Return False
        Dim arr As Boolean() = hash.Item(name.ToUpperInvariant)
        If IsNothing(arr) Then
            Return True
        End If
        Return arr(0)
    End Function
    ''' <summary>
    ''' If no table is set the edition is "Enterprise", and a theme missing from the table is
    ''' "Free". Index 2 wins over index 1, so {True, True, True} gives "Enterprise" and {True, True,
    ''' False} gives "Professional".
    ''' </summary>
    Private Function GetEditionForTheme(ByVal name As String) As String
        ' [0] - Free
        ' [1] - Professional
        ' [2] - Enterprise
        Dim hash As Hashtable = HashData
        If IsNothing(hash) Then Return "Enterprise"
        Dim arr As Boolean() = hash.Item(StringUtils.InvariantUCase(name))
        If IsNothing(arr) Then
            Return "Free"
        End If
        If arr(2) Then
            Return "Enterprise"
        ElseIf arr(1) Then
            Return "Professional"
        Else
            Return "Free"
        End If
    End Function

    ''' <summary>
    ''' Builds one ThemeProperties for each non-blank theme folder, in sorted order, with its
    ''' enabled flag and edition. The theme to check is selectedTheme, or the default name when that
    ''' is blank, matched case-insensitively. If nothing matches, no entry is checked.
    ''' </summary>
    Public Function GetAvailableThemes(ByVal selectedTheme As String) As ThemeProperties()
        ' 7 is only the initial capacity; the list grows as needed.
        Dim arr As New ArrayList(7)
        Dim s() As String = GetAvailableThemeNames()
        Dim defaultCheckedOne As String = GetDefaultThemeName()
        Dim checkedOne As String = selectedTheme
        If IsNothing(checkedOne) OrElse checkedOne.Trim() = "" Then
            checkedOne = defaultCheckedOne
        End If
        For Each themeName As String In s
            If Not IsNothing(themeName) AndAlso themeName.Trim() <> "" Then
                Dim enabled As Boolean = IsThemeEnabled(themeName.ToUpperInvariant)
                Dim edition As String = GetEditionForTheme(themeName.ToUpperInvariant)
                Dim themeProps As New ThemeProperties(False, themeName, enabled, edition)
                ' Check This one
                If StringUtils.InvariantUCase(themeName).Equals(StringUtils.InvariantUCase(checkedOne)) Then
                    themeProps.Checked = True
                End If
                arr.Add(themeProps)
            End If
        Next
        Return CType(arr.ToArray(GetType(ThemeProperties)), ThemeProperties())
    End Function


    ''' <summary>
    ''' Takes the Theme option or, if it is blank, DefaultTheme, and keeps it only if a theme folder
    ''' of that name exists, returning the option's own spelling. Otherwise it returns the first
    ''' theme in sorted order, or "" when there are no themes. With folders {"Blue", "Kilimanjaro"}
    ''' and the option "Red", the result is "Blue".
    ''' </summary>
    Public Function GetDefaultThemeName() As String
        Dim availableThemeNames() As String = GetAvailableThemeNames()

        Dim optionTheme As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing), String)
        If IsNothing(optionTheme) OrElse optionTheme.Trim() = "" Then
            optionTheme = SharedUtils.DefaultTheme
        End If

        Dim t As String
        Dim name As String = ""
        For Each t In availableThemeNames
            If StringUtils.InvariantUCase(t).Equals(StringUtils.InvariantUCase(optionTheme)) Then
                name = optionTheme
                Exit For
            End If
        Next
        If IsNothing(name) OrElse name.Trim = "" Then
            If availableThemeNames.Length > 0 Then
                name = availableThemeNames(0)
            End If
        End If
        Return name
    End Function

    ''' <summary>
    ''' Lists the direct subfolders of the Design Themes folder, drops Common, and sorts the rest. A
    ''' missing Design Themes folder makes GetDirectories throw, and that exception reaches the
    ''' caller.
    ''' </summary>
    Public Function GetAvailableThemeNames() As String()
        Dim p As String = GetDesignThemesPath("", "")
        Dim names() As String = IO.Directory.GetDirectories(p)
        Dim arr As New ArrayList(10)
        Dim n As String
        For Each n In names
            Dim name As String = IO.Path.GetFileName(n)
            If Not StringUtils.InvariantUCase(name).Equals(StringUtils.InvariantUCase(DESIGN_THEMES_COMMON)) Then
                arr.Add(name)
            End If
        Next

        Dim theme() As String = CType(arr.ToArray(GetType(String)), String())
        Array.Sort(theme)
        Return theme
    End Function
    ''' <summary>
    ''' A single theme without BaseStyles.css makes this False. With no themes at all it returns
    ''' True.
    ''' </summary>
    Public Function AreAllThemesLoaded() As Boolean
        Dim arr() As String = GetAvailableThemeNames()
        Dim p As String = ""
        Dim name As String
        For Each name In arr
            p = GetDesignThemesPath(name, DEFAULT_STYLE)
            If Not File.Exists(p) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Looks for Design Themes\&lt;theme&gt;\Thumbnails\PageStyle.gif and falls back to the shared
    ''' no-image file, whose own existence is not checked.
    ''' </summary>
    Public Function GetThemeThumbnailPath(ByVal themeName As String) As String
        Dim thumbnailPath As String = GetDesignThemesPath(themeName, Path.Combine(SharedUtils.DESIGN_THEMES_THUMBNAILS, "PageStyle.gif"))
        If Not System.IO.File.Exists(thumbnailPath) Then
            thumbnailPath = GetNoImageThumbnailPath()
        End If
        Return thumbnailPath
    End Function
    Public Function GetNoImageThumbnailPath() As String
        Return GetDesignThemesPath("", NoImageFile)
    End Function

    Public Function GetNoImageSmallThumbnailPath() As String
        Return GetDesignThemesPath("", SmallNoImageFile)
    End Function

    ''' <summary>
    ''' Return True if the app's base style sheet in the appDir directory marks it as a RightToLeft app.
    ''' </summary>
    ''' <param name="appDir">App directory</param>
    ''' <param name="appVer">App version, if already known</param>
    ''' <remarks>This method must only be called at runtime, after the application project information has been loaded in the Designer.</remarks>
    Public Function IsAppThemeRightToLeft(ByVal appDir As String, Optional ByVal appVer As Version = Nothing) As Boolean
        ' A missing or blank application directory is treated as left-to-right.
        If IsNothing(appDir) OrElse appDir.Trim() = "" Then Return False
        Dim baseStylesPath As String
        Dim isOlderThan52 As Boolean = True
        Dim isOlderThan62 As Boolean = True

        Dim v1 As New Version(5, 2, 0)
        Dim v2 As New Version(6, 2, 0)
        ' A missing appVer counts as the newest layout. At exactly 5.2.0 the version compares
        ' equal to v1, so isOlderThan52 is False while isOlderThan62 stays True, and the path
        ' becomes Styles\BaseStyles.css.
        If IsNothing(appVer) OrElse appVer.CompareTo(v1) >= 0 Then isOlderThan52 = False
        If IsNothing(appVer) OrElse appVer.CompareTo(v2) >= 0 Then isOlderThan62 = False

        ' Versions before 5.2 have app styles in the Styles dir
        If isOlderThan52 Then
            baseStylesPath = Path.Combine(appDir, "Styles", "Style.css")
        ElseIf isOlderThan62 Then
            baseStylesPath = Path.Combine(appDir, "Styles", "BaseStyles.css")
        Else
            ' The current Theme option names the subfolder. When that option is blank,
            ' Path.Combine skips the empty part and the file is looked up directly under
            ' App_Themes.
            baseStylesPath = Path.Combine(appDir, "App_Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, ""), "BaseStyles.css")
        End If

        If Not File.Exists(baseStylesPath) Then Return False
        ' Content is read through CacheUtilsCommon, which is why the writers above remove files
        ' from that cache after saving.
        Dim cacheData As String = CacheUtilsCommon.GetFile(baseStylesPath)
        If IsNothing(cacheData) OrElse cacheData.Trim() = "" Then Return False

        ' Both sides are upper-cased, so case does not matter, but spacing does: "direction:rtl;"
        ' without the space is not found and gives False.
        If StringUtils.InvariantUCase(cacheData).IndexOf(StringUtils.InvariantUCase("direction: rtl;"), StringComparison.InvariantCulture) >= 0 Then
            Return True
        End If

        Return False

    End Function
#End Region
#Region "Various Feature Utilities"
    ''' <summary>
    ''' Must be assigned by callers. Only the keys matter: each is the upper-case name of a feature
    ''' to treat as disabled.
    ''' </summary>
    Private _myHashData2 As Hashtable
    Public Property HashData2() As Hashtable
        Get
            Return _myHashData2
        End Get
        Set(ByVal value As Hashtable)
            _myHashData2 = value
        End Set
    End Property
    ''' <summary>
    ''' A property without a FeatureEnableAttribute counts as enabled. Otherwise the attribute's
    ''' FeatureName, converted to text, is checked by name.
    ''' </summary>
    Friend Function IsFeatureEnable(ByVal pd As PropertyDescriptor) As Boolean
        Dim attr As Attribute = pd.Attributes(GetType(FeatureEnableAttribute))
        If Not IsNothing(attr) Then
            Dim featureName As String = CType(attr, FeatureEnableAttribute).FeatureName.ToString()
            Return IsFeatureEnable(featureName)
        End If
        Return True
    End Function

    ''' <summary>
    ''' A blank name is always enabled. While HashData2 is unset, every named feature is off; once
    ''' it is set, a name counts as off only if its upper-case form is a key in the table.
    ''' </summary>
    Friend Function IsFeatureEnable(ByVal name As String) As Boolean
        If IsNothing(name) OrElse name = "" Then Return True
        Dim hash As Hashtable = HashData2
        If IsNothing(hash) Then Return False
        If hash.Contains(name.ToUpperInvariant) Then Return False
        Return True
    End Function
#End Region
#Region "Designer Controls Utilities"
    ''' <summary>
    ''' Climbs the Parent chain recursively, so this is True for any ancestor, not only the direct
    ''' parent. It is False when either argument is Nothing, and also when both are the same
    ''' control, since the walk starts at child.Parent.
    ''' </summary>
    Public Function IsParentAndChild(ByVal parent As Control, ByVal child As Control) As Boolean
        If IsNothing(parent) OrElse IsNothing(child) Then Return False
        If Not IsNothing(child.Parent) Then
            Dim p As Control = child.Parent
            If p.Equals(parent) Then Return True
            Return IsParentAndChild(parent, child.Parent)
        End If
        Return False
    End Function
#End Region
#Region "Key Board Shortcut Utilities"
    ''' <summary>
    ''' Control.ModifierKeys reads the keyboard state at the moment of the call, not from an event.
    ''' Masking with Keys.Control means a Shift or Alt held at the same time does not change the
    ''' answer.
    ''' </summary>
    Public Function IsCtrlKeyDown() As Boolean
        ' Either Control key counts.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then Return True Else Return False
    End Function
#End Region
End Module
