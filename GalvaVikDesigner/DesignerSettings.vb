Imports System.IO
Imports System.Management
Imports Microsoft.Win32
Imports BaseClasses.Utils


''' <summary>
''' Singleton store for designer preferences, reached through Current. Every persisting setter saves
''' the whole file immediately. The editor and file path are Shared, so a re-initialized instance
''' reuses them.
''' </summary>
Public Class DesignerSettings
    ''' <summary>
    ''' Each member's name, as produced by ToString, is the literal key text read and written in the
    ''' settings file. Renaming a member makes values saved under the old name unreachable.
    ''' Reordering members changes only their numeric values, which are never stored. Every lookup
    ''' and write in this class goes through GetSetting, GetBooleanSetting, HasSetting or
    ''' UpdateSetting, and each of these converts the key with ToString.
    ''' </summary>
    <Serializable()> _
    Public Enum ConfigurationKey
        ''' <summary>
        ''' The three activation keys hold plain strings that the constructor copies straight into
        ''' fields. Their getters add no fallback, so an absent key reads back as Nothing rather
        ''' than as an empty string.
        ''' </summary>
        ActivateURL
        ActivateOfflineURL
        ActivateTrialURL
        AllowRemoteBrowsers
        AutoTypeAhead
        ''' <summary>
        ''' The AutoTypeAhead keys other than the on/off switch hold text, not numbers. When a value
        ''' is absent, the getters supply the search-filter constants, or string literals for the
        ''' search mode, display position and word separators.
        ''' </summary>
        AutoTypeAheadMinChars
        AutoTypeAheadDelay
        AutoTypeAheadListSize
        AutoTypeAheadSearch
        AutoTypeAheadDisplayFoundText
        AutoTypeAheadWordSeparators

        ''' <summary>
        ''' These two filter flags are stored as True or False text and load with False as the
        ''' fallback, because that is the value of both field initializers.
        ''' </summary>
        ShowCategoryFilter
        EditCategoryFilter

        'Code Generation
        CodeLanguage
        ''' <summary>
        ''' The compiler key holds a WhichCompilerValue member name. The constructor matches it by
        ''' exact text against DEVENV and Framework only.
        ''' </summary>
        CompilerValue
        CreateStdPagesOnLink
        ''' <summary>
        ''' This key holds a WhichDatabaseTypeValue name. If it is absent at load, the field is
        ''' forced to MSAccess and the key is deleted, which also saves the file.
        ''' </summary>
        DatabaseType
        DefaultDeploymentFolder
        DefaultDirectory
        ImagePercentSize
        DefaultImageWidth
        DefaultMenuLocation
        PopupThreshold
        FieldMaxLength
        DefaultSearchAndOneToMany
        DocumentationLevel
        EnablePopupForImageFields
        EnablePopupForStringFields
        SmoothPanelUpdate
        ShowDropDownFilter
        EditDropDownFilter
        ''' <summary>
        ''' FrameworkVersion is the one key the constructor writes when it is missing. It picks v3_5
        ''' or v2_0 from SharedUtils.IsVS2008Installed and saves at once.
        ''' </summary>
        FrameworkVersion
        GenerateDateSelector
        GenerateMSIInstaller
        GenerateLargeListSelector
        GenerateOnCreate
        GenerateOnRun
        RunAfterBuild
        OverrideReadOnly
        GenerateStoredProcedures
        GenerateEntityFramework
        GenerateIncrementDecrementButtons
        ''' <summary>
        ''' LastOpenApplication drives the RecentApplication keys. Its setter saves this key and
        ''' then rebuilds the five recent slots from it.
        ''' </summary>
        LastOpenApplication
        LastTabIndex
        LastTreeNode
        SQLServerSPCompatibility
        LayoutFileLocation
        ''' <summary>
        ''' MachineKey loads as stored text with no validation. Its getter turns Nothing into an
        ''' empty string, in memory only.
        ''' </summary>
        MachineKey
        MaxGenItem
        MinListItems
        MenuType
        MenuStyle
        MenuItems
        AddRecordDropDown
        AddRecord
        'Edit Record
        EditEditRecord
        ShowEditRecord
        'Copy Record
        NewRecord
        CopyRecord
        ResetFilters
        EditPanelResetFilters

        'Delete Record
        EditDeleteRecord
        ShowDeleteRecord
        'Save Record
        SaveRecord
        SaveButton
        EditRefreshRecord
        ShowRefreshRecord
        ExportToPDF
        ExportToWord
        ExportToExcel
        ExportToCSV
        EditRecordRowEdit
        ShowRecordRowEdit
        EditRecordRowShow
        ShowRecordRowShow
        EditRecordRowDelete
        ShowRecordRowDelete
        ShowRecordRowCopy ' = Not Used?
        ForeignKeyLinks
        ShowRecordForeignKeyLinks
        ShowRecordEditButton
        AddRecordSaveNNewButton
        SkipNavigationLink
        SetLanguageButton
        PrintButton
        MultiLingual
        ProjectFileFormat
        ''' <summary>
        ''' The five RecentApplication keys are written only by UpdateRecentApplications, always all
        ''' five in slot order. After any rebuild every slot key exists, possibly holding an empty
        ''' string.
        ''' </summary>
        RecentApplication1
        RecentApplication2
        RecentApplication3
        RecentApplication4
        RecentApplication5
        RegenerateAll
        RegenerateFilesOlderThan
        RolesTable
        ShowTableSearchable
        EditTableSearchable
        ShowLineNumbers
        EnableColumnSortEdit
        EnableColumnSortShow
        StdPages
        StoredProcedurePrefix
        Theme
        TraceEnabled
        TraceGenerations
        TraceURL
        TrialVersion
        ShowTableSize
        EditTableSize
        ShowTablePanelStyle
        EditTablePanelStyle
        AddRecordDetailTablesNum
        EditRecordDetailTablesNum
        ShowRecordDetailTablesNum
        AddRecordPanelStyle
        EditRecordPanelStyle
        ShowRecordPanelStyle

        ViewAppExplorer
        ViewLayoutSource
        ViewSeeAlso
        ViewToolbox
        ViewConfigurator
        ViewLivePreview
        SortFieldsAlphabetically
        ViewBuildDialog
        WindowState
        WindowWidth
        WindowHeight
        WindowLocationX
        WindowLocationY
        UsePreCompilation
        RunUsingIIS
        DevelopmentServerPort
        ''' <summary>
        ''' The rich-text editor keys are text. The two toolbar keys hold Yes or No words rather
        ''' than True or False, so they are read with GetSetting, not GetBooleanSetting.
        ''' </summary>
        RTEThreshold
        RTEHTMLThreshold
        EncryptURL
        RTEType
        RTEHTMLEncode
        RTERecordWidth
        RTERecordHeight
        RTETableWidth
        RTETableHeight
        RTERecordShowToolbar
        RTETableShowToolbar
        ConnectionStringFromAD
        ShowSignInStatus
        ShowAutoSignInCheckBox
        ShowRememberUserCheckBox
        ShowRememberPasswordCheckBox
        ShowRecordLabelOnSide
        ShowRecordLabelOnTop
        ShowSelectRecord
        ShowTable
        ShowTableScrolling
        TableInsideTable
        AddRecordLabelOnSide
        AddRecordLabelOnTop
        EditRecordLabelOnSide
        EditRecordLabelOnTop
        EditTableScrolling
        EditTable
        BlankPage
        PageWithHeaderAndMenu
        ScrollingContentPage
        WebReport
        Import
        ShowTableRowSelectionCheckBox
        EditTableRowSelectionCheckBox
        ShowTablePanelHeading
        ShowTableColumnHeadings
        ShowTablePaginationControl
        EditTablePanelHeading
        EditTableColumnHeadings
        EditTablePaginationControl
        PageHeader 'Add Record, Edit Record, Show Record
        PageFooter 'Add Record, Edit Record, Show Record
        MenuControl 'Nav Menu
        EditSelectRecord
        ShowSearchPage
        EditSearchPage

        ''' <summary>
        ''' The splitter and directive-editor keys hold integer text written by Integer.ToString and
        ''' are read back with Integer.TryParse. The two groups use different fallbacks when the
        ''' text is missing or does not parse.
        ''' </summary>
        SplitterDistance1
        SplitterDistance2
        SplitterDistance3
        DirectivesEditorSplitterDistance
        DirectivesEditorPanelHeight
        DirectivesEditorPanelWidth
        ''' <summary>
        ''' SecurityRolesQty is the only key whose setter checks its text before storing it: only
        ''' values that parse as Int32 are kept and saved.
        ''' </summary>
        SecurityRolesSearchPattern
        SecurityRolesQty
        SecuritySelectedRolesOnly

        ''' <summary>
        ''' The app wizard size keys can load three ways: the initializer when the key is absent,
        ''' the stored integer when it parses, and a separate literal when it does not.
        ''' </summary>
        AppWizardHeight
        AppWizardWidth
        AutoPopulateADConnectionStrings
        BuildDialogAutoClose
    End Enum

    ''' <summary>
    ''' Values of this type are stored by member name. MSAccess has the underlying value 0, so it is
    ''' also what an unassigned field of this type holds.
    ''' </summary>
    Public Enum WhichDatabaseTypeValue
        MSAccess 'default
        MSSQLServer
        Oracle
        MySQL
    End Enum

    ''' <summary>
    ''' Framework has the underlying value 0, which is why GetCompilerCode returns it for unmatched
    ''' text. The field initializer DEVENV is what a missing or unrecognised stored value leaves in
    ''' place.
    ''' </summary>
    Public Enum WhichCompilerValue
        Framework 'Framework
        DEVENV 'DEVENV
    End Enum

    ''' <summary>
    ''' The constructor compares stored text against these names. v1_0 is the zero value, so
    ''' _FrameworkVersion holds it when no branch assigns anything.
    ''' </summary>
    Public Enum WhichFrameworkVersion
        v1_0
        v1_1
        v2_0
        v3_5
    End Enum

    ''' <summary>
    ''' Nothing here means no file is open. Every read path checks for Nothing first, and
    ''' UpdateSetting and DeleteSetting open the file lazily. Because the field is Shared, one
    ''' editor serves the current instance and any older instance still referenced.
    ''' </summary>
    Private Shared _appSettingsEditor As AppSettingsEditor = Nothing
    ''' <summary>
    ''' Reassigned on every construction. UpdateSetting uses it both to create a missing file and to
    ''' reopen it, and an older instance writes to whatever path the latest construction computed.
    ''' </summary>
    Private Shared _filePath As String
    ''' <summary>
    ''' Reading this property at each use, rather than keeping its result, is what makes a later
    ''' ReInitialize take effect for a caller.
    ''' </summary>
    Public Shared ReadOnly Property Current() As DesignerSettings
        Get
            Return _Current
        End Get
    End Property
    ''' <summary>
    ''' This is built when the type is first used, so the first access to Current reads the file. An
    ''' exception thrown outside the constructor's Try surfaces as a TypeInitializationException.
    ''' </summary>
    Private Shared _Current As DesignerSettings = New DesignerSettings

    ''' <summary>
    ''' Replaces Current with a new instance that reads the file again. References held to the old
    ''' instance keep its values.
    ''' </summary>
    Public Shared Sub ReInitialize(ByVal o As Object)
        ' When the file exists, constructing the new instance reopens the Shared editor before
        ' _Current is swapped. From then on, any older instance's setters write through that new
        ' editor.
        _Current = New DesignerSettings()
    End Sub
    ''' <summary>
    ''' Private, so instances come only from the shared field and ReInitialize.
    ''' </summary>
    Private Sub New()
        ' GetDesignerPath receives an empty first argument and the file name. Its result replaces
        ' the Shared path for every instance, old or new.
        _filePath = SharedUtils.GetDesignerPath("", "Designer.config")

        ' Only an existing file is read. Without one, no editor is opened here, and every field
        ' keeps its initializer except FrameworkVersion, which the Else branch sets. The file is
        ' first created when a setter calls UpdateSetting.
        If File.Exists(_filePath) Then
            ' Declared outside the Try so that the splitter and directive-editor parses near the
            ' end of the load can share it as their TryParse target.
            Dim value As Integer
            ' One Try covers the whole load. The first exception skips every later assignment, so
            ' the order of the statements below decides which settings survive a partial failure.
            Try
                ' If opening the file throws, nothing below runs. The Catch then leaves the editor
                ' Nothing and every field at its initializer.
                _appSettingsEditor = New AppSettingsEditor(_filePath)

                ' Plain string settings are copied as stored. An absent key gives Nothing, because
                ' GetSetting returns Nothing for it.
                _ActivateURL = GetSetting(ConfigurationKey.ActivateURL)
                _ActivateOfflineURL = GetSetting(ConfigurationKey.ActivateOfflineURL)
                _ActivateTrialURL = GetSetting(ConfigurationKey.ActivateTrialURL)
                ' Because the field itself is passed as the fallback, the fallback here is False.
                ' A stored value such as yes, which Boolean.Parse rejects, also yields False.
                _ShowCategoryFilter = GetBooleanSetting(ConfigurationKey.ShowCategoryFilter, _ShowCategoryFilter)
                _EditCategoryFilter = GetBooleanSetting(ConfigurationKey.EditCategoryFilter, _EditCategoryFilter)
                ' Enum.Parse is case-sensitive. An unknown or wrongly cased name is swallowed, and
                ' CodeLanguage keeps its initializer, CSharp.
                If Not IsNothing(GetSetting(ConfigurationKey.CodeLanguage)) AndAlso GetSetting(ConfigurationKey.CodeLanguage).Length > 0 Then
                    Try
                        ' Enum.Parse also accepts numeric text, so a stored 1 yields whatever
                        ' CodeLanguage member has the underlying value 1, or an undefined value if
                        ' no member has it. The Object it returns is converted to the enum on
                        ' assignment. The three GetSetting calls in this block each repeat the
                        ' same lookup by name.
                        _CodeLanguage = System.Enum.Parse(GetType(CodeLanguage), GetSetting(ConfigurationKey.CodeLanguage))
                    Catch
                    End Try
                End If
                ' With the True initializer as the fallback, only a stored text that Boolean.Parse
                ' reads as False turns this setting off.
                _CreateStdPagesOnLink = GetBooleanSetting(ConfigurationKey.CreateStdPagesOnLink, _CreateStdPagesOnLink)
                ' Worked cases for a present key: Oracle loads as Oracle. oracle fails the
                ' case-sensitive IsDefined check and loads as MSSQLServer. 1 is not a member name,
                ' so it also loads as MSSQLServer.
                If Not IsNothing(GetSetting(ConfigurationKey.DatabaseType)) Then
                    Try
                        ' A stored type name (exact case) loads as that type. Any other
                        ' non-null stored text loads as MSSQLServer.
                        If GetSetting(ConfigurationKey.DatabaseType) = _
                            WhichDatabaseTypeValue.MSAccess.ToString Then
                            ' MSAccess is matched by its text first. The IsDefined branch would
                            ' give the same result for it.
                            _DatabaseType = WhichDatabaseTypeValue.MSAccess
                        ElseIf System.Enum.IsDefined(GetType(WhichDatabaseTypeValue), GetSetting(ConfigurationKey.DatabaseType)) Then
                            ' IsDefined with a string argument checks member names only, so this
                            ' Parse receives an exact known name and cannot fail on its format.
                            _DatabaseType = System.Enum.Parse(GetType(WhichDatabaseTypeValue), GetSetting(ConfigurationKey.DatabaseType))
                        Else
                            _DatabaseType = WhichDatabaseTypeValue.MSSQLServer
                        End If
                    Catch
                    End Try
                Else
                    ' With no DatabaseType key, the value falls back to MSAccess. DeleteSetting
                    ' still saves the file, and any error is swallowed.
                    Try
                        _DatabaseType = WhichDatabaseTypeValue.MSAccess
                        DeleteSetting(ConfigurationKey.DatabaseType.ToString)
                    Catch
                    End Try
                End If

                If Not IsNothing(GetSetting(ConfigurationKey.AutoPopulateADConnectionStrings)) Then
                    Try
                        ' Reading into a local first lets TryParse write straight into the field.
                        Dim strVal As String = GetSetting(ConfigurationKey.AutoPopulateADConnectionStrings)
                        ' TryParse writes False into the field on failure, so the True default has
                        ' to be put back explicitly.
                        If Not Boolean.TryParse(strVal, _AutoPopulateADConnectionStrings) Then
                            ' Example: a stored yes fails TryParse, which has just set the field
                            ' to False, and this line restores True. A stored false parses and
                            ' stays False.
                            _AutoPopulateADConnectionStrings = True
                        End If
                    Catch e As Exception
                    End Try
                End If

                ' A missing key keeps the field initializer. A present but unparseable value gets
                ' the literal below instead.
                If Not IsNothing(GetSetting(ConfigurationKey.AppWizardHeight)) Then
                    Try
                        Dim strVal As String = GetSetting(ConfigurationKey.AppWizardHeight)
                        If Not Integer.TryParse(strVal, _AppWizardHeight) Then
                            ' Worked cases: with no key the field keeps 566, a stored 700 gives
                            ' 700, and a stored abc gives 516, a value different from the
                            ' initializer.
                            _AppWizardHeight = 516
                        End If
                    Catch e As Exception
                    End Try
                End If
                If Not IsNothing(GetSetting(ConfigurationKey.AppWizardWidth)) Then
                    Try
                        Dim strVal As String = GetSetting(ConfigurationKey.AppWizardWidth)
                        If Not Integer.TryParse(strVal, _AppWizardWidth) Then
                            ' The width follows the same pattern: no key keeps 1003, a stored 1200
                            ' gives 1200, and text that does not parse gives 950.
                            _AppWizardWidth = 950
                        End If
                    Catch e As Exception
                    End Try
                End If

                ' A missing FrameworkVersion key is written back to the file here, during loading.
                ' If that write throws, the outer Catch discards the editor, and every setting
                ' after this point keeps its default.
                If IsNothing(GetSetting(ConfigurationKey.FrameworkVersion)) Then
                    ' The version written depends only on SharedUtils.IsVS2008Installed. Nothing
                    ' else in this block inspects the machine.
                    If SharedUtils.IsVS2008Installed() Then
                        ' UpdateSetting saves the whole file immediately, while the instance that
                        ' _Current will hold is still being built.
                        UpdateSetting(ConfigurationKey.FrameworkVersion, WhichFrameworkVersion.v3_5.ToString)
                        ' This assignment gives the same value the re-read below produces from the
                        ' text just stored.
                        _FrameworkVersion = WhichFrameworkVersion.v3_5
                    Else
                        ' Only the file is written here. The field gets v2_0 from the comparison
                        ' chain that follows.
                        UpdateSetting(ConfigurationKey.FrameworkVersion, WhichFrameworkVersion.v2_0.ToString)
                    End If
                End If
                ' The value is read again after the write above. The v2_0 default therefore sets
                ' the field through the branch below. A value matching none of the branches leaves
                ' the field at its zero value, v1_0.
                Dim v As String = GetSetting(ConfigurationKey.FrameworkVersion)
                ' The comparisons use enum names produced by ToString, which is the same text the
                ' FrameworkVersion setter stores.
                If v = WhichFrameworkVersion.v3_5.ToString Then
                    _FrameworkVersion = WhichFrameworkVersion.v3_5
                ElseIf v = WhichFrameworkVersion.v2_0.ToString Then
                    _FrameworkVersion = WhichFrameworkVersion.v2_0
                ElseIf v = WhichFrameworkVersion.v1_1.ToString OrElse _
                    v = WhichFrameworkVersion.v1_0.ToString Then
                    ' A stored v1_0 loads as v1_1, so v1_0 never survives a reload.
                    _FrameworkVersion = WhichFrameworkVersion.v1_1
                End If

                ' An unrecognised compiler string leaves the initializer, DEVENV.
                If Not IsNothing(GetSetting(ConfigurationKey.CompilerValue)) Then
                    ' An exact text match against the two member names. Numeric text such as 0
                    ' matches neither case and leaves DEVENV.
                    Select Case GetSetting(ConfigurationKey.CompilerValue)
                        Case WhichCompilerValue.DEVENV.ToString
                            _CompilerValue = WhichCompilerValue.DEVENV
                        Case WhichCompilerValue.Framework.ToString
                            _CompilerValue = WhichCompilerValue.Framework
                    End Select
                End If

                ' String settings load as Nothing when the key is absent. Their getters substitute
                ' defaults on first read, so an absent key is not written back.
                _ImagePercentSize = GetSetting(ConfigurationKey.ImagePercentSize)
                ' The size and threshold texts stay Nothing when their keys are absent, and their
                ' getters then return the matching Cdf.Constants values.
                _FieldMaxLength = GetSetting(ConfigurationKey.FieldMaxLength)
                _PopupThreshold = GetSetting(ConfigurationKey.PopupThreshold)
                _DefaultDirectory = GetSetting(ConfigurationKey.DefaultDirectory)
                ' If returns its first operand unless that operand is Nothing. So only a missing
                ' key falls back to the initializer, and any stored text replaces it.
                _DefaultDeploymentFolder = If(GetSetting(ConfigurationKey.DefaultDeploymentFolder), _DefaultDeploymentFolder)
                ' Each boolean passes its own current field as the default, so the field
                ' initializer is what a missing or unparseable key yields.
                _GenerateIncrementDecrementButtons = GetBooleanSetting(ConfigurationKey.GenerateIncrementDecrementButtons, _GenerateIncrementDecrementButtons)
                _DefaultSearchAndOneToMany = GetBooleanSetting(ConfigurationKey.DefaultSearchAndOneToMany, _DefaultSearchAndOneToMany)
                ' An absent key leaves Nothing, and the getter then supplies an empty string.
                _DocumentationLevel = GetSetting(ConfigurationKey.DocumentationLevel)
                _EnablePopupForStringFields = GetBooleanSetting(ConfigurationKey.EnablePopupForStringFields, _EnablePopupForStringFields)
                _EnablePopupForImageFields = GetBooleanSetting(ConfigurationKey.EnablePopupForImageFields, _EnablePopupForImageFields)
                _SmoothPanelUpdate = GetBooleanSetting(ConfigurationKey.SmoothPanelUpdate, _SmoothPanelUpdate)
                ' The drop-down filter positions load as raw text. Their getters turn an absent
                ' value into AboveTable.
                _ShowDropDownFilter = GetSetting(ConfigurationKey.ShowDropDownFilter)
                _EditDropDownFilter = GetSetting(ConfigurationKey.EditDropDownFilter)
                _GenerateDateSelector = GetBooleanSetting(ConfigurationKey.GenerateDateSelector, _GenerateDateSelector)
                _ShowSignInStatus = GetBooleanSetting(ConfigurationKey.ShowSignInStatus, _ShowSignInStatus)

                _GenerateLargeListSelector = GetBooleanSetting(ConfigurationKey.GenerateLargeListSelector, _GenerateLargeListSelector)
                _GenerateOnCreate = GetBooleanSetting(ConfigurationKey.GenerateOnCreate, _GenerateOnCreate)
                _GenerateOnRun = GetBooleanSetting(ConfigurationKey.GenerateOnRun, _GenerateOnRun)
                ' The generate and run flags all start True, so only a stored text that
                ' Boolean.Parse reads as False turns one of them off.
                _RunAfterBuild = GetBooleanSetting(ConfigurationKey.RunAfterBuild, _RunAfterBuild)

                ' OverrideReadOnly, BuildDialogAutoClose, UsePreCompilation and RunUsingIIS start
                ' False. Each turns on only when the file holds text that Boolean.Parse reads as
                ' True.
                _OverrideReadOnly = GetBooleanSetting(ConfigurationKey.OverrideReadOnly, _OverrideReadOnly)
                _BuildDialogAutoClose = GetBooleanSetting(ConfigurationKey.BuildDialogAutoClose, _BuildDialogAutoClose)
                _UsePreCompilation = GetBooleanSetting(ConfigurationKey.UsePreCompilation, _UsePreCompilation)
                _RunUsingIIS = GetBooleanSetting(ConfigurationKey.RunUsingIIS, _RunUsingIIS)
                ' An absent key assigns Nothing here, despite the -1 initializer, and the getter
                ' has no fallback, so the property then returns Nothing. The -1 survives only when
                ' no file is read or the load stops before this line.
                _DevelopmentServerPort = GetSetting(ConfigurationKey.DevelopmentServerPort)
                _GenerateStoredProcedures = GetBooleanSetting(ConfigurationKey.GenerateStoredProcedures, _GenerateStoredProcedures)
                _GenerateEntityFramework = GetBooleanSetting(ConfigurationKey.GenerateEntityFramework, _GenerateEntityFramework)
                ' Assigning the field rather than the property keeps loading from rebuilding the
                ' recent list and writing the file.
                _LastOpenApplication = GetSetting(ConfigurationKey.LastOpenApplication)
                _LayoutFileLocation = GetSetting(ConfigurationKey.LayoutFileLocation)
                _ShowLineNumbers = GetBooleanSetting(ConfigurationKey.ShowLineNumbers, _ShowLineNumbers)
                ' The stored machine key text is copied unchanged and is not checked here.
                _MachineKey = GetSetting(ConfigurationKey.MachineKey)
                ' Slots load in stored order. Absent keys give Nothing, which
                ' UpdateRecentApplications later skips.
                _RecentApplication1 = GetSetting(ConfigurationKey.RecentApplication1)
                _RecentApplication2 = GetSetting(ConfigurationKey.RecentApplication2)
                _RecentApplication3 = GetSetting(ConfigurationKey.RecentApplication3)
                _RecentApplication4 = GetSetting(ConfigurationKey.RecentApplication4)
                _RecentApplication5 = GetSetting(ConfigurationKey.RecentApplication5)
                _ShowTableSearchable = GetBooleanSetting(ConfigurationKey.ShowTableSearchable, _ShowTableSearchable)
                _EditTableSearchable = GetBooleanSetting(ConfigurationKey.EditTableSearchable, _EditTableSearchable)
                _EnableColumnSortEdit = GetBooleanSetting(ConfigurationKey.EnableColumnSortEdit, _EnableColumnSortEdit)
                _EnableColumnSortShow = GetBooleanSetting(ConfigurationKey.EnableColumnSortShow, _EnableColumnSortShow)
                _StdPages = GetSetting(ConfigurationKey.StdPages)
                _StoredProcedurePrefix = GetSetting(ConfigurationKey.StoredProcedurePrefix)
                ' An absent theme leaves Nothing, so the first read of Theme scans the available
                ' themes.
                _Theme = GetSetting(ConfigurationKey.Theme)
                _TraceEnabled = GetBooleanSetting(ConfigurationKey.TraceEnabled, _TraceEnabled)
                _TraceGenerations = GetSetting(ConfigurationKey.TraceGenerations)
                ' Window state and geometry load as text. Nothing here checks that the sizes or
                ' positions are numeric.
                _WindowState = GetSetting(ConfigurationKey.WindowState)
                _WindowWidth = GetSetting(ConfigurationKey.WindowWidth)
                _WindowHeight = GetSetting(ConfigurationKey.WindowHeight)
                _WindowLocationX = GetSetting(ConfigurationKey.WindowLocationX)
                _WindowLocationY = GetSetting(ConfigurationKey.WindowLocationY)

                _TraceURL = GetSetting(ConfigurationKey.TraceURL)
                _TrialVersion = GetSetting(ConfigurationKey.TrialVersion)
                ' Each view toggle uses its own initializer as the fallback. AppExplorer,
                ' LivePreview, alphabetical sorting, Toolbox and Configurator start True.
                ' BuildDialog, LayoutSource and SeeAlso start False.
                _ViewAppExplorer = GetBooleanSetting(ConfigurationKey.ViewAppExplorer, _ViewAppExplorer)
                _ViewBuildDialog = GetBooleanSetting(ConfigurationKey.ViewBuildDialog, _ViewBuildDialog)
                _ViewLivePreview = GetBooleanSetting(ConfigurationKey.ViewLivePreview, _ViewLivePreview)
                _SortFieldsAlphabetically = GetBooleanSetting(ConfigurationKey.SortFieldsAlphabetically, _SortFieldsAlphabetically)
                ' Loaded straight into the field, so a stored value that is not an integer is
                ' kept, bypassing the check the setter applies. An absent key replaces the empty
                ' initializer with Nothing.
                _SecurityRolesQty = GetSetting(ConfigurationKey.SecurityRolesQty)
                ' An absent pattern key likewise gives Nothing rather than the empty initializer,
                ' and the getter returns that Nothing unchanged.
                _SecurityRolesSearchPattern = GetSetting(ConfigurationKey.SecurityRolesSearchPattern)
                _SecuritySelectedRolesOnly = GetBooleanSetting(ConfigurationKey.SecuritySelectedRolesOnly, _SecuritySelectedRolesOnly)
                _ViewLayoutSource = GetBooleanSetting(ConfigurationKey.ViewLayoutSource, _ViewLayoutSource)
                _ViewSeeAlso = GetBooleanSetting(ConfigurationKey.ViewSeeAlso, _ViewSeeAlso)
                _ViewToolbox = GetBooleanSetting(ConfigurationKey.ViewToolbox, _ViewToolbox)
                _ViewConfigurator = GetBooleanSetting(ConfigurationKey.ViewConfigurator, _ViewConfigurator)
                ' The literal False matches the field initializer for GenerateMSIInstaller.
                _GenerateMSIInstaller = GetBooleanSetting(ConfigurationKey.GenerateMSIInstaller, False)
                'Presentation settings
                _AutoTypeAhead = GetBooleanSetting(ConfigurationKey.AutoTypeAhead, _AutoTypeAhead)
                ' Absent type-ahead texts stay Nothing, and the getters substitute defaults on
                ' first read.
                _AutoTypeAheadMinChars = GetSetting(ConfigurationKey.AutoTypeAheadMinChars)
                _AutoTypeAheadDelay = GetSetting(ConfigurationKey.AutoTypeAheadDelay)
                _AutoTypeAheadListSize = GetSetting(ConfigurationKey.AutoTypeAheadListSize)
                _AutoTypeAheadSearch = GetSetting(ConfigurationKey.AutoTypeAheadSearch)
                _AutoTypeAheadDisplayFoundText = GetSetting(ConfigurationKey.AutoTypeAheadDisplayFoundText)

                ' The rich-text editor sizes, thresholds and modes are all text here. None of them
                ' is parsed during the load.
                _RTEHTMLEncode = GetSetting(ConfigurationKey.RTEHTMLEncode)
                _RTERecordHeight = GetSetting(ConfigurationKey.RTERecordHeight)
                _RTERecordWidth = GetSetting(ConfigurationKey.RTERecordWidth)

                _RTETableHeight = GetSetting(ConfigurationKey.RTETableHeight)
                _RTETableWidth = GetSetting(ConfigurationKey.RTETableWidth)

                _RTEThreshold = GetSetting(ConfigurationKey.RTEThreshold)
                _RTEHTMLThreshold = GetSetting(ConfigurationKey.RTEHTMLThreshold)

                _RTERecordShowToolbar = GetSetting(ConfigurationKey.RTERecordShowToolbar)
                _RTETableShowToolbar = GetSetting(ConfigurationKey.RTETableShowToolbar)

                _MenuType = GetSetting(ConfigurationKey.MenuType)
                _MenuStyle = GetSetting(ConfigurationKey.MenuStyle)
                _MenuItems = GetSetting(ConfigurationKey.MenuItems)
                ' EncryptURL starts False, so only a stored value that Boolean.Parse reads as True
                ' enables it.
                _EncryptURL = GetBooleanSetting(ConfigurationKey.EncryptURL, _EncryptURL)

                ' Integer.TryParse returns False on a missing key (Nothing). A missing or
                ' unparseable splitter value therefore becomes 0, 0 or 500, not the field
                ' initializers 230 and 756.
                If Integer.TryParse(GetSetting(ConfigurationKey.SplitterDistance1), value) Then
                    _SplitterDistance1 = value
                Else
                    _SplitterDistance1 = 0
                End If
                If Integer.TryParse(GetSetting(ConfigurationKey.SplitterDistance2), value) Then
                    _SplitterDistance2 = value
                Else
                    _SplitterDistance2 = 0
                End If
                If Integer.TryParse(GetSetting(ConfigurationKey.SplitterDistance3), value) Then
                    ' For the third splitter, the failure value 500 equals the field initializer.
                    ' So only for this splitter does a missing key give the same result as no file
                    ' at all.
                    _SplitterDistance3 = value
                Else
                    _SplitterDistance3 = 500
                End If

                ' Unlike the splitters above, a missing or bad value here keeps the field
                ' initializer (632, 684, 263).
                If Integer.TryParse(GetSetting(ConfigurationKey.DirectivesEditorPanelHeight), value) Then
                    ' Example: a stored 700 gives 700, while an absent key or text such as wide
                    ' keeps 632.
                    _DirectivesEditorPanelHeight = value
                End If
                ' value is reused across these parses. TryParse overwrites it with 0 on failure,
                ' but it is only copied on success.
                If Integer.TryParse(GetSetting(ConfigurationKey.DirectivesEditorPanelWidth), value) Then
                    _DirectivesEditorPanelWidth = value
                End If
                If Integer.TryParse(GetSetting(ConfigurationKey.DirectivesEditorSplitterDistance), value) Then
                    _DirectivesEditorSplitterDistance = value
                End If

                ' Both flags use their own initializers as fallbacks: True for the add-record
                ' drop-down, False for the skip-navigation link.
                _AddRecordDropDown = GetBooleanSetting(ConfigurationKey.AddRecordDropDown, _AddRecordDropDown)
                _SkipNavigationLink = GetBooleanSetting(ConfigurationKey.SkipNavigationLink, _SkipNavigationLink)

                ' Table panel style and size load as text. Their getters supply DefaultToTheme and
                ' the table-size constant when the value is absent.
                _EditTablePanelStyle = GetSetting(ConfigurationKey.EditTablePanelStyle)
                _EditTableSize = GetSetting(ConfigurationKey.EditTableSize)
                'Add Record
                _AddRecord = GetBooleanSetting(ConfigurationKey.AddRecord, _AddRecord)

                'Edit Record
                _EditEditRecord = GetBooleanSetting(ConfigurationKey.EditEditRecord, _EditEditRecord)
                _EditDeleteRecord = GetBooleanSetting(ConfigurationKey.EditDeleteRecord, _EditDeleteRecord)
                ' SaveRecord is stored under the SaveButton key, and its setter writes that same
                ' key.
                _SaveRecord = GetBooleanSetting(ConfigurationKey.SaveButton, _SaveRecord)
                _EditRefreshRecord = GetBooleanSetting(ConfigurationKey.EditRefreshRecord, _EditRefreshRecord)
                ' The field is named _EditResetFilters, but the key and the public property are
                ' both EditPanelResetFilters. All three refer to the same setting.
                _EditResetFilters = GetBooleanSetting(ConfigurationKey.EditPanelResetFilters, _EditResetFilters)
                ' The fallback is the matching ShowRecordRow field, which still holds its True
                ' initializer here because the ShowRecordRow keys are read further down. Moving
                ' those reads above this point would make these Edit values fall back to the
                ' loaded Show values instead.
                _EditRecordRowShow = GetBooleanSetting(ConfigurationKey.EditRecordRowShow, _ShowRecordRowShow)
                _EditRecordRowEdit = GetBooleanSetting(ConfigurationKey.EditRecordRowEdit, _ShowRecordRowEdit)
                _EditRecordRowDelete = GetBooleanSetting(ConfigurationKey.EditRecordRowDelete, _ShowRecordRowDelete)

                'Show Record
                _ShowTablePanelStyle = GetSetting(ConfigurationKey.ShowTablePanelStyle)
                _ShowTableSize = GetSetting(ConfigurationKey.ShowTableSize)
                ' Foreign key link modes load as text. Absent values become ShowRecordPage in the
                ' getters.
                _ForeignKeyLinks = GetSetting(ConfigurationKey.ForeignKeyLinks)
                _NewRecord = GetBooleanSetting(ConfigurationKey.NewRecord, _NewRecord)
                _ShowEditRecord = GetBooleanSetting(ConfigurationKey.ShowEditRecord, _ShowEditRecord)
                _CopyRecord = GetBooleanSetting(ConfigurationKey.CopyRecord, _CopyRecord)
                _ShowDeleteRecord = GetBooleanSetting(ConfigurationKey.ShowDeleteRecord, _ShowDeleteRecord)
                _ExportToPDF = GetBooleanSetting(ConfigurationKey.ExportToPDF, _ExportToPDF)
                _ExportToWord = GetBooleanSetting(ConfigurationKey.ExportToWord, _ExportToWord)
                _ExportToExcel = GetBooleanSetting(ConfigurationKey.ExportToExcel, _ExportToExcel)
                _ExportToCSV = GetBooleanSetting(ConfigurationKey.ExportToCSV, _ExportToCSV)
                _Import = GetBooleanSetting(ConfigurationKey.Import, _Import)
                _ShowRefreshRecord = GetBooleanSetting(ConfigurationKey.ShowRefreshRecord, _ShowRefreshRecord)
                _ResetFilters = GetBooleanSetting(ConfigurationKey.ResetFilters, _ResetFilters)
                ' These are read after the EditRecordRow values above, which used these fields'
                ' initial values as their fallbacks.
                _ShowRecordRowShow = GetBooleanSetting(ConfigurationKey.ShowRecordRowShow, _ShowRecordRowShow)
                _ShowRecordRowEdit = GetBooleanSetting(ConfigurationKey.ShowRecordRowEdit, _ShowRecordRowEdit)
                ' ShowRecordRowCopy loads like the other row flags, with its True initializer as
                ' the fallback.
                _ShowRecordRowCopy = GetBooleanSetting(ConfigurationKey.ShowRecordRowCopy, _ShowRecordRowCopy)
                _ShowRecordRowDelete = GetBooleanSetting(ConfigurationKey.ShowRecordRowDelete, _ShowRecordRowDelete)
                _AddRecordPanelStyle = GetSetting(ConfigurationKey.AddRecordPanelStyle)
                ' Detail-table counts are stored as words such as Two, not as numbers, and are not
                ' parsed.
                _AddRecordDetailTablesNum = GetSetting(ConfigurationKey.AddRecordDetailTablesNum)
                _AddRecordSaveNNewButton = GetBooleanSetting(ConfigurationKey.AddRecordSaveNNewButton, _AddRecordSaveNNewButton)
                _EditRecordPanelStyle = GetSetting(ConfigurationKey.EditRecordPanelStyle)
                _EditRecordDetailTablesNum = GetSetting(ConfigurationKey.EditRecordDetailTablesNum)

                _ShowRecordPanelStyle = GetSetting(ConfigurationKey.ShowRecordPanelStyle)
                _ShowRecordDetailTablesNum = GetSetting(ConfigurationKey.ShowRecordDetailTablesNum)

                _ShowRecordEditButton = GetBooleanSetting(ConfigurationKey.ShowRecordEditButton, _ShowRecordEditButton)

                _ShowRecordForeignKeyLinks = GetSetting(ConfigurationKey.ShowRecordForeignKeyLinks)
                _SetLanguageButton = GetBooleanSetting(ConfigurationKey.SetLanguageButton, _SetLanguageButton)
                _PrintButton = GetBooleanSetting(ConfigurationKey.PrintButton, _PrintButton)

                ' MaxGenItem and MinListItems load as text. Their getters substitute Cdf.Constants
                ' values when the value is absent.
                _MaxGenItem = GetSetting(ConfigurationKey.MaxGenItem)
                _AutoTypeAheadWordSeparators = GetSetting(ConfigurationKey.AutoTypeAheadWordSeparators)
                _MinListItems = GetSetting(ConfigurationKey.MinListItems)
                ' Label-on-side and label-on-top are separate booleans. Loading does not reconcile
                ' them, so a file can set both to True.
                _ShowRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.ShowRecordLabelOnSide, _ShowRecordLabelOnSide)
                _ShowRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.ShowRecordLabelOnTop, _ShowRecordLabelOnTop)

                _ShowSelectRecord = GetBooleanSetting(ConfigurationKey.ShowSelectRecord, _ShowSelectRecord)
                _ShowSearchPage = GetBooleanSetting(ConfigurationKey.ShowSearchPage, _ShowSearchPage)
                _ShowTable = GetBooleanSetting(ConfigurationKey.ShowTable, _ShowTable)
                _ShowTableScrolling = GetBooleanSetting(ConfigurationKey.ShowTableScrolling, _ShowTableScrolling)
                _TableInsideTable = GetBooleanSetting(ConfigurationKey.TableInsideTable, _TableInsideTable)
                _AddRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.AddRecordLabelOnSide, _AddRecordLabelOnSide)
                _AddRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.AddRecordLabelOnTop, _AddRecordLabelOnTop)
                _EditRecordLabelOnSide = GetBooleanSetting(ConfigurationKey.EditRecordLabelOnSide, _EditRecordLabelOnSide)
                _EditRecordLabelOnTop = GetBooleanSetting(ConfigurationKey.EditRecordLabelOnTop, _EditRecordLabelOnTop)
                _EditSelectRecord = GetBooleanSetting(ConfigurationKey.EditSelectRecord, _EditSelectRecord)
                _EditSearchPage = GetBooleanSetting(ConfigurationKey.EditSearchPage, _EditSearchPage)
                _EditTableScrolling = GetBooleanSetting(ConfigurationKey.EditTableScrolling, _EditTableScrolling)
                _EditTable = GetBooleanSetting(ConfigurationKey.EditTable, _EditTable)

                ' Of the four page-template flags, only WebReport starts True. The other three
                ' start False.
                _BlankPage = GetBooleanSetting(ConfigurationKey.BlankPage, _BlankPage)
                _PageWithHeaderAndMenu = GetBooleanSetting(ConfigurationKey.PageWithHeaderAndMenu, _PageWithHeaderAndMenu)
                _ScrollingContentPage = GetBooleanSetting(ConfigurationKey.ScrollingContentPage, _ScrollingContentPage)
                _WebReport = GetBooleanSetting(ConfigurationKey.WebReport, _WebReport)

                _ShowTablePanelHeading = GetBooleanSetting(ConfigurationKey.ShowTablePanelHeading, _ShowTablePanelHeading)
                _ShowTableColumnHeadings = GetBooleanSetting(ConfigurationKey.ShowTableColumnHeadings, _ShowTableColumnHeadings)
                _ShowTablePaginationControl = GetBooleanSetting(ConfigurationKey.ShowTablePaginationControl, _ShowTablePaginationControl)

                _EditTablePanelHeading = GetBooleanSetting(ConfigurationKey.EditTablePanelHeading, _EditTablePanelHeading)
                _EditTableColumnHeadings = GetBooleanSetting(ConfigurationKey.EditTableColumnHeadings, _EditTableColumnHeadings)
                _EditTablePaginationControl = GetBooleanSetting(ConfigurationKey.EditTablePaginationControl, _EditTablePaginationControl)

                ' The fields spell Checkbox while the keys spell CheckBox. The key text comes from
                ' the enum, so the field spelling has no effect on the file.
                _EditTableRowSelectionCheckbox = GetBooleanSetting(ConfigurationKey.EditTableRowSelectionCheckBox, _EditTableRowSelectionCheckbox)
                _ShowTableRowSelectionCheckbox = GetBooleanSetting(ConfigurationKey.ShowTableRowSelectionCheckBox, _ShowTableRowSelectionCheckbox)

                ' These are the last reads of the load. A failure anywhere earlier leaves these
                ' three at their True initializers.
                _pageHeader = GetBooleanSetting(ConfigurationKey.PageHeader, _pageHeader)
                _pageFooter = GetBooleanSetting(ConfigurationKey.PageFooter, _pageFooter)
                _MenuControl = GetBooleanSetting(ConfigurationKey.MenuControl, _MenuControl)
            Catch e As Exception
                ' After a load failure, settings read before the failure keep their loaded values
                ' and the rest keep their initializers. GetSetting and HasSetting then report
                ' nothing until UpdateSetting opens the file again.
                _appSettingsEditor = Nothing
            End Try
        Else
            'In order to resolve ID 140 the default value should be the same as registered ones
            If SharedUtils.IsVS2008Installed() Then
                ' This is the same choice the missing-key branch makes, but nothing is written,
                ' because there is no file yet. The key reaches the file only when the
                ' FrameworkVersion setter runs.
                _FrameworkVersion = WhichFrameworkVersion.v3_5
            Else
                _FrameworkVersion = WhichFrameworkVersion.v2_0
            End If

        End If
    End Sub
    ''' <summary>
    ''' Returns False when no file was loaded, as well as when the key is absent.
    ''' </summary>
    Public Function HasSetting(ByVal key As ConfigurationKey) As Boolean
        ' Because an absent editor gives False, a True result also means a file is open.
        If IsNothing(_appSettingsEditor) Then
            Return False
        End If
        ' The lookup uses the enum name, which is the same text the setters write.
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key.ToString)
        If IsNothing(item) Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Function GetSetting(ByVal key As ConfigurationKey) As String
        ' Converts the enum to its name, so both overloads look up the same text.
        Return GetSetting(key.ToString)
    End Function
    ''' <summary>
    ''' Returns Nothing both when no file is loaded and when the key is absent. Callers cannot tell
    ''' these cases apart.
    ''' </summary>
    Private Function GetSetting(ByVal key As String) As String
        If IsNothing(_appSettingsEditor) Then
            Return Nothing
        End If
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(item) Then
            ' A present key with empty text returns that empty text, not Nothing. String fields
            ' loaded from such a key keep it instead of taking their getter default.
            Return item.Value
        Else
            Return Nothing
        End If
    End Function
    Private Function GetBooleanSetting(ByVal key As ConfigurationKey, ByVal defaultVal As Boolean) As Boolean
        Return GetBooleanSetting(key.ToString, defaultVal)
    End Function
    ''' <summary>
    ''' Boolean.Parse accepts True or False in any case, with surrounding whitespace ignored.
    ''' Setters store Value.ToString, which gives True or False. Any other text falls back to
    ''' defaultVal.
    ''' </summary>
    Private Function GetBooleanSetting(ByVal key As String, ByVal defaultVal As Boolean) As Boolean
        If IsNothing(_appSettingsEditor) Then
            ' Without an open file this returns False, not defaultVal.
            Return False
        End If
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key)
        If Not IsNothing(item) Then
            Try
                ' Boolean.Parse throws FormatException on text such as 1, Yes or an empty value.
                ' The empty Catch turns that into the fallback below.
                Return Boolean.Parse(item.Value)
            Catch
            End Try
        End If
        Return defaultVal
    End Function
    ''' <summary>
    ''' This is a per-instance field, so an instance created by ReInitialize starts counting from 0
    ''' again.
    ''' </summary>
    Private _failedToSaveCount As Integer = 0
    ''' <summary>
    ''' Replaces the key's value in the file and saves at once. If the file is missing, it first
    ''' creates an empty appSettings document so the editor has something to open.
    ''' </summary>
    Private Sub UpdateSetting(ByVal key As ConfigurationKey, ByVal value As String)
        ' Checked on every call, not only the first, so a file removed while the designer runs is
        ' written again as an empty appSettings document before the update.
        If Not File.Exists(_filePath) Then
            Try
                Dim s As String
                s = "<?xml version=""1.0"" encoding=""utf-8""?>"
                s &= "<configuration>"
                s &= "<appSettings>"
                s &= "</appSettings>"
                s &= "</configuration>"
                ' The text is a one-line document holding an empty appSettings section inside
                ' configuration.
                SharedUtils.WriteTextFile(_filePath, s, False, True)
            Catch e As Exception
                ' This is raised outside the Try below, so its message is not wrapped a second
                ' time, and the original error is kept as InnerException.
                Throw New Exception("Unable to update Designer setting." & _
                    "  Could not create file: " & _filePath, e)
            End Try
        End If
        ' The editor may be Nothing, either because the file did not exist at startup or because
        ' loading failed. It is opened here lazily so the first write still works.
        If File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            ' If the file is still missing here, the editor stays Nothing. The lookup below then
            ' throws NullReferenceException, which the outer Catch wraps.
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If
        Try
            ' The old item is removed before adding the new one, so a key is never stored twice.
            Dim item As AppSettingsItem = _appSettingsEditor.Item(key.ToString)
            If Not IsNothing(item) Then
                _appSettingsEditor.Remove(item)
            End If
            _appSettingsEditor.Add(key.ToString, value)
            Try
                ' Each call saves the whole document, so every setter call is one full file write.
                _appSettingsEditor.Save()
                ' The counter resets on any successful save, so only consecutive failures count
                ' toward the limit.
                _failedToSaveCount = 0
            Catch ex As Exception
                _failedToSaveCount += 1
                If (_failedToSaveCount > 4) Then
                    ' The counter is reset before throwing, so the next cycle starts fresh.
                    ' Failures six to nine are swallowed again, and the tenth throws.
                    _failedToSaveCount = 0
                    Dim errorStr As String = "failed to save the file " & _appSettingsEditor.FilePath & System.Environment.NewLine
                    ' This throw is caught by the outer Catch below and wrapped again, so callers
                    ' see one exception whose message carries both texts. Example: four failed
                    ' saves in a row are swallowed and the new value stays only in memory. The
                    ' fifth failure throws and resets the count.
                    Throw New Exception(errorStr + ex.Message)
                End If
            End Try
        Catch e As Exception
            ' The rethrown exception carries only the message text. The original exception object
            ' is not attached as InnerException.
            Dim preText As String = "GalvaVik Designer has encountered a system error while trying to"
            preText = preText & " update a value in the Designer.config file."
            preText = preText & " The message reported by the system is: "
            Throw New Exception(preText + e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the file even when the key was not present.
    ''' </summary>
    Private Sub DeleteSetting(ByVal key As String)
        ' Unlike UpdateSetting, this does not create a missing file. With no file and no editor,
        ' the lookup below throws NullReferenceException. The only caller here is the constructor,
        ' whose empty Catch swallows it.
        If File.Exists(_filePath) AndAlso IsNothing(_appSettingsEditor) Then
            _appSettingsEditor = New AppSettingsEditor(_filePath)
        End If
        ' ToString on a String returns the same text, so the key is used exactly as passed.
        Dim item As AppSettingsItem = _appSettingsEditor.Item(key.ToString)
        If Not IsNothing(item) Then
            _appSettingsEditor.Remove(item)
        End If
        ' Save runs with no Try here, so a failure goes straight to the caller and does not change
        ' _failedToSaveCount.
        _appSettingsEditor.Save()
    End Sub

    ''' <summary>
    ''' Keeps a five-slot most-recently-opened list with the last opened folder in slot 1. Example:
    ''' with A,B,C,D,E stored, opening C gives C,A,B,D,E. Opening a new folder F instead gives
    ''' F,A,B,C,D, and E falls off. Stored folders that no longer exist on disk are dropped, and the
    ''' rest move up.
    ''' </summary>
    Private Sub UpdateRecentApplications()
        ' A Nothing LastOpenApplication leaves the list untouched and writes nothing.
        If Not IsNothing(_LastOpenApplication) Then
            If _LastOpenApplication.Length = 0 Then
                Return
            End If
            ' A folder that does not exist is not added to the list, although LastOpenApplication
            ' itself has already been saved.
            If Not Directory.Exists(_LastOpenApplication) Then
                Return
            End If
            ' The upper-cased copy is used only for comparisons and is never stored.
            Dim newAppFolder As String = _LastOpenApplication.ToUpperInvariant
            ' If the folder is already in slot 1, nothing changes and nothing is written.
            ' Comparison ignores case through ToUpperInvariant, so C:\App and c:\app count as the
            ' same folder.
            If IsNothing(_RecentApplication1) OrElse _
                newAppFolder <> _RecentApplication1.ToUpperInvariant Then
                ' Collects up to five surviving older entries, excluding the new folder, and keeps
                ' their order. Null and empty slots are skipped because Directory.Exists returns
                ' False for them.
                Dim lst As New ArrayList
                If Not IsNothing(_RecentApplication1) AndAlso _
                    _RecentApplication1.ToUpperInvariant <> newAppFolder AndAlso _
                    Directory.Exists(_RecentApplication1) Then
                    ' Each surviving entry keeps its original casing when it moves to a lower
                    ' slot.
                    lst.Add(_RecentApplication1)
                End If
                If Not IsNothing(_RecentApplication2) AndAlso _
                    _RecentApplication2.ToUpperInvariant <> newAppFolder AndAlso _
                    Directory.Exists(_RecentApplication2) Then
                    lst.Add(_RecentApplication2)
                End If
                If Not IsNothing(_RecentApplication3) AndAlso _
                    _RecentApplication3.ToUpperInvariant <> newAppFolder AndAlso _
                    Directory.Exists(_RecentApplication3) Then
                    lst.Add(_RecentApplication3)
                End If
                If Not IsNothing(_RecentApplication4) AndAlso _
                    _RecentApplication4.ToUpperInvariant <> newAppFolder AndAlso _
                    Directory.Exists(_RecentApplication4) Then
                    lst.Add(_RecentApplication4)
                End If
                If Not IsNothing(_RecentApplication5) AndAlso _
                    _RecentApplication5.ToUpperInvariant <> newAppFolder AndAlso _
                    Directory.Exists(_RecentApplication5) Then
                    lst.Add(_RecentApplication5)
                End If
                ' All slots are cleared first. Slots that the surviving list does not reach are
                ' then saved as empty strings rather than keeping stale paths.
                _RecentApplication1 = ""
                _RecentApplication2 = ""
                _RecentApplication3 = ""
                _RecentApplication4 = ""
                _RecentApplication5 = ""

                ' Slot 1 keeps the original casing of the path. Only the comparisons use the
                ' upper-cased copy.
                _RecentApplication1 = _LastOpenApplication
                ' lst holds five entries only when the new folder matched none of the old slots.
                ' The fifth entry is then not copied anywhere.
                If lst.Count > 0 Then
                    _RecentApplication2 = CType(lst(0), String)
                End If
                If lst.Count > 1 Then
                    _RecentApplication3 = CType(lst(1), String)
                End If
                If lst.Count > 2 Then
                    _RecentApplication4 = CType(lst(2), String)
                End If
                If lst.Count > 3 Then
                    _RecentApplication5 = CType(lst(3), String)
                End If
                ' Each call saves the whole file, so one MRU update writes the file five times. A
                ' failure partway leaves the earlier slots already saved.
                UpdateSetting(ConfigurationKey.RecentApplication1, _RecentApplication1)
                UpdateSetting(ConfigurationKey.RecentApplication2, _RecentApplication2)
                UpdateSetting(ConfigurationKey.RecentApplication3, _RecentApplication3)
                UpdateSetting(ConfigurationKey.RecentApplication4, _RecentApplication4)
                UpdateSetting(ConfigurationKey.RecentApplication5, _RecentApplication5)


            End If
        End If
    End Sub

    ''' <summary>
    ''' Matching is case-sensitive. A string that matches neither name falls through to the
    ''' function's default return, which is the enum's zero value, Framework. Example: devenv in
    ''' lower case returns Framework.
    ''' </summary>
    Public Shared Function GetCompilerCode(ByVal cl As String) As WhichCompilerValue
        Select Case cl
            Case WhichCompilerValue.DEVENV.ToString
                Return WhichCompilerValue.DEVENV
            Case WhichCompilerValue.Framework.ToString
                Return WhichCompilerValue.Framework
        End Select
    End Function

    ''' <summary>
    ''' Returns the same text that CompilerValue stores, so the result round-trips through the
    ''' constructor's Select.
    ''' </summary>
    Public Shared Function GetCompilerString(ByVal cl As WhichCompilerValue) As String
        ' Example: an out-of-range value such as CType(7, WhichCompilerValue) reaches Case Else
        ' and returns an empty string, which the constructor's Select would leave unmatched.
        Select Case cl
            Case WhichCompilerValue.DEVENV
                Return WhichCompilerValue.DEVENV.ToString
            Case WhichCompilerValue.Framework
                Return WhichCompilerValue.Framework.ToString
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The literals equal the enum member names written by the CodeLanguage setter, so Enum.Parse
    ''' in the constructor accepts them.
    ''' </summary>
    Public Shared Function GetCodeLanguageString(ByVal cl As CodeLanguage) As String
        ' Only VB and CSharp are mapped. Any other CodeLanguage value gives an empty string, which
        ' the constructor's length check skips on reload.
        Select Case cl
            Case CodeLanguage.VB
                Return "VB"
            Case CodeLanguage.CSharp
                Return "CSharp"
            Case Else
                Return ""
        End Select
    End Function


    ''' <summary>
    ''' The literals equal the enum names that the FrameworkVersion setter stores and the
    ''' constructor compares against.
    ''' </summary>
    Public Shared Function GetFrameworkString(ByVal fw As WhichFrameworkVersion) As String
        ' For each defined member this returns the same text as ToString. Case Else covers
        ' undefined numeric values.
        Select Case fw
            Case WhichFrameworkVersion.v1_0
                Return "v1_0"
            Case WhichFrameworkVersion.v1_1
                Return "v1_1"
            Case WhichFrameworkVersion.v2_0
                Return "v2_0"
            Case WhichFrameworkVersion.v3_5
                Return "v3_5"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The activation URL getters have no fallback, so Nothing is returned when the key was never
    ''' stored.
    ''' </summary>
    Private _ActivateURL As String
    Public Property ActivateURL() As String
        Get
            Return _ActivateURL
        End Get
        Set(ByVal Value As String)
            ' The field is set before the write. If UpdateSetting throws, the in-memory value has
            ' still changed. Every persisting setter in this class uses this order.
            _ActivateURL = Value
            UpdateSetting(ConfigurationKey.ActivateURL, Value)
        End Set
    End Property
    Private _ActivateOfflineURL As String
    Public Property ActivateOfflineURL() As String
        Get
            Return _ActivateOfflineURL
        End Get
        Set(ByVal Value As String)
            _ActivateOfflineURL = Value
            UpdateSetting(ConfigurationKey.ActivateOfflineURL, Value)
        End Set
    End Property
    Private _ActivateTrialURL As String
    Public Property ActivateTrialURL() As String
        Get
            Return _ActivateTrialURL
        End Get
        Set(ByVal Value As String)
            _ActivateTrialURL = Value
            UpdateSetting(ConfigurationKey.ActivateTrialURL, Value)
        End Set
    End Property

    ''' <summary>
    ''' False is both the initializer and the load fallback, so the filter is off until the file
    ''' records True.
    ''' </summary>
    Private _ShowCategoryFilter As Boolean = False
    Public Property ShowCategoryFilter() As Boolean
        Get
            Return _ShowCategoryFilter
        End Get
        Set(ByVal Value As Boolean)
            _ShowCategoryFilter = Value
            UpdateSetting(ConfigurationKey.ShowCategoryFilter, Value.ToString)
        End Set
    End Property

    Private _EditCategoryFilter As Boolean = False
    Public Property EditCategoryFilter() As Boolean
        Get
            Return _EditCategoryFilter
        End Get
        Set(ByVal Value As Boolean)
            _EditCategoryFilter = Value
            UpdateSetting(ConfigurationKey.EditCategoryFilter, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' CSharp is what remains when the stored language is absent, unparseable or cased differently
    ''' from a member name.
    ''' </summary>
    Private _CodeLanguage As CodeLanguage = CodeLanguage.CSharp
    Public Property CodeLanguage() As CodeLanguage
        Get
            Return _CodeLanguage
        End Get
        Set(ByVal Value As CodeLanguage)
            _CodeLanguage = Value
            ' Value.ToString gives the member name for defined members and the number for
            ' undefined ones. Enum.Parse accepts both on reload.
            UpdateSetting(ConfigurationKey.CodeLanguage, Value.ToString)
        End Set
    End Property
    Private _CreateStdPagesOnLink As Boolean = True
    Public Property CreateStdPagesOnLink() As Boolean
        Get
            Return _CreateStdPagesOnLink
        End Get
        Set(ByVal Value As Boolean)
            _CreateStdPagesOnLink = Value
            UpdateSetting(ConfigurationKey.CreateStdPagesOnLink, Value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' MSAccess is the initializer and also what loading forces when the key is absent.
    ''' </summary>
    Private _DatabaseType As WhichDatabaseTypeValue = WhichDatabaseTypeValue.MSAccess
    Public Property DatabaseType() As WhichDatabaseTypeValue
        Get
            If IsNothing(_DatabaseType) Then
                _DatabaseType = WhichDatabaseTypeValue.MSAccess
            End If
            Return _DatabaseType
        End Get
        Set(ByVal Value As WhichDatabaseTypeValue)
            _DatabaseType = Value
            ' Stores the member name, which the constructor maps back through its IsDefined check.
            UpdateSetting(ConfigurationKey.DatabaseType, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True is the initializer and also what an unparseable stored value is restored to at load.
    ''' </summary>
    Private _AutoPopulateADConnectionStrings As Boolean = True
    Public Property AutoPopulateADConnectionStrings() As Boolean
        Get
            Return _AutoPopulateADConnectionStrings
        End Get
        Set(ByVal value As Boolean)
            _AutoPopulateADConnectionStrings = value
            UpdateSetting(ConfigurationKey.AutoPopulateADConnectionStrings, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Three values matter for this field: 566 before any load or with no key, 516 for unparseable
    ''' text, and the stored integer otherwise.
    ''' </summary>
    Private _AppWizardHeight As Integer = 566
    Public Property AppWizardHeight() As Integer
        Get
            Return _AppWizardHeight
        End Get
        Set(ByVal value As Integer)
            _AppWizardHeight = value
            UpdateSetting(ConfigurationKey.AppWizardHeight, value.ToString)
        End Set
    End Property

    Private _AppWizardWidth As Integer = 1003
    Public Property AppWizardWidth() As Integer
        Get
            Return _AppWizardWidth
        End Get
        Set(ByVal value As Integer)
            _AppWizardWidth = value
            UpdateSetting(ConfigurationKey.AppWizardWidth, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Example: with the key absent, DefaultDirectory reads as C:\ and nothing is saved. A stored
    ''' empty value reads as empty, because only Nothing triggers the default.
    ''' </summary>
    Private _DefaultDirectory As String
    Public Property DefaultDirectory() As String
        Get
            ' The default is applied on first read and kept in memory only. The file gets the key
            ' only once the setter runs. The other string getters with Nothing checks behave the
            ' same way.
            If IsNothing(_DefaultDirectory) Then
                _DefaultDirectory = "C:\"
            End If
            Return _DefaultDirectory
        End Get
        Set(ByVal value As String)
            _DefaultDirectory = value
            UpdateSetting(ConfigurationKey.DefaultDirectory, value)
        End Set
    End Property

    Private _DefaultSearchAndOneToMany As Boolean = True
    Public Property DefaultSearchAndOneToMany() As Boolean
        Get
            Return _DefaultSearchAndOneToMany
        End Get
        Set(ByVal value As Boolean)
            _DefaultSearchAndOneToMany = value
            UpdateSetting(ConfigurationKey.DefaultSearchAndOneToMany, value.ToString)
        End Set
    End Property

    Private _DocumentationLevel As String
    Public Property DocumentationLevel() As String
        Get
            If IsNothing(_DocumentationLevel) Then
                'Note: given change request 1650, 
                ' the Optimization level so it's like old web site, was changed to null to avoid users using higher optimization level
                ' could get confused when problems were raised and tested in the website environment
                _DocumentationLevel = ""
            End If
            Return _DocumentationLevel
        End Get
        Set(ByVal value As String)
            _DocumentationLevel = value
            ' Passing Nothing sets the field, and then value.ToString throws
            ' NullReferenceException before UpdateSetting, so nothing is saved. The next read then
            ' returns an empty string.
            UpdateSetting(ConfigurationKey.DocumentationLevel, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True by default, so the generated pages show sign-in status unless the file records False.
    ''' </summary>
    Private _ShowSignInStatus As Boolean = True
    Public Property ShowSignInStatus() As Boolean
        Get
            Return _ShowSignInStatus
        End Get
        Set(ByVal value As Boolean)
            _ShowSignInStatus = value
            UpdateSetting(ConfigurationKey.ShowSignInStatus, value.ToString)
        End Set
    End Property

    Private _GenerateDateSelector As Boolean = True
    Public Property GenerateDateSelector() As Boolean
        Get
            Return _GenerateDateSelector
        End Get
        Set(ByVal value As Boolean)
            _GenerateDateSelector = value
            UpdateSetting(ConfigurationKey.GenerateDateSelector, value.ToString)
        End Set
    End Property

    Private _GenerateLargeListSelector As Boolean = True
    Public Property GenerateLargeListSelector() As Boolean
        Get
            Return _GenerateLargeListSelector
        End Get
        Set(ByVal value As Boolean)
            _GenerateLargeListSelector = value
            UpdateSetting(ConfigurationKey.GenerateLargeListSelector, value.ToString)
        End Set
    End Property
    Private _GenerateOnCreate As Boolean = True
    Public Property GenerateOnCreate() As Boolean
        Get
            Return _GenerateOnCreate
        End Get
        Set(ByVal value As Boolean)
            _GenerateOnCreate = value
            UpdateSetting(ConfigurationKey.GenerateOnCreate, value.ToString)
        End Set
    End Property
    Private _GenerateOnRun As Boolean = True
    Public Property GenerateOnRun() As Boolean
        Get
            Return _GenerateOnRun
        End Get
        Set(ByVal value As Boolean)
            _GenerateOnRun = value
            UpdateSetting(ConfigurationKey.GenerateOnRun, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' True by default, and loaded with that initializer as the fallback.
    ''' </summary>
    Private _RunAfterBuild As Boolean = True
    Public Property RunAfterBuild() As Boolean
        Get
            Return _RunAfterBuild
        End Get
        Set(ByVal value As Boolean)
            _RunAfterBuild = value
            UpdateSetting(ConfigurationKey.RunAfterBuild, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' False by default, and loaded with that initializer as the fallback.
    ''' </summary>
    Private _OverrideReadOnly As Boolean = False
    Public Property OverrideReadOnly() As Boolean
        Get
            Return _OverrideReadOnly
        End Get
        Set(ByVal value As Boolean)
            _OverrideReadOnly = value
            UpdateSetting(ConfigurationKey.OverrideReadOnly, value.ToString)
        End Set
    End Property

    Private _BuildDialogAutoClose As Boolean = False
    Public Property BuildDialogAutoClose() As Boolean
        Get
            Return _BuildDialogAutoClose
        End Get
        Set(ByVal value As Boolean)
            _BuildDialogAutoClose = value
            UpdateSetting(ConfigurationKey.BuildDialogAutoClose, value.ToString)
        End Set
    End Property


    Private _UsePreCompilation As Boolean = False
    Public Property UsePreCompilation() As Boolean
        Get
            Return _UsePreCompilation
        End Get
        Set(ByVal value As Boolean)
            _UsePreCompilation = value
            UpdateSetting(ConfigurationKey.UsePreCompilation, value.ToString)
        End Set
    End Property

    Private _RunUsingIIS As Boolean = False
    Public Property RunUsingIIS() As Boolean
        Get
            Return _RunUsingIIS
        End Get
        Set(ByVal value As Boolean)
            _RunUsingIIS = value
            UpdateSetting(ConfigurationKey.RunUsingIIS, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The -1 text survives only when no file is read or the load stops before the port key,
    ''' because an absent key loads as Nothing.
    ''' </summary>
    Private _DevelopmentServerPort As String = "-1"
    Public Property DevelopmentServerPort() As String
        Get
            Return _DevelopmentServerPort
        End Get
        Set(ByVal value As String)
            _DevelopmentServerPort = value
            UpdateSetting(ConfigurationKey.DevelopmentServerPort, value)
        End Set
    End Property

    ''' <summary>
    ''' There is no initializer, so the field starts at v1_0. The constructor assigns it on every
    ''' path except a stored value that matches no branch, or a load failure before the version
    ''' block.
    ''' </summary>
    Private _FrameworkVersion As WhichFrameworkVersion
    Public Property FrameworkVersion() As WhichFrameworkVersion
        Get
            Return _FrameworkVersion
        End Get
        Set(ByVal value As WhichFrameworkVersion)
            ' Compares against the old value before overwriting it. Only a real change clears
            ' AspnetRegistrationChecked, so the check runs again for the new version.
            If Not (_FrameworkVersion = value) Then
                _AspnetRegistrationChecked = False
            End If
            ' Example: changing v2_0 to v3_5 clears AspnetRegistrationChecked. Setting v3_5 again
            ' leaves the flag as it was.
            _FrameworkVersion = value
            UpdateSetting(ConfigurationKey.FrameworkVersion, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' DEVENV is the initializer and survives any stored text other than the two exact member
    ''' names.
    ''' </summary>
    Private _CompilerValue As WhichCompilerValue = WhichCompilerValue.DEVENV
    Public Property CompilerValue() As WhichCompilerValue
        Get
            Return _CompilerValue
        End Get
        Set(ByVal value As WhichCompilerValue)
            _CompilerValue = value
            UpdateSetting(ConfigurationKey.CompilerValue, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 230 holds only before any load. A file with a missing or unparseable key gives 0, and
    ''' otherwise the stored number is used.
    ''' </summary>
    Private _SplitterDistance1 As Integer = 230
    Public Property SplitterDistance1() As Integer
        Get
            Return _SplitterDistance1
        End Get
        Set(ByVal value As Integer)
            _SplitterDistance1 = value
            UpdateSetting(ConfigurationKey.SplitterDistance1, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' 756 holds only before any load. A missing or unparseable key gives 0, as it does for the
    ''' first splitter.
    ''' </summary>
    Private _SplitterDistance2 As Integer = 756
    Public Property SplitterDistance2() As Integer
        Get
            Return _SplitterDistance2
        End Get
        Set(ByVal value As Integer)
            _SplitterDistance2 = value
            UpdateSetting(ConfigurationKey.SplitterDistance2, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 263 survives a missing or unparseable key, because the load assigns only on a successful
    ''' parse.
    ''' </summary>
    Private _DirectivesEditorSplitterDistance As Integer = 263
    Public Property DirectivesEditorSplitterDistance() As Integer
        Get
            Return _DirectivesEditorSplitterDistance
        End Get
        Set(ByVal value As Integer)
            _DirectivesEditorSplitterDistance = value
            UpdateSetting(ConfigurationKey.DirectivesEditorSplitterDistance, value.ToString)
        End Set
    End Property

    Private _DirectivesEditorPanelHeight As Integer = 632
    Public Property DirectivesEditorPanelHeight() As Integer
        Get
            Return _DirectivesEditorPanelHeight
        End Get
        Set(ByVal value As Integer)
            _DirectivesEditorPanelHeight = value
            UpdateSetting(ConfigurationKey.DirectivesEditorPanelHeight, value.ToString)
        End Set
    End Property

    Private _DirectivesEditorPanelWidth As Integer = 684
    Public Property DirectivesEditorPanelWidth() As Integer
        Get
            Return _DirectivesEditorPanelWidth
        End Get
        Set(ByVal value As Integer)
            _DirectivesEditorPanelWidth = value
            UpdateSetting(ConfigurationKey.DirectivesEditorPanelWidth, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' 500 is used both before any load and when the key is missing or unparseable.
    ''' </summary>
    Private _SplitterDistance3 As Integer = 500
    Public Property SplitterDistance3() As Integer
        Get
            Return _SplitterDistance3
        End Get
        Set(ByVal value As Integer)
            _SplitterDistance3 = value
            UpdateSetting(ConfigurationKey.SplitterDistance3, value.ToString)
        End Set
    End Property

    Private _GenerateStoredProcedures As Boolean = True
    Public Property GenerateStoredProcedures() As Boolean
        Get
            Return _GenerateStoredProcedures
        End Get
        Set(ByVal value As Boolean)
            _GenerateStoredProcedures = value
            UpdateSetting(ConfigurationKey.GenerateStoredProcedures, value.ToString)
        End Set
    End Property

    Private _GenerateEntityFramework As Boolean = True
    Public Property GenerateEntityFramework() As Boolean
        Get
            Return _GenerateEntityFramework
        End Get
        Set(ByVal value As Boolean)
            _GenerateEntityFramework = value
            UpdateSetting(ConfigurationKey.GenerateEntityFramework, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The getter turns Nothing into an empty string in memory only, which UpdateRecentApplications
    ''' treats as nothing to record.
    ''' </summary>
    Private _LastOpenApplication As String
    Public Property LastOpenApplication() As String
        Get
            If IsNothing(_LastOpenApplication) Then
                _LastOpenApplication = ""
            End If
            Return _LastOpenApplication
        End Get
        Set(ByVal value As String)
            ' The field must be assigned before UpdateRecentApplications runs, because that method
            ' reads _LastOpenApplication rather than the value passed in.
            _LastOpenApplication = value
            ' If this write throws, UpdateRecentApplications is skipped and the recent list is
            ' left as it was.
            UpdateSetting(ConfigurationKey.LastOpenApplication, value)
            ' A single assignment can therefore save the file up to six times: once above and five
            ' times when the list changes.
            UpdateRecentApplications()
        End Set
    End Property

    Private _LayoutFileLocation As String
    Public Property LayoutFileLocation() As String
        Get
            If IsNothing(_LayoutFileLocation) Then
                _LayoutFileLocation = ""
            End If
            Return _LayoutFileLocation
        End Get
        Set(ByVal value As String)
            ' The placeholder text shown in the editor is stored as empty, so it is never saved as
            ' a real location.
            If value = "<Table Name>" Then
                ' The match is against the literal placeholder text. Anything else, including an
                ' empty string, is stored unchanged.
                value = ""
            End If
            _LayoutFileLocation = value
            UpdateSetting(ConfigurationKey.LayoutFileLocation, value)
        End Set
    End Property

    Private _ShowLineNumbers As Boolean = False
    Public Property ShowLineNumbers() As Boolean
        Get
            Return _ShowLineNumbers
        End Get
        Set(ByVal value As Boolean)
            _ShowLineNumbers = value
            UpdateSetting(ConfigurationKey.ShowLineNumbers, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The getter's empty-string fallback is never written, so the file lacks this key until the
    ''' setter runs.
    ''' </summary>
    Private _MachineKey As String
    Public Property MachineKey() As String
        Get
            If IsNothing(_MachineKey) Then
                _MachineKey = ""
            End If
            Return _MachineKey
        End Get
        Set(ByVal value As String)
            _MachineKey = value
            UpdateSetting(ConfigurationKey.MachineKey, value)
        End Set
    End Property

    Private _RecentApplication1 As String
    ''' <summary>
    ''' The RecentApplication setters change memory only. The file is written solely by
    ''' UpdateRecentApplications.
    ''' </summary>
    Public Property RecentApplication1() As String
        Get
            Return _RecentApplication1
        End Get
        Set(ByVal value As String)
            _RecentApplication1 = value
        End Set
    End Property
    ''' <summary>
    ''' Slots 2 to 5 follow the same memory-only pattern. Values assigned through these setters
    ''' reach the file only if a later LastOpenApplication change rebuilds the list from them.
    ''' </summary>
    Private _RecentApplication2 As String
    Public Property RecentApplication2() As String
        Get
            Return _RecentApplication2
        End Get
        Set(ByVal value As String)
            _RecentApplication2 = value
        End Set
    End Property
    Private _RecentApplication3 As String
    Public Property RecentApplication3() As String
        Get
            Return _RecentApplication3
        End Get
        Set(ByVal value As String)
            _RecentApplication3 = value
        End Set
    End Property
    Private _RecentApplication4 As String
    Public Property RecentApplication4() As String
        Get
            Return _RecentApplication4
        End Get
        Set(ByVal value As String)
            _RecentApplication4 = value
        End Set
    End Property
    Private _RecentApplication5 As String
    Public Property RecentApplication5() As String
        Get
            Return _RecentApplication5
        End Get
        Set(ByVal value As String)
            _RecentApplication5 = value
        End Set
    End Property

    Private _ShowTableSearchable As Boolean = True
    Public Property ShowTableSearchable() As Boolean
        Get
            Return _ShowTableSearchable
        End Get
        Set(ByVal value As Boolean)
            _ShowTableSearchable = value
            UpdateSetting(ConfigurationKey.ShowTableSearchable, value.ToString)
        End Set
    End Property
    Private _EditTableSearchable As Boolean = True
    Public Property EditTableSearchable() As Boolean
        Get
            Return _EditTableSearchable
        End Get
        Set(ByVal value As Boolean)
            _EditTableSearchable = value
            UpdateSetting(ConfigurationKey.EditTableSearchable, value.ToString)
        End Set
    End Property
    Private _EnableColumnSortEdit As Boolean = True
    Public Property EnableColumnSortEdit() As Boolean
        Get
            Return _EnableColumnSortEdit
        End Get
        Set(ByVal value As Boolean)
            _EnableColumnSortEdit = value
            UpdateSetting(ConfigurationKey.EnableColumnSortEdit, value.ToString)
        End Set
    End Property

    Private _EnableColumnSortShow As Boolean = True
    Public Property EnableColumnSortShow() As Boolean
        Get
            Return _EnableColumnSortShow
        End Get
        Set(ByVal value As Boolean)
            _EnableColumnSortShow = value
            UpdateSetting(ConfigurationKey.EnableColumnSortShow, value.ToString)
        End Set
    End Property

    Private _StdPages As String
    Public Property StdPages() As String
        Get
            If IsNothing(_StdPages) Then
                ' This comma-separated list is the value returned until the user saves one of
                ' their own.
                _StdPages = "AR,ET,ER,VR,VT"
            End If
            Return _StdPages
        End Get
        Set(ByVal Value As String)
            _StdPages = Value
            UpdateSetting(ConfigurationKey.StdPages, Value)
        End Set
    End Property

    Private _StoredProcedurePrefix As String
    Public Property StoredProcedurePrefix() As String
        Get
            If IsNothing(_StoredProcedurePrefix) Then
                ' p is returned until a prefix is saved, and it is not written to the file by the
                ' getter.
                _StoredProcedurePrefix = "p"
            End If
            Return _StoredProcedurePrefix
        End Get
        Set(ByVal Value As String)
            _StoredProcedurePrefix = Value
            UpdateSetting(ConfigurationKey.StoredProcedurePrefix, Value)
        End Set
    End Property
    Private _Theme As String
    Public Property Theme() As String
        Get
            ' Prefers a theme named Kilimanjaro, compared without regard to case, and otherwise
            ' takes the first listed theme. Example: with themes A, B and Kilimanjaro it picks
            ' Kilimanjaro; with A and B it picks A. With no themes the field stays Nothing, and
            ' the list is scanned again on the next read.
            If IsNothing(_Theme) Then
                Dim themeProps As ThemeProperties
                ' GetAvailableThemes is called with an empty argument on every read for as long as
                ' no theme is set.
                For Each themeProps In SharedUtils.GetAvailableThemes("")
                    ' Both names pass through StringUtils.InvariantUCase before the comparison.
                    If StringUtils.InvariantUCase(themeProps.ThemeName) = StringUtils.InvariantUCase(SharedUtils.DefaultTheme) Then
                        _Theme = themeProps.ThemeName
                        Exit For
                    Else
                        If _Theme Is Nothing OrElse _Theme.Trim() = "" Then
                            _Theme = themeProps.ThemeName
                        End If
                    End If
                Next
            End If
            Return _Theme
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing saves through UpdateSetting and makes the next read scan the
            ' themes again.
            _Theme = Value
            UpdateSetting(ConfigurationKey.Theme, Value)
        End Set
    End Property


    Private _TraceEnabled As Boolean = False
    Public Property TraceEnabled() As Boolean
        Get
            Return _TraceEnabled
        End Get
        Set(ByVal Value As Boolean)
            _TraceEnabled = Value
            UpdateSetting(ConfigurationKey.TraceEnabled, Value.ToString)
        End Set
    End Property
    Private _TraceGenerations As String
    Public Property TraceGenerations() As String
        Get
            If IsNothing(_TraceGenerations) Then
                ' The default is the text 0, not a number, and it stays in memory until the setter
                ' runs.
                _TraceGenerations = "0"
            End If
            Return _TraceGenerations
        End Get
        Set(ByVal Value As String)
            _TraceGenerations = Value
            UpdateSetting(ConfigurationKey.TraceGenerations, Value)
        End Set
    End Property

    Private _ViewAppExplorer As Boolean = True
    Public Property ViewAppExplorer() As Boolean
        Get
            Return _ViewAppExplorer
        End Get
        Set(ByVal value As Boolean)
            _ViewAppExplorer = value
            UpdateSetting(ConfigurationKey.ViewAppExplorer, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' False by default, so the build dialog view is off until the file records True.
    ''' </summary>
    Private _ViewBuildDialog As Boolean = False
    Public Property ViewBuildDialog() As Boolean
        Get
            Return _ViewBuildDialog
        End Get
        Set(ByVal value As Boolean)
            _ViewBuildDialog = value
            UpdateSetting(ConfigurationKey.ViewBuildDialog, value.ToString)
        End Set
    End Property

    Private _ViewLivePreview As Boolean = True
    Public Property ViewLivePreview() As Boolean
        Get
            Return _ViewLivePreview
        End Get
        Set(ByVal value As Boolean)
            _ViewLivePreview = value
            UpdateSetting(ConfigurationKey.ViewLivePreview, value.ToString)
        End Set
    End Property

    Private _SortFieldsAlphabetically As Boolean = True
    Public Property SortFieldsAlphabetically() As Boolean
        Get
            Return _SortFieldsAlphabetically
        End Get
        Set(ByVal value As Boolean)
            _SortFieldsAlphabetically = value
            UpdateSetting(ConfigurationKey.SortFieldsAlphabetically, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The empty initializer applies only when no file is read. A file without the key makes the
    ''' field Nothing.
    ''' </summary>
    Private _SecurityRolesSearchPattern As String = ""
    Public Property SecurityRolesSearchPattern() As String
        Get
            Return _SecurityRolesSearchPattern
        End Get
        Set(ByVal value As String)
            _SecurityRolesSearchPattern = value
            UpdateSetting(ConfigurationKey.SecurityRolesSearchPattern, value)
        End Set
    End Property


    Private _SecuritySelectedRolesOnly As Boolean = True
    Public Property SecuritySelectedRolesOnly() As Boolean
        Get
            Return _SecuritySelectedRolesOnly
        End Get
        Set(ByVal value As Boolean)
            _SecuritySelectedRolesOnly = value
            UpdateSetting(ConfigurationKey.SecuritySelectedRolesOnly, value.ToString)
        End Set
    End Property

    Private _SecurityRolesQty As String = ""
    Public Property SecurityRolesQty() As String
        Get
            Return _SecurityRolesQty
        End Get
        Set(ByVal value As String)
            ' Text that is not an integer is ignored silently and neither stored nor saved. Text
            ' that does parse is stored as given, including any surrounding spaces that TryParse
            ' accepts, such as " 12".
            Dim intValue As Integer
            ' Out-of-range text such as 3000000000 also fails Int32.TryParse and is dropped, and
            ' so is Nothing, leaving the previous value in place.
            If Int32.TryParse(value, intValue) Then
                _SecurityRolesQty = value
                UpdateSetting(ConfigurationKey.SecurityRolesQty, value)
            End If
        End Set
    End Property

    Private _ViewLayoutSource As Boolean = False
    Public Property ViewLayoutSource() As Boolean
        Get
            Return _ViewLayoutSource
        End Get
        Set(ByVal value As Boolean)
            _ViewLayoutSource = value
            UpdateSetting(ConfigurationKey.ViewLayoutSource, value.ToString)
        End Set
    End Property

    Private _ViewSeeAlso As Boolean = False
    Public Property ViewSeeAlso() As Boolean
        Get
            Return _ViewSeeAlso
        End Get
        Set(ByVal value As Boolean)
            _ViewSeeAlso = value
            UpdateSetting(ConfigurationKey.ViewSeeAlso, value.ToString)
        End Set
    End Property
    Private _ViewToolbox As Boolean = True
    Public Property ViewToolbox() As Boolean
        Get
            Return _ViewToolbox
        End Get
        Set(ByVal value As Boolean)
            _ViewToolbox = value
            UpdateSetting(ConfigurationKey.ViewToolbox, value.ToString)
        End Set
    End Property

    Private _ViewConfigurator As Boolean = True
    Public Property ViewConfigurator() As Boolean
        Get
            Return _ViewConfigurator
        End Get
        Set(ByVal value As Boolean)
            _ViewConfigurator = value
            UpdateSetting(ConfigurationKey.ViewConfigurator, value.ToString)
        End Set
    End Property

    Private _WindowState As String
    Public Property WindowState() As String
        Get
            If IsNothing(_WindowState) Then
                ' The default is the lowercase word maximized, and it is held in memory only.
                _WindowState = "maximized"
            End If
            Return _WindowState
        End Get
        Set(ByVal value As String)
            _WindowState = value
            UpdateSetting(ConfigurationKey.WindowState, value)
        End Set
    End Property

    Private _WindowWidth As String
    Public Property WindowWidth() As String
        Get
            ' An empty string means no size was ever saved. The same holds for the height and
            ' location properties below.
            If IsNothing(_WindowWidth) Then
                _WindowWidth = ""
            End If
            Return _WindowWidth
        End Get
        Set(ByVal value As String)
            _WindowWidth = value
            UpdateSetting(ConfigurationKey.WindowWidth, value)
        End Set
    End Property

    Private _WindowHeight As String
    Public Property WindowHeight() As String
        Get
            If IsNothing(_WindowHeight) Then
                _WindowHeight = ""
            End If
            Return _WindowHeight
        End Get
        Set(ByVal value As String)
            _WindowHeight = value
            UpdateSetting(ConfigurationKey.WindowHeight, value)
        End Set
    End Property

    Private _WindowLocationX As String
    Public Property WindowLocationX() As String
        Get
            If IsNothing(_WindowLocationX) Then
                _WindowLocationX = ""
            End If
            Return _WindowLocationX
        End Get
        Set(ByVal value As String)
            _WindowLocationX = value
            UpdateSetting(ConfigurationKey.WindowLocationX, value)
        End Set
    End Property

    Private _WindowLocationY As String
    Public Property WindowLocationY() As String
        Get
            If IsNothing(_WindowLocationY) Then
                _WindowLocationY = ""
            End If
            Return _WindowLocationY
        End Get
        Set(ByVal value As String)
            _WindowLocationY = value
            UpdateSetting(ConfigurationKey.WindowLocationY, value)
        End Set
    End Property

    Private _TraceURL As String
    Public Property TraceURL() As String
        Get
            If IsNothing(_TraceURL) Then
                _TraceURL = "http://www.galvavik.com/mktg/Reg/AddLogEntry.aspx"
            End If
            Return _TraceURL
        End Get
        Set(ByVal Value As String)
            _TraceURL = Value
            UpdateSetting(ConfigurationKey.TraceURL, Value)
        End Set
    End Property
    ''' <summary>
    ''' Enterprise is returned when no trial version has been stored.
    ''' </summary>
    Private _TrialVersion As String
    Public Property TrialVersion() As String
        Get
            If IsNothing(_TrialVersion) Then
                _TrialVersion = "Enterprise"
            End If
            Return _TrialVersion
        End Get
        Set(ByVal Value As String)
            _TrialVersion = Value
            UpdateSetting(ConfigurationKey.TrialVersion, Value)
        End Set
    End Property

    ''' <summary>
    ''' Loaded through If, so this is the one string setting whose empty initializer also survives a
    ''' file that lacks the key.
    ''' </summary>
    Private _DefaultDeploymentFolder As String = ""
    Public Property DefaultDeploymentFolder() As String
        Get
            Return _DefaultDeploymentFolder
        End Get
        Set(ByVal value As String)
            _DefaultDeploymentFolder = value
            UpdateSetting(ConfigurationKey.DefaultDeploymentFolder, value)
        End Set
    End Property

    Private _GenerateMSIInstaller As Boolean = False
    Public Property GenerateMSIInstaller() As Boolean
        Get
            Return _GenerateMSIInstaller
        End Get
        Set(ByVal value As Boolean)
            _GenerateMSIInstaller = value
            UpdateSetting(ConfigurationKey.GenerateMSIInstaller, value.ToString)
        End Set
    End Property

    Private _AspnetRegistrationChecked As Boolean = False
    ''' <summary>
    ''' Held in memory only and never written to the file. It starts False on every instance, and
    ''' changing FrameworkVersion resets it.
    ''' </summary>
    Public Property AspnetRegistrationChecked() As Boolean
        Get
            Return _AspnetRegistrationChecked
        End Get
        Set(ByVal value As Boolean)
            _AspnetRegistrationChecked = value
        End Set
    End Property



    ''' <summary>
    ''' True by default for both string and image popups. Each is stored under its own key.
    ''' </summary>
    Private _EnablePopupForStringFields As Boolean = True
    Public Property EnablePopupForStringFields() As Boolean
        Get
            Return _EnablePopupForStringFields
        End Get
        Set(ByVal value As Boolean)
            _EnablePopupForStringFields = value
            UpdateSetting(ConfigurationKey.EnablePopupForStringFields, value.ToString)
        End Set
    End Property


    Private _GenerateIncrementDecrementButtons As Boolean = True
    Public Property GenerateIncrementDecrementButtons() As Boolean
        Get
            Return _GenerateIncrementDecrementButtons
        End Get
        Set(ByVal value As Boolean)
            _GenerateIncrementDecrementButtons = value
            UpdateSetting(ConfigurationKey.GenerateIncrementDecrementButtons, value.ToString)
        End Set
    End Property

    Private _EnablePopupForImageFields As Boolean = True
    Public Property EnablePopupForImageFields() As Boolean
        Get
            Return _EnablePopupForImageFields
        End Get
        Set(ByVal value As Boolean)
            _EnablePopupForImageFields = value
            UpdateSetting(ConfigurationKey.EnablePopupForImageFields, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' The constant default is substituted on first read and is not written to the file.
    ''' </summary>
    Private _PopupThreshold As String
    Public Property PopupThreshold() As String
        Get
            If IsNothing(_PopupThreshold) Then
                _PopupThreshold = Cdf.Constants.FieldValueAttributes.PopupThresholdDefaultValue
            End If
            Return _PopupThreshold
        End Get
        Set(ByVal Value As String)
            _PopupThreshold = Value
            UpdateSetting(ConfigurationKey.PopupThreshold, Value)
        End Set
    End Property
    Private _FieldMaxLength As String
    Public Property FieldMaxLength() As String
        Get
            If IsNothing(_FieldMaxLength) Then
                _FieldMaxLength = Cdf.Constants.FieldValueAttributes.FieldMaxLengthDefaultValue
            End If
            Return _FieldMaxLength
        End Get
        Set(ByVal Value As String)
            _FieldMaxLength = Value
            UpdateSetting(ConfigurationKey.FieldMaxLength, Value)
        End Set
    End Property
    Private _ImagePercentSize As String
    Public Property ImagePercentSize() As String
        Get
            If IsNothing(_ImagePercentSize) Then
                _ImagePercentSize = Cdf.Constants.FieldValueAttributes.ImagePercentSizeValue
            End If
            Return _ImagePercentSize
        End Get
        Set(ByVal Value As String)
            _ImagePercentSize = Value
            UpdateSetting(ConfigurationKey.ImagePercentSize, Value)
        End Set
    End Property
    Private _MaxGenItem As String
    Public Property MaxGenItem() As String
        Get
            If IsNothing(_MaxGenItem) Then
                _MaxGenItem = Cdf.Constants.FieldValueAttributes.MaxGenItemDefaultValue
            End If
            Return _MaxGenItem
        End Get
        Set(ByVal Value As String)
            _MaxGenItem = Value
            UpdateSetting(ConfigurationKey.MaxGenItem, Value)
        End Set
    End Property
    ''' <summary>
    ''' The show and edit table sizes share one default constant but are stored under separate keys.
    ''' </summary>
    Private _ShowTableSize As String
    Public Property ShowTableSize() As String
        Get
            If IsNothing(_ShowTableSize) Then
                _ShowTableSize = Cdf.Constants.FieldValueAttributes.TableSizeDefaultValue
            End If
            Return _ShowTableSize
        End Get
        Set(ByVal Value As String)
            _ShowTableSize = Value
            UpdateSetting(ConfigurationKey.ShowTableSize, Value)
        End Set
    End Property
    Private _EditTableSize As String
    Public Property EditTableSize() As String
        Get
            If IsNothing(_EditTableSize) Then
                _EditTableSize = Cdf.Constants.FieldValueAttributes.TableSizeDefaultValue
            End If
            Return _EditTableSize
        End Get
        Set(ByVal Value As String)
            _EditTableSize = Value
            UpdateSetting(ConfigurationKey.EditTableSize, Value)
        End Set
    End Property

    Private _ShowDropDownFilter As String
    Public Property ShowDropDownFilter() As String
        Get
            If IsNothing(_ShowDropDownFilter) Then
                _ShowDropDownFilter = "AboveTable"
            End If
            Return _ShowDropDownFilter
        End Get
        Set(ByVal value As String)
            _ShowDropDownFilter = value
            ' Passing Nothing sets the field, and then value.ToString throws before the save, so
            ' the file keeps its old text.
            UpdateSetting(ConfigurationKey.ShowDropDownFilter, value.ToString)
        End Set
    End Property

    Private _EditDropDownFilter As String
    Public Property EditDropDownFilter() As String
        Get
            If IsNothing(_EditDropDownFilter) Then
                _EditDropDownFilter = "AboveTable"
            End If
            Return _EditDropDownFilter
        End Get
        Set(ByVal value As String)
            _EditDropDownFilter = value
            UpdateSetting(ConfigurationKey.EditDropDownFilter, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' DefaultToTheme is the default text for every panel and menu style in this class.
    ''' </summary>
    Private _ShowTablePanelStyle As String
    Public Property ShowTablePanelStyle() As String
        Get
            If IsNothing(_ShowTablePanelStyle) Then
                _ShowTablePanelStyle = "DefaultToTheme"
            End If
            Return _ShowTablePanelStyle
        End Get
        Set(ByVal Value As String)
            _ShowTablePanelStyle = Value
            UpdateSetting(ConfigurationKey.ShowTablePanelStyle, Value)
        End Set
    End Property
    Private _EditTablePanelStyle As String
    Public Property EditTablePanelStyle() As String
        Get
            If IsNothing(_EditTablePanelStyle) Then
                _EditTablePanelStyle = "DefaultToTheme"
            End If
            Return _EditTablePanelStyle
        End Get
        Set(ByVal Value As String)
            _EditTablePanelStyle = Value
            UpdateSetting(ConfigurationKey.EditTablePanelStyle, Value)
        End Set
    End Property
    ''' <summary>
    ''' The default is the word Two, and each of the three detail-table settings has its own key.
    ''' </summary>
    Private _AddRecordDetailTablesNum As String
    Public Property AddRecordDetailTablesNum() As String
        Get
            If IsNothing(_AddRecordDetailTablesNum) Then
                _AddRecordDetailTablesNum = "Two"
            End If
            Return _AddRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _AddRecordDetailTablesNum = Value
            UpdateSetting(ConfigurationKey.AddRecordDetailTablesNum, Value)
        End Set
    End Property
    Private _EditRecordDetailTablesNum As String
    Public Property EditRecordDetailTablesNum() As String
        Get
            If IsNothing(_EditRecordDetailTablesNum) Then
                _EditRecordDetailTablesNum = "Two"
            End If
            Return _EditRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _EditRecordDetailTablesNum = Value
            UpdateSetting(ConfigurationKey.EditRecordDetailTablesNum, Value)
        End Set
    End Property
    Private _ShowRecordDetailTablesNum As String
    Public Property ShowRecordDetailTablesNum() As String
        Get
            If IsNothing(_ShowRecordDetailTablesNum) Then
                _ShowRecordDetailTablesNum = "Two"
            End If
            Return _ShowRecordDetailTablesNum
        End Get
        Set(ByVal Value As String)
            _ShowRecordDetailTablesNum = Value
            UpdateSetting(ConfigurationKey.ShowRecordDetailTablesNum, Value)
        End Set
    End Property

    Private _AddRecordPanelStyle As String
    Public Property AddRecordPanelStyle() As String
        Get
            If IsNothing(_AddRecordPanelStyle) Then
                _AddRecordPanelStyle = "DefaultToTheme"
            End If
            Return _AddRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _AddRecordPanelStyle = Value
            UpdateSetting(ConfigurationKey.AddRecordPanelStyle, Value)
        End Set
    End Property
    Private _EditRecordPanelStyle As String
    Public Property EditRecordPanelStyle() As String
        Get
            If IsNothing(_EditRecordPanelStyle) Then
                _EditRecordPanelStyle = "DefaultToTheme"
            End If
            Return _EditRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _EditRecordPanelStyle = Value
            UpdateSetting(ConfigurationKey.EditRecordPanelStyle, Value)
        End Set
    End Property
    Private _ShowRecordPanelStyle As String
    Public Property ShowRecordPanelStyle() As String
        Get
            If IsNothing(_ShowRecordPanelStyle) Then
                _ShowRecordPanelStyle = "DefaultToTheme"
            End If
            Return _ShowRecordPanelStyle
        End Get
        Set(ByVal Value As String)
            _ShowRecordPanelStyle = Value
            UpdateSetting(ConfigurationKey.ShowRecordPanelStyle, Value)
        End Set
    End Property
    ''' <summary>
    ''' Multi-level is the default menu type text.
    ''' </summary>
    Private _MenuType As String
    Public Property MenuType() As String
        Get
            If IsNothing(_MenuType) Then
                _MenuType = "Multi-level"
            End If
            Return _MenuType
        End Get
        Set(ByVal value As String)
            _MenuType = value
            ' As with the other setters that call ToString on a String, passing Nothing throws
            ' after the field is set and before anything is saved.
            UpdateSetting(ConfigurationKey.MenuType, value.ToString)
        End Set
    End Property
    Private _MenuStyle As String
    Public Property MenuStyle() As String
        Get
            If IsNothing(_MenuStyle) Then
                _MenuStyle = "DefaultToTheme"
            End If
            Return _MenuStyle
        End Get
        Set(ByVal Value As String)
            _MenuStyle = Value
            UpdateSetting(ConfigurationKey.MenuStyle, Value)
        End Set
    End Property
    Private _MenuItems As String
    Public Property MenuItems() As String
        Get
            If IsNothing(_MenuItems) Then
                _MenuItems = Cdf.Constants.FieldValueAttributes.MenuItemsDefaultValue
            End If
            Return _MenuItems
        End Get
        Set(ByVal Value As String)
            _MenuItems = Value
            UpdateSetting(ConfigurationKey.MenuItems, Value)
        End Set
    End Property

    Private _AddRecordDropDown As Boolean = True
    Public Property AddRecordDropDown() As Boolean
        Get
            Return _AddRecordDropDown
        End Get
        Set(ByVal value As Boolean)
            _AddRecordDropDown = value
            UpdateSetting(ConfigurationKey.AddRecordDropDown, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Both foreign key link settings default to the text ShowRecordPage.
    ''' </summary>
    Private _ForeignKeyLinks As String
    Public Property ForeignKeyLinks() As String
        Get
            If IsNothing(_ForeignKeyLinks) Then
                _ForeignKeyLinks = "ShowRecordPage"
            End If
            Return _ForeignKeyLinks
        End Get
        Set(ByVal Value As String)
            _ForeignKeyLinks = Value
            UpdateSetting(ConfigurationKey.ForeignKeyLinks, Value)
        End Set
    End Property
    Private _ShowRecordForeignKeyLinks As String
    Public Property ShowRecordForeignKeyLinks() As String
        Get
            If IsNothing(_ShowRecordForeignKeyLinks) Then
                _ShowRecordForeignKeyLinks = "ShowRecordPage"
            End If
            Return _ShowRecordForeignKeyLinks
        End Get
        Set(ByVal Value As String)
            _ShowRecordForeignKeyLinks = Value
            UpdateSetting(ConfigurationKey.ShowRecordForeignKeyLinks, Value)
        End Set
    End Property
    ''' <summary>
    ''' False by default, unlike most button flags near it, which start True.
    ''' </summary>
    Private _SkipNavigationLink As Boolean = False
    Public Property SkipNavigationLink() As Boolean
        Get
            Return _SkipNavigationLink
        End Get
        Set(ByVal value As Boolean)
            _SkipNavigationLink = value
            UpdateSetting(ConfigurationKey.SkipNavigationLink, value.ToString)
        End Set
    End Property

    Private _PrintButton As Boolean = True
    Public Property PrintButton() As Boolean
        Get
            Return _PrintButton
        End Get
        Set(ByVal value As Boolean)
            _PrintButton = value
            UpdateSetting(ConfigurationKey.PrintButton, value.ToString)
        End Set
    End Property

    Private _SetLanguageButton As Boolean = True
    Public Property SetLanguageButton() As Boolean
        Get
            Return _SetLanguageButton
        End Get
        Set(ByVal value As Boolean)
            _SetLanguageButton = value
            UpdateSetting(ConfigurationKey.SetLanguageButton, value.ToString)
        End Set
    End Property

    Private _ShowRecordEditButton As Boolean = True
    Public Property ShowRecordEditButton() As Boolean
        Get
            Return _ShowRecordEditButton
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordEditButton = value
            UpdateSetting(ConfigurationKey.ShowRecordEditButton, value.ToString)
        End Set
    End Property

    Private _AddRecordSaveNNewButton As Boolean = True
    Public Property AddRecordSaveNNewButton() As Boolean
        Get
            Return _AddRecordSaveNNewButton
        End Get
        Set(ByVal value As Boolean)
            _AddRecordSaveNNewButton = value
            UpdateSetting(ConfigurationKey.AddRecordSaveNNewButton, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The getter substitutes the constant on first read, in memory only.
    ''' </summary>
    Private _MinListItems As String
    Public Property MinListItems() As String
        Get
            If IsNothing(_MinListItems) Then
                _MinListItems = Cdf.Constants.FieldValueAttributes.MinListItemsDefaultValue
            End If
            Return _MinListItems
        End Get
        Set(ByVal Value As String)
            _MinListItems = Value
            UpdateSetting(ConfigurationKey.MinListItems, Value)
        End Set
    End Property
    Private _SmoothPanelUpdate As Boolean = True
    Public Property SmoothPanelUpdate() As Boolean
        Get
            Return _SmoothPanelUpdate
        End Get
        Set(ByVal value As Boolean)
            _SmoothPanelUpdate = value
            UpdateSetting(ConfigurationKey.SmoothPanelUpdate, value.ToString)
        End Set
    End Property

    Private _AddRecord As Boolean = True
    Public Property AddRecord() As Boolean
        Get
            Return _AddRecord
        End Get
        Set(ByVal value As Boolean)
            _AddRecord = value
            UpdateSetting(ConfigurationKey.AddRecord, value.ToString)
        End Set
    End Property
    Private _NewRecord As Boolean = True
    Public Property NewRecord() As Boolean
        Get
            Return _NewRecord
        End Get
        Set(ByVal value As Boolean)
            _NewRecord = value
            UpdateSetting(ConfigurationKey.NewRecord, value.ToString)
        End Set
    End Property

    Private _CopyRecord As Boolean = True
    Public Property CopyRecord() As Boolean
        Get
            Return _CopyRecord
        End Get
        Set(ByVal value As Boolean)
            _CopyRecord = value
            UpdateSetting(ConfigurationKey.CopyRecord, value.ToString)
        End Set
    End Property
    Private _ResetFilters As Boolean = True
    Public Property ResetFilters() As Boolean
        Get
            Return _ResetFilters
        End Get
        Set(ByVal value As Boolean)
            _ResetFilters = value
            UpdateSetting(ConfigurationKey.ResetFilters, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' The field name differs from the property and key name, EditPanelResetFilters. The
    ''' constructor reads the key into this field.
    ''' </summary>
    Private _EditResetFilters As Boolean = True
    Public Property EditPanelResetFilters() As Boolean
        Get
            Return _EditResetFilters
        End Get
        Set(ByVal value As Boolean)
            _EditResetFilters = value
            UpdateSetting(ConfigurationKey.EditPanelResetFilters, value.ToString)
        End Set
    End Property


    'Edit Record
    Private _EditEditRecord As Boolean = True
    Public Property EditEditRecord() As Boolean
        Get
            Return _EditEditRecord
        End Get
        Set(ByVal value As Boolean)
            _EditEditRecord = value
            UpdateSetting(ConfigurationKey.EditEditRecord, value.ToString)
        End Set
    End Property
    Private _ShowEditRecord As Boolean = True
    Public Property ShowEditRecord() As Boolean
        Get
            Return _ShowEditRecord
        End Get
        Set(ByVal value As Boolean)
            _ShowEditRecord = value
            UpdateSetting(ConfigurationKey.ShowEditRecord, value.ToString)
        End Set
    End Property
    Private _EditDeleteRecord As Boolean = True
    Public Property EditDeleteRecord() As Boolean
        Get
            Return _EditDeleteRecord
        End Get
        Set(ByVal value As Boolean)
            _EditDeleteRecord = value
            UpdateSetting(ConfigurationKey.EditDeleteRecord, value.ToString)
        End Set
    End Property

    'Show Record
    Private _ShowDeleteRecord As Boolean = True
    Public Property ShowDeleteRecord() As Boolean
        Get
            Return _ShowDeleteRecord
        End Get
        Set(ByVal value As Boolean)
            _ShowDeleteRecord = value
            UpdateSetting(ConfigurationKey.ShowDeleteRecord, value.ToString)
        End Set
    End Property


    Private _SaveRecord As Boolean = True
    Public Property SaveRecord() As Boolean
        Get
            Return _SaveRecord
        End Get
        Set(ByVal value As Boolean)
            _SaveRecord = value
            ' The key is SaveButton, matching the constructor's read for this property.
            UpdateSetting(ConfigurationKey.SaveButton, value.ToString)
        End Set
    End Property
    Private _EditRefreshRecord As Boolean = True
    Public Property EditRefreshRecord() As Boolean
        Get
            Return _EditRefreshRecord
        End Get
        Set(ByVal value As Boolean)
            _EditRefreshRecord = value
            UpdateSetting(ConfigurationKey.EditRefreshRecord, value.ToString)
        End Set
    End Property

    Private _ShowRefreshRecord As Boolean = True
    Public Property ShowRefreshRecord() As Boolean
        Get
            Return _ShowRefreshRecord
        End Get
        Set(ByVal value As Boolean)
            _ShowRefreshRecord = value
            UpdateSetting(ConfigurationKey.ShowRefreshRecord, value.ToString)
        End Set
    End Property

    Private _ExportToPDF As Boolean = True
    Public Property ExportToPDF() As Boolean
        Get
            Return _ExportToPDF
        End Get
        Set(ByVal value As Boolean)
            _ExportToPDF = value
            UpdateSetting(ConfigurationKey.ExportToPDF, value.ToString)
        End Set
    End Property

    Private _ExportToWord As Boolean = True
    Public Property ExportToWord() As Boolean
        Get
            Return _ExportToWord
        End Get
        Set(ByVal value As Boolean)
            _ExportToWord = value
            UpdateSetting(ConfigurationKey.ExportToWord, value.ToString)
        End Set
    End Property

    Private _ExportToExcel As Boolean = True
    Public Property ExportToExcel() As Boolean
        Get
            Return _ExportToExcel
        End Get
        Set(ByVal value As Boolean)
            _ExportToExcel = value
            UpdateSetting(ConfigurationKey.ExportToExcel, value.ToString)
        End Set
    End Property

    Private _ExportToCSV As Boolean = True
    Public Property ExportToCSV() As Boolean
        Get
            Return _ExportToCSV
        End Get
        Set(ByVal value As Boolean)
            _ExportToCSV = value
            UpdateSetting(ConfigurationKey.ExportToCSV, value.ToString)
        End Set
    End Property

    Private _Import As Boolean = True
    Public Property Import() As Boolean
        Get
            Return _Import
        End Get
        Set(ByVal value As Boolean)
            _Import = value
            UpdateSetting(ConfigurationKey.Import, value.ToString)
        End Set
    End Property


    Private _AutoTypeAhead As Boolean = True
    Public Property AutoTypeAhead() As Boolean
        Get
            Return _AutoTypeAhead
        End Get
        Set(ByVal value As Boolean)
            _AutoTypeAhead = value
            UpdateSetting(ConfigurationKey.AutoTypeAhead, value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadMinChars As String
    Public Property AutoTypeAheadMinChars() As String
        Get
            If IsNothing(_AutoTypeAheadMinChars) Then
                _AutoTypeAheadMinChars = Cdf.Constants.SearchFilterAttributes.AutoTypeAheadMinCharsDefaultValue
            End If
            Return _AutoTypeAheadMinChars
        End Get
        Set(ByVal value As String)
            _AutoTypeAheadMinChars = value
            ' Passing Nothing sets the field, and then value.ToString throws before UpdateSetting,
            ' so the file keeps its previous value.
            UpdateSetting(ConfigurationKey.AutoTypeAheadMinChars, value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadDelay As String
    Public Property AutoTypeAheadDelay() As String
        Get
            If IsNothing(_AutoTypeAheadDelay) Then
                _AutoTypeAheadDelay = Cdf.Constants.SearchFilterAttributes.AutoTypeAheadDelayDefaultValue
            End If
            Return _AutoTypeAheadDelay
        End Get
        Set(ByVal value As String)
            _AutoTypeAheadDelay = value
            ' The same Nothing behavior applies here: the field changes but nothing is saved.
            UpdateSetting(ConfigurationKey.AutoTypeAheadDelay, value.ToString)
        End Set
    End Property

    Private _AutoTypeAheadListSize As String
    Public Property AutoTypeAheadListSize() As String
        Get
            If IsNothing(_AutoTypeAheadListSize) Then
                _AutoTypeAheadListSize = Cdf.Constants.SearchFilterAttributes.AutoTypeAheadListSizeDefaultValue
            End If
            Return _AutoTypeAheadListSize
        End Get
        Set(ByVal Value As String)
            _AutoTypeAheadListSize = Value
            UpdateSetting(ConfigurationKey.AutoTypeAheadListSize, Value)
        End Set
    End Property

    Private _RTEHTMLThreshold As String
    Public Property RTEHTMLThreshold() As String
        Get
            If IsNothing(_RTEHTMLThreshold) Then
                _RTEHTMLThreshold = Cdf.Constants.RichTextEditor.RTEHTMLThresholdValue
            End If
            Return _RTEHTMLThreshold
        End Get
        Set(ByVal Value As String)
            _RTEHTMLThreshold = Value
            UpdateSetting(ConfigurationKey.RTEHTMLThreshold, Value)
        End Set
    End Property


    Private _RTEThreshold As String
    Public Property RTEThreshold() As String
        Get
            If IsNothing(_RTEThreshold) Then
                _RTEThreshold = Cdf.Constants.RichTextEditor.RTEThresholdValue
            End If
            Return _RTEThreshold
        End Get
        Set(ByVal Value As String)
            _RTEThreshold = Value
            UpdateSetting(ConfigurationKey.RTEThreshold, Value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the word Yes or No, not as a Boolean. The record editor defaults to Yes.
    ''' </summary>
    Private _RTERecordShowToolbar As String
    Public Property RTERecordShowToolbar() As String
        Get
            If IsNothing(_RTERecordShowToolbar) Then
                _RTERecordShowToolbar = "Yes"
            End If
            Return _RTERecordShowToolbar
        End Get
        Set(ByVal Value As String)
            _RTERecordShowToolbar = Value
            UpdateSetting(ConfigurationKey.RTERecordShowToolbar, Value)
        End Set
    End Property

    ''' <summary>
    ''' The table editor defaults to No, the opposite of the record editor.
    ''' </summary>
    Private _RTETableShowToolbar As String
    Public Property RTETableShowToolbar() As String
        Get
            If IsNothing(_RTETableShowToolbar) Then
                _RTETableShowToolbar = "No"
            End If
            Return _RTETableShowToolbar
        End Get
        Set(ByVal Value As String)
            _RTETableShowToolbar = Value
            UpdateSetting(ConfigurationKey.RTETableShowToolbar, Value)
        End Set
    End Property

    ''' <summary>
    ''' The default mode text is Rich text, held in memory until saved.
    ''' </summary>
    Private _RTEHTMLEncode As String
    Public Property RTEHTMLEncode() As String
        Get
            If IsNothing(_RTEHTMLEncode) Then
                _RTEHTMLEncode = "Rich text"
            End If
            Return _RTEHTMLEncode
        End Get
        Set(ByVal Value As String)
            _RTEHTMLEncode = Value
            UpdateSetting(ConfigurationKey.RTEHTMLEncode, Value)
        End Set
    End Property

    Private _RTERecordWidth As String
    Public Property RTERecordWidth() As String
        Get
            If IsNothing(_RTERecordWidth) Then
                _RTERecordWidth = Cdf.Constants.RichTextEditor.RTERecordWidthDefaultValue
            End If
            Return _RTERecordWidth
        End Get
        Set(ByVal Value As String)
            _RTERecordWidth = Value
            UpdateSetting(ConfigurationKey.RTERecordWidth, Value)
        End Set
    End Property

    Private _RTERecordHeight As String
    Public Property RTERecordHeight() As String
        Get
            If IsNothing(_RTERecordHeight) Then
                _RTERecordHeight = Cdf.Constants.RichTextEditor.RTERecordHeightDefaultValue
            End If
            Return _RTERecordHeight
        End Get
        Set(ByVal Value As String)
            _RTERecordHeight = Value
            UpdateSetting(ConfigurationKey.RTERecordHeight, Value)
        End Set
    End Property


    Private _RTETableWidth As String
    Public Property RTETableWidth() As String
        Get
            If IsNothing(_RTETableWidth) Then
                _RTETableWidth = Cdf.Constants.RichTextEditor.RTETableWidthDefaultValue
            End If
            Return _RTETableWidth
        End Get
        Set(ByVal Value As String)
            _RTETableWidth = Value
            UpdateSetting(ConfigurationKey.RTETableWidth, Value)
        End Set
    End Property

    Private _RTETableHeight As String
    Public Property RTETableHeight() As String
        Get
            If IsNothing(_RTETableHeight) Then
                _RTETableHeight = Cdf.Constants.RichTextEditor.RTETableHeightDefaultValue
            End If
            Return _RTETableHeight
        End Get
        Set(ByVal Value As String)
            _RTETableHeight = Value
            UpdateSetting(ConfigurationKey.RTETableHeight, Value)
        End Set
    End Property

    ''' <summary>
    ''' The search mode default text is returned until a value is saved.
    ''' </summary>
    Private _AutoTypeAheadSearch As String
    Public Property AutoTypeAheadSearch() As String
        Get
            If IsNothing(_AutoTypeAheadSearch) Then
                _AutoTypeAheadSearch = "WordsStartingWithSearchString"
            End If
            Return _AutoTypeAheadSearch
        End Get
        Set(ByVal value As String)
            _AutoTypeAheadSearch = value
            UpdateSetting(ConfigurationKey.AutoTypeAheadSearch, value)
        End Set
    End Property

    ''' <summary>
    ''' The display position default text is returned until a value is saved.
    ''' </summary>
    Private _AutoTypeAheadDisplayFoundText As String
    Public Property AutoTypeAheadDisplayFoundText() As String
        Get
            If IsNothing(_AutoTypeAheadDisplayFoundText) Then
                _AutoTypeAheadDisplayFoundText = "AtBeginningOfMatchedString"
            End If
            Return _AutoTypeAheadDisplayFoundText
        End Get
        Set(ByVal value As String)
            _AutoTypeAheadDisplayFoundText = value
            UpdateSetting(ConfigurationKey.AutoTypeAheadDisplayFoundText, value)
        End Set
    End Property
    Private _AutoTypeAheadWordSeparators As String
    Public Property AutoTypeAheadWordSeparators() As String
        Get
            If IsNothing(_AutoTypeAheadWordSeparators) Then
                ' Read as a regular expression, the default matches any single character that is
                ' not an ASCII letter or digit. For example, in foo-bar baz both the hyphen and
                ' the space match.
                _AutoTypeAheadWordSeparators = "[^a-zA-Z0-9]"
            End If
            Return _AutoTypeAheadWordSeparators
        End Get
        Set(ByVal value As String)
            _AutoTypeAheadWordSeparators = value
            UpdateSetting(ConfigurationKey.AutoTypeAheadWordSeparators, value)
        End Set
    End Property

    'Edit Record
    Private _EditRecordRowEdit As Boolean = True
    ''' <summary>
    ''' At load, the Edit row flags fall back to the Show row fields' initial True values rather
    ''' than to their own initializers. Both are True.
    ''' </summary>
    Public Property EditRecordRowEdit() As Boolean
        Get
            Return _EditRecordRowEdit
        End Get
        Set(ByVal value As Boolean)
            _EditRecordRowEdit = value
            UpdateSetting(ConfigurationKey.EditRecordRowEdit, value.ToString)
        End Set
    End Property
    'Show Record
    Private _ShowRecordRowEdit As Boolean = True
    Public Property ShowRecordRowEdit() As Boolean
        Get
            Return _ShowRecordRowEdit
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordRowEdit = value
            UpdateSetting(ConfigurationKey.ShowRecordRowEdit, value.ToString)
        End Set
    End Property
    'Edit Record
    Private _EditRecordRowShow As Boolean = True
    Public Property EditRecordRowShow() As Boolean
        Get
            Return _EditRecordRowShow
        End Get
        Set(ByVal value As Boolean)
            _EditRecordRowShow = value
            UpdateSetting(ConfigurationKey.EditRecordRowShow, value.ToString)
        End Set
    End Property
    'Show Record
    Private _ShowRecordRowShow As Boolean = True
    Public Property ShowRecordRowShow() As Boolean
        Get
            Return _ShowRecordRowShow
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordRowShow = value
            UpdateSetting(ConfigurationKey.ShowRecordRowShow, value.ToString)
        End Set
    End Property

    'Edit Record
    Private _EditRecordRowDelete As Boolean = True
    Public Property EditRecordRowDelete() As Boolean
        Get
            Return _EditRecordRowDelete
        End Get
        Set(ByVal value As Boolean)
            _EditRecordRowDelete = value
            UpdateSetting(ConfigurationKey.EditRecordRowDelete, value.ToString)
        End Set
    End Property
    'Show Record
    Private _ShowRecordRowDelete As Boolean = True
    Public Property ShowRecordRowDelete() As Boolean
        Get
            Return _ShowRecordRowDelete
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordRowDelete = value
            UpdateSetting(ConfigurationKey.ShowRecordRowDelete, value.ToString)
        End Set
    End Property
    'Show Record
    Private _ShowRecordRowCopy As Boolean = True
    Public Property ShowRecordRowCopy() As Boolean
        Get
            Return _ShowRecordRowCopy
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordRowCopy = value
            UpdateSetting(ConfigurationKey.ShowRecordRowCopy, value.ToString)
        End Set
    End Property

    Private _EncryptURL As Boolean = False
    Public Property EncryptURL() As Boolean
        Get
            Return _EncryptURL
        End Get
        Set(ByVal value As Boolean)
            _EncryptURL = value
            UpdateSetting(ConfigurationKey.EncryptURL, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Side and top labels are independent. Setting one does not change the other for record pages
    ''' of any kind.
    ''' </summary>
    Private _ShowRecordLabelOnSide As Boolean = True
    Public Property ShowRecordLabelOnSide() As Boolean
        Get
            Return _ShowRecordLabelOnSide
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordLabelOnSide = value
            UpdateSetting(ConfigurationKey.ShowRecordLabelOnSide, value.ToString)
        End Set
    End Property

    Private _ShowRecordLabelOnTop As Boolean = False
    Public Property ShowRecordLabelOnTop() As Boolean
        Get
            Return _ShowRecordLabelOnTop
        End Get
        Set(ByVal value As Boolean)
            _ShowRecordLabelOnTop = value
            UpdateSetting(ConfigurationKey.ShowRecordLabelOnTop, value.ToString)
        End Set
    End Property

    Private _ShowSelectRecord As Boolean = True
    Public Property ShowSelectRecord() As Boolean
        Get
            Return _ShowSelectRecord
        End Get
        Set(ByVal value As Boolean)
            _ShowSelectRecord = value
            UpdateSetting(ConfigurationKey.ShowSelectRecord, value.ToString)
        End Set
    End Property

    Private _ShowTable As Boolean = True
    Public Property ShowTable() As Boolean
        Get
            Return _ShowTable
        End Get
        Set(ByVal value As Boolean)
            _ShowTable = value
            UpdateSetting(ConfigurationKey.ShowTable, value.ToString)
        End Set
    End Property

    Private _ShowTableScrolling As Boolean = False
    Public Property ShowTableScrolling() As Boolean
        Get
            Return _ShowTableScrolling
        End Get
        Set(ByVal value As Boolean)
            _ShowTableScrolling = value
            UpdateSetting(ConfigurationKey.ShowTableScrolling, value.ToString)
        End Set
    End Property

    Private _TableInsideTable As Boolean = True
    Public Property TableInsideTable() As Boolean
        Get
            Return _TableInsideTable
        End Get
        Set(ByVal value As Boolean)
            _TableInsideTable = value
            UpdateSetting(ConfigurationKey.TableInsideTable, value.ToString)
        End Set
    End Property

    Private _AddRecordLabelOnSide As Boolean = True
    Public Property AddRecordLabelOnSide() As Boolean
        Get
            Return _AddRecordLabelOnSide
        End Get
        Set(ByVal value As Boolean)
            _AddRecordLabelOnSide = value
            UpdateSetting(ConfigurationKey.AddRecordLabelOnSide, value.ToString)
        End Set
    End Property

    Private _AddRecordLabelOnTop As Boolean = False
    Public Property AddRecordLabelOnTop() As Boolean
        Get
            Return _AddRecordLabelOnTop
        End Get
        Set(ByVal value As Boolean)
            _AddRecordLabelOnTop = value
            UpdateSetting(ConfigurationKey.AddRecordLabelOnTop, value.ToString)
        End Set
    End Property
    Private _EditRecordLabelOnSide As Boolean = True
    Public Property EditRecordLabelOnSide() As Boolean
        Get
            Return _EditRecordLabelOnSide
        End Get
        Set(ByVal value As Boolean)
            _EditRecordLabelOnSide = value
            UpdateSetting(ConfigurationKey.EditRecordLabelOnSide, value.ToString)
        End Set
    End Property
    Private _EditRecordLabelOnTop As Boolean = False
    Public Property EditRecordLabelOnTop() As Boolean
        Get
            Return _EditRecordLabelOnTop
        End Get
        Set(ByVal value As Boolean)
            _EditRecordLabelOnTop = value
            UpdateSetting(ConfigurationKey.EditRecordLabelOnTop, value.ToString)
        End Set
    End Property
    Private _EditTableScrolling As Boolean = False
    Public Property EditTableScrolling() As Boolean
        Get
            Return _EditTableScrolling
        End Get
        Set(ByVal value As Boolean)
            _EditTableScrolling = value
            UpdateSetting(ConfigurationKey.EditTableScrolling, value.ToString)
        End Set
    End Property
    Private _EditTable As Boolean = True
    Public Property EditTable() As Boolean
        Get
            Return _EditTable
        End Get
        Set(ByVal value As Boolean)
            _EditTable = value
            UpdateSetting(ConfigurationKey.EditTable, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' False by default, as are PageWithHeaderAndMenu and ScrollingContentPage.
    ''' </summary>
    Private _BlankPage As Boolean = False
    Public Property BlankPage() As Boolean
        Get
            Return _BlankPage
        End Get
        Set(ByVal value As Boolean)
            _BlankPage = value
            UpdateSetting(ConfigurationKey.BlankPage, value.ToString)
        End Set
    End Property

    Private _PageWithHeaderAndMenu As Boolean = False
    Public Property PageWithHeaderAndMenu() As Boolean
        Get
            Return _PageWithHeaderAndMenu
        End Get
        Set(ByVal value As Boolean)
            _PageWithHeaderAndMenu = value
            UpdateSetting(ConfigurationKey.PageWithHeaderAndMenu, value.ToString)
        End Set
    End Property

    Private _ScrollingContentPage As Boolean = False
    Public Property ScrollingContentPage() As Boolean
        Get
            Return _ScrollingContentPage
        End Get
        Set(ByVal value As Boolean)
            _ScrollingContentPage = value
            UpdateSetting(ConfigurationKey.ScrollingContentPage, value.ToString)
        End Set
    End Property

    Private _WebReport As Boolean = True
    Public Property WebReport() As Boolean
        Get
            Return _WebReport
        End Get
        Set(ByVal value As Boolean)
            _WebReport = value
            UpdateSetting(ConfigurationKey.WebReport, value.ToString)
        End Set
    End Property

    Private _ShowTablePanelHeading As Boolean = True
    Public Property ShowTablePanelHeading() As Boolean
        Get
            Return _ShowTablePanelHeading
        End Get
        Set(ByVal value As Boolean)
            _ShowTablePanelHeading = value
            UpdateSetting(ConfigurationKey.ShowTablePanelHeading, value.ToString)
        End Set
    End Property
    Private _ShowTableColumnHeadings As Boolean = True
    Public Property ShowTableColumnHeadings() As Boolean
        Get
            Return _ShowTableColumnHeadings
        End Get
        Set(ByVal value As Boolean)
            _ShowTableColumnHeadings = value
            UpdateSetting(ConfigurationKey.ShowTableColumnHeadings, value.ToString)
        End Set
    End Property
    Private _ShowTablePaginationControl As Boolean = True
    Public Property ShowTablePaginationControl() As Boolean
        Get
            Return _ShowTablePaginationControl
        End Get
        Set(ByVal value As Boolean)
            _ShowTablePaginationControl = value
            UpdateSetting(ConfigurationKey.ShowTablePaginationControl, value.ToString)
        End Set
    End Property

    Private _EditTablePanelHeading As Boolean = True
    Public Property EditTablePanelHeading() As Boolean
        Get
            Return _EditTablePanelHeading
        End Get
        Set(ByVal value As Boolean)
            _EditTablePanelHeading = value
            UpdateSetting(ConfigurationKey.EditTablePanelHeading, value.ToString)
        End Set
    End Property
    Private _EditTableColumnHeadings As Boolean = True
    Public Property EditTableColumnHeadings() As Boolean
        Get
            Return _EditTableColumnHeadings
        End Get
        Set(ByVal value As Boolean)
            _EditTableColumnHeadings = value
            UpdateSetting(ConfigurationKey.EditTableColumnHeadings, value.ToString)
        End Set
    End Property
    Private _EditTablePaginationControl As Boolean = True
    Public Property EditTablePaginationControl() As Boolean
        Get
            Return _EditTablePaginationControl
        End Get
        Set(ByVal value As Boolean)
            _EditTablePaginationControl = value
            UpdateSetting(ConfigurationKey.EditTablePaginationControl, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Both header and footer default to True. The load reads the header first.
    ''' </summary>
    Private _pageFooter As Boolean = True
    Public Property PageFooter() As Boolean
        Get
            Return _pageFooter
        End Get
        Set(ByVal value As Boolean)
            _pageFooter = value
            UpdateSetting(ConfigurationKey.PageFooter, value.ToString)
        End Set
    End Property
    Private _pageHeader As Boolean = True
    Public Property PageHeader() As Boolean
        Get
            Return _pageHeader
        End Get
        Set(ByVal value As Boolean)
            _pageHeader = value
            UpdateSetting(ConfigurationKey.PageHeader, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Both row-selection flags default to True. Their keys end in CheckBox regardless of the
    ''' property spelling.
    ''' </summary>
    Private _EditTableRowSelectionCheckbox As Boolean = True
    Public Property EditTableRowSelectionCheckbox() As Boolean
        Get
            Return _EditTableRowSelectionCheckbox
        End Get
        Set(ByVal value As Boolean)
            _EditTableRowSelectionCheckbox = value
            UpdateSetting(ConfigurationKey.EditTableRowSelectionCheckBox, value.ToString)
        End Set
    End Property
    Private _ShowTableRowSelectionCheckbox As Boolean = True
    Public Property ShowTableRowSelectionCheckbox() As Boolean
        Get
            Return _ShowTableRowSelectionCheckbox
        End Get
        Set(ByVal value As Boolean)
            _ShowTableRowSelectionCheckbox = value
            UpdateSetting(ConfigurationKey.ShowTableRowSelectionCheckBox, value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' True by default, loaded under the MenuControl key.
    ''' </summary>
    Private _MenuControl As Boolean = True
    Public Property MenuControl() As Boolean
        Get
            Return _MenuControl
        End Get
        Set(ByVal value As Boolean)
            _MenuControl = value
            UpdateSetting(ConfigurationKey.MenuControl, value.ToString)
        End Set
    End Property
    Private _EditSelectRecord As Boolean = True
    Public Property EditSelectRecord() As Boolean
        Get
            Return _EditSelectRecord
        End Get
        Set(ByVal value As Boolean)
            _EditSelectRecord = value
            UpdateSetting(ConfigurationKey.EditSelectRecord, value.ToString)
        End Set
    End Property

    Private _ShowSearchPage As Boolean = True
    Public Property ShowSearchPage() As Boolean
        Get
            Return _ShowSearchPage
        End Get
        Set(ByVal value As Boolean)
            _ShowSearchPage = value
            UpdateSetting(ConfigurationKey.ShowSearchPage, value.ToString)
        End Set
    End Property
    Private _EditSearchPage As Boolean = True
    Public Property EditSearchPage() As Boolean
        Get
            Return _EditSearchPage
        End Get
        Set(ByVal value As Boolean)
            _EditSearchPage = value
            UpdateSetting(ConfigurationKey.EditSearchPage, value.ToString)
        End Set
    End Property


End Class
