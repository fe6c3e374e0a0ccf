' Defines the string keys, default values and fixed choice lists that the designer's Cdf code uses
' to name component types and their attributes; nothing here runs or holds logic. Nested classes
' group the strings by component: attribute classes hold key names, often next to a matching
' "DefaultValue" constant, and several numeric defaults appear twice, once as text and once as an
' Integer that must stay equal to it. Some attribute classes inherit from one another so that a
' shared key such as Text can be reached through each of them. PropertyGridValues holds
' human-readable display text plus Shared arrays built from it, and those arrays are the only
' state here that code could change at run time.
Namespace Cdf

''' <summary>
''' Constants is only a container: each of its members is a constant, a nested class or an enum, so
''' callers always write the full path, such as Constants.RichTextEditor.RTEWidth.
''' </summary>
Public Class Constants

    ' Common Constants
    Public Const IsdNamespace As String = "http://www.galvavik.com/designer"
    'Designer defined attributes(added by cdf framework  not by parsing) starts with "InternalUse:"
    'Designer now by default removes any attributes starting with InternalUse. If you as app developer starts a word with InternalUse and
    'you want the attribute to be passed thru, the word must be removed from the list of non pass-thru attributes in cdf.xml
    Public Const NonPassthroughPrefix As String = "InternalUse:"

    'Exception Key ResourceManager for Designermessages.properties
    Public Class Exceptions
        '*********************************************************
        'Technical Administration
        '*********************************************************

        'MenuGen
        Public Const FailedOpeningReadOnlyAppInfo As String = "FailedOpeningReadOnlyAppInfo"

        'CodeFileGen
        Public Const FailedDeletingReadOnlyCodeFiles As String = "Unable to change application code language."

    End Class

    ''' <summary>
    ''' Holds key names, which are the members without "Value" in their name, next to their
    ''' defaults. Width, height and threshold defaults appear as pairs, a String such as
    ''' RTERecordWidthDefaultValue "640" and an Integer such as RTERecordWidthDefaultValueInteger
    ''' 640. Nothing links the two members of a pair, so changing one means changing its twin by
    ''' hand.
    ''' </summary>
    Public Class RichTextEditor
        ''' <summary>
        ''' Because this is a Shared array and not a Const, all callers share one instance whose
        ''' elements can be reassigned. Its entries repeat RTETypeFCKEditorValue and
        ''' RTETypeASPMultilineValue as literals, so renaming either value means editing both
        ''' places; entry 0 equals DefaultEditor and RTETypeDefaultValue.
        ''' </summary>
        Public Shared RTETypeValueList As String() = {"FCKEditor", "ASP Multi-line"}
        ''' <summary>
        ''' Same pattern as the list above: entries match RTEShowAsRichText and RTEShowAsHTMLSource
        ''' in order, and entry 0 equals RTEShowAsDefault.
        ''' </summary>
        Public Shared RTEShowAs As String() = {"Rich text", "HTML source"}

        Public Const Editor As String = "Editor"

        ''' <summary>
        ''' DefaultEditor, RTETypeDefaultValue and RTETypeFCKEditorValue are three separate
        ''' constants with the same text, so a new default editor has to be set in each of them.
        ''' </summary>
        Public Const DefaultEditor As String = "FCKEditor"

        Public Const RTELanguage As String = "Language"
        Public Const RTELanguageDefaultValue As String = "en"

        Public Const RTELanguageDirection As String = "LanguageDirection"
        ''' <summary>
        ''' "ltr" is the standard HTML dir value for left-to-right text; it is paired with the
        ''' RTELanguageDirection key just above.
        ''' </summary>
        Public Const RTELanguageDirectionDefaultValue As String = "ltr"

        ''' <summary>
        ''' RTEHTMLEncode and RTEHTMLEncodeDefault are two distinct keys. The default is the text
        ''' "False" and not a Boolean, so a reader has to parse it; Boolean.Parse accepts this
        ''' spelling.
        ''' </summary>
        Public Const RTEHTMLEncode As String = "HTMLEncodeValue"
        Public Const RTEHTMLEncodeDefault As String = "RTEHTMLEncodeDefault"
        Public Const RTEHTMLEncodeDefaultValue As String = "False"

        Public Const RTEType As String = "RichTextEditorType"
        ''' <summary>
        ''' RTEDefaultValue "Default" is not the same as RTETypeDefaultValue "FCKEditor". It has the
        ''' same text as FieldValueAttributes.DefaultString, which is a separate constant.
        ''' </summary>
        Public Const RTEDefaultValue As String = "Default"
        Public Const RTETypeFCKEditorValue As String = "FCKEditor"
        Public Const RTETypeASPMultilineValue As String = "ASP Multi-line"
        Public Const RTETypeDefaultValue As String = "FCKEditor"
        Public Const RTEShowAsRichText As String = "Rich text"
        Public Const RTEShowAsHTMLSource As String = "HTML source"
        Public Const RTEShowAsDefault As String = "Rich text"

        ''' <summary>
        ''' These two keys carry no default of their own; the Record and Table groups below each
        ''' supply a width and height default, 640 by 350 and 355 by 200.
        ''' </summary>
        Public Const RTEWidth As String = "RichTextEditorWidth"
        Public Const RTEHeight As String = "RichTextEditorHeight"

        Public Const RTERecordDefaultWidth As String = "RichTextEditorRecordDefaultWidth"
        ''' <summary>
        ''' Keep this String and the Integer on the next line equal, for example "640" and 640.
        ''' </summary>
        Public Const RTERecordWidthDefaultValue As String = "640"
        Public Const RTERecordWidthDefaultValueInteger As Integer = 640

        Public Const RTERecordDefaultHeight As String = "RichTextEditorRecordDefaultHeight"
        Public Const RTERecordHeightDefaultValue As String = "350"
        Public Const RTERecordHeightDefaultValueInteger As Integer = 350

        ''' <summary>
        ''' Unlike the other Integer values in this class, this one has no String twin and no key
        ''' constant.
        ''' </summary>
        Public Const RTEToolbarSwitchThresholdInteger As Integer = 600

        ''' <summary>
        ''' The general key reads "RichTextEditorShowToolbar", but the record and table keys below
        ''' spell "RTE..." in their values. Their defaults "Yes" and "No" match the BoolEnum member
        ''' names, so [Enum].Parse(GetType(BoolEnum), value) accepts them.
        ''' </summary>
        Public Const RTEShowToolbar As String = "RichTextEditorShowToolbar"
        Public Const RTEShowRecordToolbar As String = "RTEShowRecordToolbar"
        Public Const RTEShowTableToolbar As String = "RTEShowTableToolbar"
        Public Const RTEShowRecordToolbarDefaultValue As String = "Yes"
        Public Const RTEShowTableToolbarDefaultValue As String = "No"

        Public Const RTETableDefaultWidth As String = "RichTextEditorTableDefaultWidth"
        Public Const RTETableWidthDefaultValue As String = "355"
        ''' <summary>
        ''' Same pairing rule as the record defaults: "355" and 355, and below "200" and 200, must
        ''' change together.
        ''' </summary>
        Public Const RTETableWidthDefaultValueInteger As Integer = 355

        Public Const RTETableDefaultHeight As String = "RichTextEditorTableDefaultHeight"
        Public Const RTETableHeightDefaultValue As String = "200"
        Public Const RTETableHeightDefaultValueInteger As Integer = 200

        'needed if RTE on report is placed in an row and is left empty
        Public Const RTEAspDefaultHeight As String = "RTEAspDefaultHeight"
        Public Const RTEAspDefaultHeightValue As String = "6"
        ''' <summary>
        ''' Keys and values are interleaved out of order here: RTEMaxHeightValue sits between
        ''' RTEMinWidth and RTEMaxHeight, and RTEMinWidthValue follows RTEMaxHeight, so match each
        ''' key to its value by name, not by position. Together they give widths of 280 to 1920 and
        ''' heights of 150 to 1280. The record default of 640 by 350 and the table default of 355 by
        ''' 200 both fall inside those limits.
        ''' </summary>
        Public Const RTEMaxWidth As String = "RTEMaxWidth"
        Public Const RTEMaxWidthValue As String = "1920"
        Public Const RTEMinWidth As String = "RTEMinWidth"
        Public Const RTEMaxHeightValue As String = "1280"
        Public Const RTEMaxHeight As String = "RTEMaxHeight"
        Public Const RTEMinWidthValue As String = "280"
        Public Const RTEMinHeight As String = "RTEMinHeight"
        Public Const RTEMinHeightValue As String = "150"

        ''' <summary>
        ''' Both thresholds are 500 in String and Integer form; in the HTML pair the Integer comes
        ''' before the String, and each must stay equal to its twin.
        ''' </summary>
        Public Const RTEThreshold As String = "RTEThreshold"
        Public Const RTEThresholdValue As String = "500"
        Public Const RTEThresholdValueInteger As Integer = 500

        Public Const RTEHTMLThreshold As String = "RTEHTMLThreshold"
        Public Const RTEHTMLThresholdValueInteger As Integer = 500
        Public Const RTEHTMLThresholdValue As String = "500"

        ''' <summary>
        ''' The panel type values "Record" and "Table" have the same text as ComponentType.Record
        ''' and ComponentType.Table, so a plain string comparison cannot tell which class a value
        ''' came from.
        ''' </summary>
        Public Const RTEPanelType As String = "RichTextEditorPanelType"
        Public Const RTEPanelTypeRecordValue As String = "Record"
        Public Const RTEPanelTypeTableValue As String = "Table"
        Public Const RTEConfigFile As String = "RichTextEditorConfigFile"
        Public Const RTEConfigFileDefaultValue As String = ""


    End Class

    ''' <summary>
    ''' Each sign-in setting appears twice, as a BoolEnum and as a Boolean, and all four are
    ''' Yes/True. BoolEnum.Yes is the first enum member and so has underlying value 0, which makes
    ''' CBool(BoolEnum.Yes) False. Compare against BoolEnum.Yes, or use the Boolean twins, rather
    ''' than converting.
    ''' </summary>
    Public Class SignInConstants
        Public Const ShowAutoSignInCheckBoxDefault As BoolEnum = BoolEnum.Yes
        Public Const ShowRememberUserCheckBox As BoolEnum = BoolEnum.Yes
        Public Const ShowRememberPasswordCheckBox As BoolEnum = BoolEnum.Yes
        Public Const ShowUserSignInStatus As BoolEnum = BoolEnum.Yes

        ''' <summary>
        ''' Each Boolean here must stay in step with its BoolEnum counterpart above: True goes with
        ''' Yes.
        ''' </summary>
        Public Const ShowAutoSignInCheckBoxDefaultBoolean As Boolean = True
        Public Const ShowRememberUserCheckBoxBoolean As Boolean = True
        Public Const ShowRememberPasswordCheckBoxBoolean As Boolean = True
        Public Const ShowUserSignInStatusBoolean As Boolean = True
    End Class

    ''' <summary>
    ''' Each value equals its member name except the MasterPage members, whose values are
    ''' "HorizontalMenu", "VerticalMenu", "Blank", "Email" and "Print". Several of these strings
    ''' also appear in FieldValueType.
    ''' </summary>
    Public Class ComponentType

        Public Const Page As String = "Page"
        Public Const Group As String = "Group"
        Public Const ItemTemplate As String = "ItemTemplate"
        Public Const Template As String = "Template"

        Public Const ImageButton As String = "ImageButton"
        Public Const LinkButton As String = "LinkButton"
        Public Const PushButton As String = "PushButton"
        Public Const Any As String = "Any"

        Public Const Button As String = "Button"
        Public Const Footer As String = "Footer"
        Public Const Header As String = "Header"
        Public Const Menu As String = "Menu"
        ''' <summary>
        ''' Menu and MultiLevelMenu repeat, with the same text, as the two members of the MenuType
        ''' class below.
        ''' </summary>
        Public Const MultiLevelMenu As String = "MultiLevelMenu"
        Public Const Pagination As String = "Pagination"
        Public Const PagingControl As String = "PagingControl"
        ''' <summary>
        ''' RangeFilter, along with DateFilter and FieldFilter below, sits among the component
        ''' names; DateFilter and FieldFilter also reappear as the FieldFilterTypes values.
        ''' </summary>
        Public Const RangeFilter As String = "RangeFilter"
        Public Const Search As String = "Search"
        Public Const Table As String = "Table"
        Public Const UserControl As String = "UserControl"
        Public Const Master As String = "Master"

        Public Const FieldValue As String = "FieldValue"
        Public Const CategoryFilter As String = "CategoryFilter"
        Public Const DateFilter As String = "DateFilter"
        Public Const FieldFilter As String = "FieldFilter"
        Public Const FieldLabel As String = "FieldLabel"
        Public Const FieldSort As String = "FieldSort"
        Public Const SearchFilter As String = "SearchFilter"

        Public Const Html As String = "Html"
        Public Const HyperLink As String = "HyperLink"
        Public Const Image As String = "Image"
        Public Const Label As String = "Label"
        Public Const Panel As String = "Panel"
        Public Const Literal As String = "Literal"
        Public Const Text As String = "Text"
        Public Const TextBox As String = "TextBox"
        Public Const FileUpload As String = "FileUpload"
        Public Const FileDownload As String = "FileDownload"
        Public Const Record As String = "Record"

        Public Const FieldStatistic As String = "FieldStatistic"
        Public Const Selection As String = "Selection"
        Public Const TableStatistic As String = "TableStatistic"

        Public Const ParameterBinding As String = "ParameterBinding"

        Public Const TabContainer As String = "TabContainer"
        Public Const TabPanel As String = "TabPanel"
        Public Const UpdatePanel As String = "UpdatePanel"

        ''' <summary>
        ''' MasterPageHori is "HorizontalMenu", while Menu.HorizontalMenu and
        ''' PropertyGridValues.Horizontal are both "Horizontal". Comparing strings across these
        ''' classes will not match.
        ''' </summary>
        Public Const MasterPageHori As String = "HorizontalMenu"
        Public Const MasterPageVerti As String = "VerticalMenu"
        Public Const MasterPageBlank As String = "Blank"


        Public Const MasterPageEmail As String = "Email"
        Public Const MasterPagePrint As String = "Print"

    End Class

    ''' <summary>
    ''' FieldValueType shares the texts ImageButton, LinkButton, PushButton, Label, Literal,
    ''' TextBox, FileUpload, Image and HyperLink with ComponentType. Editable has the same text as
    ''' the FieldValueAttributes.Editable key.
    ''' </summary>
    Public Class FieldValueType
        Public Const CheckBox As String = "CheckBox"
        Public Const DropDownList As String = "DropDownList"
        Public Const FileUpload As String = "FileUpload"
        Public Const Label As String = "Label"
        Public Const ListBox As String = "ListBox"
        Public Const Literal As String = "Literal"
        Public Const RadioButtonList As String = "RadioButtonList"
        Public Const TextBox As String = "TextBox"
        Public Const Image As String = "Image"
        Public Const ImageButton As String = "ImageButton"
        Public Const LinkButton As String = "LinkButton"
        Public Const PushButton As String = "PushButton"
        'should be same as HyperLink Tag
        Public Const HyperLink As String = "HyperLink"
        Public Const Editable As String = "Editable"
        Public Const NonEditable As String = "NonEditable"
    End Class

    ''' <summary>
    ''' Each value equals its member name. CurrentPage has the same text as
    ''' FieldStatisticScope.CurrentPage, and PageSize the same as the TableAttributes.PageSize key.
    ''' </summary>
    Public Class PaginationType
        Public Const CurrentPage As String = "CurrentPage"
        Public Const FirstItem As String = "FirstItem"
        Public Const FirstPage As String = "FirstPage"
        Public Const LastItem As String = "LastItem"
        Public Const LastPage As String = "LastPage"
        Public Const NextPage As String = "NextPage"
        Public Const PageSize As String = "PageSize"
        Public Const PreviousPage As String = "PreviousPage"
        Public Const TotalItems As String = "TotalItems"
        Public Const TotalPages As String = "TotalPages"
    End Class

    ''' <summary>
    ''' These values match ComponentType.Menu and ComponentType.MultiLevelMenu.
    ''' PropertyGridValues.MenuTypeValueList shows "Classic" and "Multi-level" instead, so grid text
    ''' and these values differ.
    ''' </summary>
    Public Class MenuType
        Public Const Menu As String = "Menu"
        Public Const MultiLevelMenu As String = "MultiLevelMenu"
    End Class

    Public Class FieldStatisticType
        ''' <summary>
        ''' Sum is the only statistic type defined.
        ''' </summary>
        Public Const Sum As String = "Sum"
    End Class

    Public Class FieldStatisticScope
        Public Const AllPages As String = "AllPages"
        Public Const CurrentPage As String = "CurrentPage"
    End Class

    'These constants are used only as dictionary key values
    Public Class CommonAttributes
        Public Const Name As String = "Name"
        Public Const DisplayName As String = "DisplayName"
        Public Const Type As String = "Type"
        Public Const PanelStyle As String = "PanelStyle"
        Public Const Description As String = "Description"
        Public Const Layout As String = "Layout"
        Public Const RequiredRoles As String = "RequiredRoles"
        Public Const Substitutions As String = "Substitutions"
        ''' <summary>
        ''' InsideControl and InsideItemTemplate are ordinary key texts; unlike some attribute keys
        ''' elsewhere, they carry no "InternalUse:" prefix.
        ''' </summary>
        Public Const InsideControl As String = "InsideControl"
        Public Const InsideItemTemplate As String = "InsideItemTemplate"
    End Class

    ''' <summary>
    ''' SelfAttributes.MenuType holds the key text "MenuType", the same as
    ''' FieldValueAttributes.MenuType. It is a string and is not linked to the Constants.MenuType
    ''' class.
    ''' </summary>
    Public Class SelfAttributes
        Public Const GenerateDirectory As String = "GenerateDirectory"

        Public Const GenClassInterfaces As String = "GenClassInterfaces"
        Public Const GenClassConstructorCode As String = "GenClassConstructorCode"
        Public Const GenClassCustomCode As String = "GenClassCustomCode"

        ''' <summary>
        ''' The value is "ReadOnly", which is a VB keyword, so the member carries a different name;
        ''' FieldFilterAttributes instead escapes a keyword with brackets.
        ''' </summary>
        Public Const CdfReadOnly As String = "ReadOnly"

        Public Const LoginRequired As String = "LoginRequired"
        Public Const CheckSum As String = "CheckSum"


        Public Const RootLayout As String = "RootLayout"

        Public Const MasterLayout As String = "MasterLayout"

        Public Const MenuType As String = "MenuType"
        Public Const MenuOrientation As String = "MenuOrientation"

        Public Const Title As String = "Title"


        Public Const GenClassCustomCodeInSec1 As String = "GenClassCustomCodeInSec1"

        ' Below Component Property defines the menu or sitemap file to hilite for this page
        ' If left or not defined, the selected menu or sitemap file would be hilited
        Public Const MenuFileToHilite As String = "MenuFileToHilite"
        Public Const MenuHiliteItem As String = "MenuHiliteItem"
    End Class

    Public Class RecordAttributes
        ''' <summary>
        ''' RecordAttributes.Table is "Table", as are TableAttributes.Table,
        ''' FieldValueAttributes.Table and FieldLabelAttributes.Table. The Table members of the
        ''' three filter classes are "InternalUse:Table" instead.
        ''' </summary>
        Public Const Table As String = "Table"
        Public Const RecordSource As String = "RecordSource"
    End Class

    Public Class ImageAttributes
        Public Const ImageUrl As String = "ImageUrl"
    End Class

    Public Class TextAttributes
        ''' <summary>
        ''' TextAttributes is the root of a chain. LiteralAttributes, HTMLAttributes,
        ''' HyperLinkAttributes, LabelAttributes and FieldLabelAttributes all inherit from it, so a
        ''' name such as HyperLinkAttributes.Text resolves to this same "Text" constant.
        ''' </summary>
        Public Const Text As String = "Text"
    End Class

    ''' <summary>
    ''' LiteralAttributes adds no members; inheritance alone gives it Text.
    ''' </summary>
    Public Class LiteralAttributes
        Inherits TextAttributes
    End Class

    ''' <summary>
    ''' HTMLAttributes is two levels from TextAttributes, through LiteralAttributes, and adds
    ''' nothing of its own.
    ''' </summary>
    Public Class HTMLAttributes
        Inherits LiteralAttributes
    End Class

    ''' <summary>
    ''' HyperLinkAttributes offers Text from its base classes plus the NavigateURL and Target keys
    ''' declared here.
    ''' </summary>
    Public Class HyperLinkAttributes
        Inherits LiteralAttributes
        'HTML Tag Replacement Values
        Public Const NavigateURL As String = "NavigateURL"
        Public Const Target As String = "Target"
    End Class

    Public Class LabelAttributes
        Inherits LiteralAttributes
    End Class

    ''' <summary>
    ''' FieldLabelAttributes reaches Text through the chain LabelAttributes, LiteralAttributes,
    ''' TextAttributes, and adds its own field keys.
    ''' </summary>
    Public Class FieldLabelAttributes
        Inherits LabelAttributes
        Public Const Field As String = "Field"
        Public Const Table As String = "Table"
        ''' <summary>
        ''' Field and InternalField are distinct keys, "Field" and "InternalUse:Field". The
        ''' InternalUse keys here and in the filter and field-value classes spell out the
        ''' NonPassthroughPrefix text literally rather than building on that constant, so a change
        ''' to the prefix must be copied into each of them.
        ''' </summary>
        Public Const InternalField As String = "InternalUse:Field"
        Public Const InternalTable As String = "InternalUse:Table"
        Public Const FieldDisplayStyle As String = "FieldDisplayStyle"
        Public Const Enabled As String = "Enabled"
        ''' <summary>
        ''' Enabled and EnableViewState have the same text as the keys of the same name in
        ''' FieldValueAttributes and the filter classes.
        ''' </summary>
        Public Const EnableViewState As String = "EnableViewState"
    End Class

    Public Class FieldValueAttributes
        'Below const are defined for Search/Filter cases
        Public Const SearchCssClass As String = "Search_Input"
        ''' <summary>
        ''' SearchCssClass and FilterCssClass hold CSS class names, not attribute keys like most
        ''' members of this class.
        ''' </summary>
        Public Const FilterCssClass As String = "Filter_Input"

        Public Const Field As String = "Field"
        Public Const FieldDisplayStyle As String = "FieldDisplayStyle"
        Public Const FieldValueStyle As String = "FieldValueStyle"

        Public Const Width As String = "Width"
        Public Const Editable As String = "Editable"

        Public Const Table As String = "Table"
        ''' <summary>
        ''' Table and RecordSource repeat RecordAttributes exactly, so either class's constant
        ''' matches the same key.
        ''' </summary>
        Public Const RecordSource As String = "RecordSource"

        'ODCs prefer this key instead of UrlKey
        Public Const UrlKey As String = "UrlKey"

        Public Const NullValueText As String = "NullValueText"
        Public Const TextFormat As String = "TextFormat"

        Public Const AutoGenerateItems As String = "AutoGenerateItems"
        Public Const MaxItems As String = "MaxItems"
        Public Const SpecifiedItems As String = "SpecifiedItems"
        ''' <summary>
        ''' These three keys start with the InternalUse prefix, so the rule described for
        ''' NonPassthroughPrefix applies to them.
        ''' </summary>
        Public Const Internal_DataSource As String = "InternalUse:DataSource"
        Public Const Internal_DataSourceArg As String = "InternalUse:DataSourceArg"
        Public Const Internal_ParentFK As String = "InternalUse:ParentFK"

        'Output property
        Public Const EnableViewState As String = "EnableViewState"
        Public Const GenerateValidator As String = "GenerateValidator"

        'On client side JavaScript key pressed
        Public Const OnKeyPress As String = "onkeypress"
        ''' <summary>
        ''' This value is JavaScript call text that passes the element itself ("this") and false.
        ''' Together with OnKeyPress it forms an attribute name and value pair, and the name is
        ''' lower-case, as HTML event attributes usually are.
        ''' </summary>
        Public Const DropDownListTypeAhead As String = "dropDownListTypeAhead(this,false)"

        Public Const PopupDisplay As String = "PopupDisplay"
        Public Const PopupDisplayDefaultValue As String = "True"
        Public Const ImagePercentSize As String = "ImagePercentSize"
        Public Const FieldMaxLength As String = "FieldMaxLength"
        Public Const PopupThreshold As String = "PopupThreshold"
        ''' <summary>
        ''' PopupThreshold, FieldMaxLength, MaxGenItem and MinListItems all default to "100" through
        ''' four separate constants, so changing one leaves the others unchanged.
        ''' </summary>
        Public Const PopupThresholdDefaultValue As String = "100"
        Public Const FieldMaxLengthDefaultValue As String = "100"
        Public Const MaxGenItem As String = "MaxGenItem"
        Public Const MaxGenItemDefaultValue As String = "100"
        Public Const MinListItems As String = "MinListItems"
        Public Const MinListItemsDefaultValue As String = "100"
        ''' <summary>
        ''' Unlike its neighbours, this default lacks the "DefaultValue" suffix in its name. It
        ''' pairs with the ImagePercentSize key.
        ''' </summary>
        Public Const ImagePercentSizeValue As String = "20"
        Public Const DefaultString As String = "Default"
        Public Const EnablePopupForStringFields As String = "EnablePopupForStringFields"
        Public Const EnablePopupForImageFields As String = "EnablePopupForImageFields"
        Public Const GenerateIncrementDecrementButtons As String = "GenerateIncrementDecrementButtons"

        'Popup Window Attributes
        Public Const PopupWindowTitle As String = "PopupWindowTitle"
        Public Const PopupWindowPersist As String = "PopupWindowPersist"
        Public Const PopupWindowPersistDefaultValue As String = "False"
        Public Const PopupWindowHeight As String = "PopupWindowHeight"
        ''' <summary>
        ''' All popup window defaults are strings, giving 300 wide by 200 high with persistence
        ''' "False" and the scroll bar "True"; readers must parse them.
        ''' </summary>
        Public Const PopupWindowHeightDefaultValue As String = "200"
        Public Const PopupWindowWidth As String = "PopupWindowWidth"
        Public Const PopupWindowWidthDefaultValue As String = "300"
        Public Const PopupWindowScrollBar As String = "PopupWindowScrollBar"
        Public Const PopupWindowScrollBarDefaultValue As String = "True"

        'ONLY ON PAGE LEVEL NOW ODCs
        Public Const AddRecordDropDown As String = "AddRecordDropDown"

        Public Const ShowRecordEditButton As String = "ShowRecordEditButton"

        Public Const AddRecordSaveNNewButton As String = "AddRecordSaveNNewButton"

        ' By Default show the ShowRecord and ShowTable links
        Public Const SkipNavigationLink As String = "SkipNavigationLink"
        Public Const PrintButton As String = "PrintButton"

        'Fopcoding Key
        Public Const SetLanguageButton As String = "SetLanguageButton"
        Public Const ForeignKeyLinks As String = "ForeignKeyLinks"

        ' ON RECORD PANEL + AddTable
        Public Const ShowRecordForeignKeyLinks As String = "ShowRecordForeignKeyLinks"

        Public Const AddRecord As String = "AddRecord"

        ' Edit key
        Public Const EditEditRecord As String = "EditEditRecord"
        ' Show Keys ... Appropriate Tag prefix is put
        Public Const ShowEditRecord As String = "ShowEditRecord"
        Public Const NewRecord As String = "NewRecord"
        Public Const CopyRecord As String = "CopyRecord"
        Public Const ResetFilters As String = "ResetFilters"
        Public Const EditPanelResetFilters As String = "EditPanelResetFilters"

        ' Edit Key
        Public Const EditDeleteRecord As String = "EditDeleteRecord"
        Public Const ShowDeleteRecord As String = "ShowDeleteRecord"

        Public Const SaveRecord As String = "SaveRecord"

        Public Const EditRefreshRecord As String = "EditRefreshRecord"
        Public Const ShowRefreshRecord As String = "ShowRefreshRecord"

        Public Const ExportToPDF As String = "ExportToPDF"
        Public Const ExportToWord As String = "ExportToWord"
        Public Const ExportToExcel As String = "ExportToExcel"
        Public Const ExportToCSV As String = "ExportToCSV"

        Public Const Import As String = "Import"

        Public Const MenuType As String = "MenuType"
        Public Const MenuStyle As String = "MenuStyle"
        Public Const MenuItems As String = "MenuItems"
        Public Const MenuItemsDefaultValue As String = "50"

        'HTML TD Tags
        Public Const ShowTablePanelStyle As String = "ShowTablePanelStyle"
        Public Const EditTablePanelStyle As String = "EditTablePanelStyle"
        Public Const ShowTableSize As String = "ShowTableSize"
        Public Const EditTableSize As String = "EditTableSize"
        ''' <summary>
        ''' TableSizeDefaultValue is stored as the string "10" and has no Integer twin.
        ''' </summary>
        Public Const TableSizeDefaultValue As String = "10"

        ' Generic code name TableNum
        Public Const AddRecordDetailTablesNum As String = "AddRecordDetailTablesNum"
        Public Const EditRecordDetailTablesNum As String = "EditRecordDetailTablesNum"
        Public Const ShowRecordDetailTablesNum As String = "ShowRecordDetailTablesNum"
        ''' <summary>
        ''' All three defaults equal PropertyGridValues.Two, the first DetailTableNumValueList entry.
        ''' </summary>
        Public Const AddRecordDetailTablesNumDefaultValue As String = "Two"
        Public Const EditRecordDetailTablesNumDefaultValue As String = "Two"
        Public Const ShowRecordDetailTablesNumDefaultValue As String = "Two"

        ''' <summary>
        ''' ShowDropDownFilter and EditDropDownFilter are keys. Their choices appear in
        ''' PropertyGridValues.DropdownFilterValueList as "Above Table", "Above Column" and "None".
        ''' </summary>
        Public Const ShowDropDownFilter As String = "ShowDropDownFilter"
        Public Const EditDropDownFilter As String = "EditDropDownFilter"
        Public Const FilterableDefaultValue As String = "AboveTable"
        Public Const AddRecordPanelStyle As String = "AddRecordPanelStyle"
        Public Const EditRecordPanelStyle As String = "EditRecordPanelStyle"
        Public Const ShowRecordPanelStyle As String = "ShowRecordPanelStyle"

        ' OutPut
        Public Const EditRecordRowEdit As String = "EditRecordRowEdit"
        Public Const ShowRecordRowEdit As String = "ShowRecordRowEdit"

        ' Edit Key
        Public Const EditRecordRowShow As String = "EditRecordRowShow"
        ' Show Key
        Public Const ShowRecordRowShow As String = "ShowRecordRowShow"

        'OutPut
        Public Const EditRecordRowDelete As String = "EditRecordRowDelete"
        Public Const ShowRecordRowDelete As String = "ShowRecordRowDelete"

        Public Const ShowRecordRowCopy As String = "ShowRecordRowCopy"
        ''' <summary>
        ''' The label position keys exist for Show, Add and Edit record panels. The matching display
        ''' text is PropertyGridValues.LabelOnSide "Label on Side" and LabelOnTop "Label on Top".
        ''' </summary>
        Public Const ShowRecordLabelOnSide As String = "ShowRecordLabelOnSide"
        Public Const ShowRecordLabelOnTop As String = "ShowRecordLabelOnTop"

        Public Const ShowSelectRecord As String = "ShowSelectRecord"

        'Remove Show Page Related Table Properties
        Public Const ShowTableScrolling As String = "ShowTableScrolling"
        Public Const ShowTable As String = "ShowTable"
        Public Const TableInsideTable As String = "TableInsideTable"
        Public Const ShowSearchPage As String = "ShowSearchPage"

        Public Const AddRecordLabelOnSide As String = "AddRecordLabelOnSide"
        Public Const AddRecordLabelOnTop As String = "AddRecordLabelOnTop"

        ' Edit Key
        Public Const EditRecordLabelOnSide As String = "EditRecordLabelOnSide"

        ' Edit Key
        Public Const EditRecordLabelOnTop As String = "EditRecordLabelOnTop"

        ''' <summary>
        ''' These Edit table keys mirror the Show table keys, ShowTableScrolling, ShowTable and
        ''' ShowSearchPage, with the prefix changed.
        ''' </summary>
        Public Const EditTableScrolling As String = "EditTableScrolling"
        Public Const EditTable As String = "EditTable"

        Public Const EditSearchPage As String = "EditSearchPage"

        Public Const EditSelectRecord As String = "EditSelectRecord"
        Public Const BlankPage As String = "BlankPage"
        Public Const PageWithHeaderAndMenu As String = "PageWithHeaderAndMenu"
        Public Const ScrollingContentPage As String = "ScrollingContentPage"
        Public Const WebReport As String = "WebReport"
        Public Const ShowTableRowSelectionCheckbox As String = "ShowTableRowSelectionCheckbox"
        Public Const EditTableRowSelectionCheckbox As String = "EditTableRowSelectionCheckbox"

        '
        'New ODC Keys
        '
        Public Const SelectRecordPage As String = "SelectRecordPage"
        Public Const TableWithinTablePage As String = "TableWithinTablePage"

        ''' <summary>
        ''' The heading, column heading and pagination control keys come as a Show group and an Edit
        ''' group of three each.
        ''' </summary>
        Public Const ShowTablePanelHeading As String = "ShowTablePanelHeading"
        Public Const ShowTableColumnHeadings As String = "ShowTableColumnHeadings"
        Public Const ShowTablePaginationControl As String = "ShowTablePaginationControl"

        Public Const EditTablePanelHeading As String = "EditTablePanelHeading"
        Public Const EditTableColumnHeadings As String = "EditTableColumnHeadings"
        Public Const EditTablePaginationControl As String = "EditTablePaginationControl"
        Public Const PageFooter As String = "PageFooter"
        Public Const PageHeader As String = "PageHeader"
        Public Const MenuControl As String = "MenuControl"
    End Class

    ''' <summary>
    ''' HorizontalMenu and VerticalMenu match PropertyGridValues.Horizontal and Vertical.
    ''' ThemeDefaultValue is "DefaultToTheme", while PropertyGridValues.DefaultToTheme is "Design
    ''' Theme Default": the same member name with different text.
    ''' </summary>
    Public Class Menu
        Public Const ThemeDefaultValue As String = "DefaultToTheme"
        Public Const HorizontalMenu As String = "Horizontal"
        Public Const VerticalMenu As String = "Vertical"
    End Class

    ''' <summary>
    ''' In this class only Table and Internal_Style carry the InternalUse prefix; Enabled and Fields
    ''' do not.
    ''' </summary>
    Public Class CategoryFilterAttributes
        Public Const Enabled As String = "Enabled"
        Public Const Table As String = "InternalUse:Table"
        Public Const Internal_Style As String = "InternalUse:Style"
        Public Const Fields As String = "Fields"
    End Class
    Public Class FieldFilterAttributes
        Public Const Enabled As String = "Enabled"
        ''' <summary>
        ''' Operator is a reserved word in VB, so the member name needs brackets. Its value is
        ''' "FilterOperator", the same as SearchFilterAttributes.Operator.
        ''' </summary>
        Public Const [Operator] As String = "FilterOperator"
        Public Const Table As String = "InternalUse:Table"
        Public Const Field As String = "Field"
        Public Const FieldDisplayStyle As String = "FieldDisplayStyle"
        Public Const Columns As String = "Columns"
        Public Const Button As String = "Button"
        Public Const FilterType As String = "FilterType"
        ''' <summary>
        ''' The value is "OnKeyUp" in mixed case, unlike FieldValueAttributes.OnKeyPress, which is
        ''' the lower-case "onkeypress".
        ''' </summary>
        Public Const OnKeyUp As String = "OnKeyUp"
    End Class

    Public Class FieldFilterTypes
        ''' <summary>
        ''' Both values have the same text as ComponentType.FieldFilter and
        ''' ComponentType.DateFilter.
        ''' </summary>
        Public Const FieldFilter As String = "FieldFilter"
        Public Const DateFilter As String = "DateFilter"
    End Class

    Public Class DateFieldAttributes
        Public Const DateSelectorType As String = "DateSelectorType"
    End Class
    Public Class SearchFilterAttributes
        ''' <summary>
        ''' Enabled, Operator, Table, Columns and Button have exactly the same text as the
        ''' FieldFilterAttributes members of those names.
        ''' </summary>
        Public Const Enabled As String = "Enabled"
        Public Const [Operator] As String = "FilterOperator"
        Public Const CaseSensitive As String = "CaseSensitive"
        Public Const Table As String = "InternalUse:Table"
        Public Const Fields As String = "Fields"
        Public Const Columns As String = "Columns"
        Public Const Button As String = "Button"

        Public Const AutoTypeAhead As String = "AutoTypeAhead"
        Public Const AutoTypeAheadMinChars As String = "AutoTypeAheadMinChars"
        Public Const AutoTypeAheadDelay As String = "AutoTypeAheadDelay"
        ''' <summary>
        ''' All type-ahead defaults are strings: "True", min chars "2", delay "700" and list size
        ''' "10"; readers must convert them.
        ''' </summary>
        Public Const AutoTypeAheadDefaultValue As String = "True"
        Public Const AutoTypeAheadMinCharsDefaultValue As String = "2"
        Public Const AutoTypeAheadDelayDefaultValue As String = "700"
        Public Const AutoTypeAheadListSize As String = "AutoTypeAheadListSize"
        Public Const AutoTypeAheadListSizeDefaultValue As String = "10"
        Public Const AutoTypeAheadSearch As String = "AutoTypeAheadSearch"
        ''' <summary>
        ''' This default's text equals the member name
        ''' PropertyGridValues.WordsStartingWithSearchString, not that member's display text "Words
        ''' starting with search string". The display-found-text default below follows the same
        ''' pattern with AtBeginningOfMatchedString.
        ''' </summary>
        Public Const AutoTypeAheadSearchDefaultValue As String = "WordsStartingWithSearchString"
        Public Const AutoTypeAheadDisplayFoundText As String = "AutoTypeAheadDisplayFoundText"
        Public Const AutoTypeAheadDisplayFoundTextDefaultValue As String = "AtBeginningOfMatchedString"
        Public Const AutoTypeAheadWordSeparators As String = "AutoTypeAheadWordSeparators"
        ''' <summary>
        ''' Read as a regular expression, the class matches any single character that is not an
        ''' ASCII letter or digit. In "new-york city" the hyphen and the space match, and an
        ''' accented letter such as é also matches.
        ''' </summary>
        Public Const AutoTypeAheadWordSeparatorsDefaultValue As String = "[^a-zA-Z0-9]"


        ''' <summary>
        ''' ColumnsDefaultValue "50" pairs with the Columns key above and is kept as text.
        ''' </summary>
        Public Const ColumnsDefaultValue As String = "50"
    End Class

    Public Class TableAttributes
        Public Const Table As String = "Table"
        Public Const PageSize As String = "PageSize"
        Public Const SmoothPanelUpdate As String = "SmoothPanelUpdate"
        ''' <summary>
        ''' SmoothPanelUpdateDefaultValue is the text "True", parsed like the other Boolean-like
        ''' defaults.
        ''' </summary>
        Public Const SmoothPanelUpdateDefaultValue As String = "True"
    End Class

    Public Class UseAttributes
        ''' <summary>
        ''' UseAttributes, ButtonAttributes, HeaderAttributes, FooterAttributes and
        ''' PaginationAttributes each declare their own Layout "Layout", equal to
        ''' CommonAttributes.Layout. They are not linked by inheritance, so any change must be made
        ''' in each class.
        ''' </summary>
        Public Const Layout As String = "Layout"
    End Class

    Public Class ButtonAttributes
        Public Const Layout As String = "Layout"
        Public Const PostBack As String = "PostBack"
    End Class

    Public Class HeaderAttributes
        Public Const Layout As String = "Layout"
    End Class

    Public Class FooterAttributes
        Public Const Layout As String = "Layout"
    End Class

    Public Class PaginationAttributes
        ''' <summary>
        ''' The key text "PaginationType" shares its name with the PaginationType class above; this
        ''' member is just a string.
        ''' </summary>
        Public Const PaginationType As String = "PaginationType"
        Public Const ControlName As String = "ControlName"
        Public Const Layout As String = "Layout"
        Public Const PaginationDisplayStyle As String = "PaginationDisplayStyle"
    End Class

    Public Class FieldStatisticAttributes
        ''' <summary>
        ''' As with pagination, these keys share their names with the FieldStatisticType and
        ''' FieldStatisticScope classes but are plain strings.
        ''' </summary>
        Public Const FieldStatisticType As String = "FieldStatisticType"
        Public Const FieldStatisticScope As String = "FieldStatisticScope"
    End Class

    '-----------------------------------------
    ' Constants ONLY used by Property Grid
    '-----------------------------------------
    Public Enum BoolEnum
        ''' <summary>
        ''' No values are given, so Yes is 0 and No is 1.
        ''' </summary>
        Yes
        No
    End Enum

    ''' <summary>
    ''' PropertyGridValues holds display text, with spaces, and Shared arrays of it. Each array is
    ''' built once, when the class is first used, from the Const values listed with it. All callers
    ''' share these arrays, so an element changed by one caller is seen by every other caller.
    ''' </summary>
    Public Class PropertyGridValues
        Public Const None As String = "None"

        Public Const ShowRecordPage As String = "Show Record Page"
        Public Const EditRecordPage As String = "Edit Record Page"

        ''' <summary>
        ''' In this list None comes first, so index 0 is None; DropdownFilterValueList below puts
        ''' None last instead.
        ''' </summary>
        Public Shared ForeignKeyValueList As String() = {PropertyGridValues.None, _
                                            PropertyGridValues.ShowRecordPage, _
                                            PropertyGridValues.EditRecordPage}

        Public Const DefaultToTheme As String = "Design Theme Default"
        Public Const Horizontal As String = "Horizontal"
        Public Const Vertical As String = "Vertical"

        ''' <summary>
        ''' DefaultToTheme is entry 0 here and in the two panel-style lists below, which all reuse
        ''' the same constant.
        ''' </summary>
        Public Shared MenuStyleValueList As String() = {PropertyGridValues.DefaultToTheme, _
                                                PropertyGridValues.Horizontal, _
                                                PropertyGridValues.Vertical}

        Public Const ClassicMenu As String = "Classic"
        Public Const MultilevelMenu As String = "Multi-level"
        ''' <summary>
        ''' The entries are "Classic" and "Multi-level", in that order; they are display text and
        ''' differ from the MenuType values.
        ''' </summary>
        Public Shared MenuTypeValueList As String() = {PropertyGridValues.ClassicMenu, _
                                                PropertyGridValues.MultilevelMenu}

        Public Const Regular As String = "Regular"
        Public Const Scrolling As String = "Scrolling"
        Public Shared TablePanelStyleValueList As String() = {PropertyGridValues.DefaultToTheme, _
                                                PropertyGridValues.Regular, _
                                                PropertyGridValues.Scrolling}

        Public Const LabelOnSide As String = "Label on Side"
        Public Const LabelOnTop As String = "Label on Top"

        Public Shared RecordPanelStyleValueList As String() = {PropertyGridValues.DefaultToTheme, _
                                                PropertyGridValues.LabelOnSide, _
                                                PropertyGridValues.LabelOnTop}

        Public Const AboveTable As String = "Above Table"
        Public Const AboveColumn As String = "Above Column"
        ''' <summary>
        ''' The order is Above Table, Above Column, None, so index 2 is None.
        ''' </summary>
        Public Shared DropdownFilterValueList As String() = {PropertyGridValues.AboveTable, _
                                                PropertyGridValues.AboveColumn, _
                                                PropertyGridValues.None}


        Public Const Two As String = "Two"
        Public Const All As String = "All"
        ''' <summary>
        ''' The order is Two, None, All, so index 0 is Two, index 1 None and index 2 All.
        ''' </summary>
        Public Shared DetailTableNumValueList As String() = {PropertyGridValues.Two, _
                                            PropertyGridValues.None, _
                                            PropertyGridValues.All}

        ''' <summary>
        ''' The entries are typed as literals and equal WordsStartingWithSearchString and
        ''' AnyWhereInString below, so editing either constant means editing this list too.
        ''' </summary>
        Public Shared AutoTypeAheadSearchValueList As String() = {"Words starting with search string", _
                                                        "Any text containing search string" _
                                                        }

        Public Const WordsStartingWithSearchString As String = "Words starting with search string"
        Public Const AnyWhereInString As String = "Any text containing search string"

        ''' <summary>
        ''' These three display texts appear again, as literals, in
        ''' AutoTypeAheadDisplayFoundTextValueList in the same order, so index 0 is
        ''' AtBeginningOfMatchedString.
        ''' </summary>
        Public Const AtBeginningOfMatchedString As String = "At beginning of matched string"
        Public Const InMiddleOfMatchedString As String = "In middle of matched string"
        Public Const AtEndOfMatchedString As String = "At end of matched string"

        ''' <summary>
        ''' Like the search list above, this array repeats its constants as literals rather than
        ''' referring to them, so the two must be kept in step by hand.
        ''' </summary>
        Public Shared AutoTypeAheadDisplayFoundTextValueList As String() = {"At beginning of matched string", _
                                                        "In middle of matched string", _
                                                        "At end of matched string" _
                                                        }

    End Class

End Class

End Namespace
