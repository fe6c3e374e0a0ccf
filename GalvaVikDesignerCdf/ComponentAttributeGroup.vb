' Keeps the settings of one designer component, called a compositor in its error messages. It
' holds a sorted table of string attributes such as Name and Type, sorted tables of typed
' passthrough properties and of record-info properties, a list of query joins stored as nested
' Hashtables, event bindings and substitution variables. The Type attribute drives the
' classification functions that decide whether the component is securable, produces or consumes
' events, or may carry passthrough attributes. Those functions and Name read through GetAttribute,
' so Name and Type must exist before they are called. The parent definition supplies only the file
' path used in error messages, and Clone rebuilds a fresh instance from Name and Type and then
' copies attributes and passthrough entries into it.
Imports System
Imports System.Collections
Imports System.IO
Imports System.Xml.Serialization
Imports GalvaVik
Imports GalvaVik.Designer.Cdf.Generated
Imports ComponentDefinitionTypes

Public Class ComponentAttributeGroup

    ''' <summary>
    ''' Holds the array set through SubstitutionVariables; CreateSubstitutionVariables builds such
    ''' an array but does not store it here, so a caller must assign the result.
    ''' </summary>
    Private _substitutionVars() As SubstitutionsTypeVariable

    ''' <summary>
    ''' Passthrough properties keyed by name, each value a PassthroughValue with value and type; the
    ''' SortedList default comparer matches keys case-sensitively and enumerates them sorted, so the
    ''' ignoreCase paths below scan the keys themselves.
    ''' </summary>
    Private _PassthroughList As New SortedList(0)
    ''' <summary>
    ''' Record-info properties keyed by name, each a RecordInfoValue, kept with the same lookup
    ''' rules as the passthrough list.
    ''' </summary>
    Private _RecordInfoList As New SortedList(0)
    'Keeps custom attributes
    Private attributes As New SortedList(0)
    ''' <summary>
    ''' Set only through the QueryDefinition property; HasQueryDefinition tests it for Nothing.
    ''' </summary>
    Private _queryDefinition As ComponentDefinitionTypes.QueryDefinition
    ''' <summary>
    ''' Public and Nothing until AddQuery first adds to it; each element is a Hashtable with
    ''' ForeignKeyName, LeftQueryContent and RightQueryContent as AddQuery builds it, and the query
    ''' getters cast entries on that assumption.
    ''' </summary>
    Public querys As ArrayList
    ''' <summary>
    ''' Public list handed out as is by GetAllEventBindings, so callers add to and read this same
    ''' instance.
    ''' </summary>
    Public eventBindings As New ArrayList(0)
    ''' <summary>
    ''' Parent definition, used in this class only to put the path from GetCdfPath into
    ''' missing-attribute errors; it stays Nothing after the name-and-type constructor until
    ''' setParent is called.
    ''' </summary>
    Private componentDef As ComponentDefinition

    ''' <summary>
    ''' Leaves the attribute table empty, so Name and Type must be added before Name, Clone or the
    ''' classification functions are used, since those throw ArgumentException on a missing
    ''' attribute.
    ''' </summary>
    Public Sub New(ByVal compDef As ComponentDefinition)
        Me.componentDef = compDef
    End Sub
    ''' <summary>
    ''' Stores Name first, then maps compositorType case-insensitively to a canonical spelling:
    ''' "textbox" and "TEXTBOX" both store Type "TextBox". An unlisted type, "Page" among them,
    ''' throws, so this constructor never yields Type Page even though the classification functions
    ''' handle it. No parent is set here.
    ''' </summary>
    Public Sub New(ByVal compositorName As String, ByVal compositorType As String)
        CreateOrUpdateAttribute("Name", compositorName)

        Select Case compositorType.ToLowerInvariant
            Case "Button".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Button")

            Case "CategoryFilter".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "CategoryFilter")

            Case "DateFilter".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "DateFilter")

            Case "FieldFilter".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "FieldFilter")

            Case "FieldLabel".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "FieldLabel")

            Case "FieldSort".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "FieldSort")

            Case "FieldStatistic".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "FieldStatistic")

            Case "FieldValue".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "FieldValue")

            Case "Footer".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Footer")

            Case "Group".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Group")

            Case "Header".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Header")

            Case "Html".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Html")

            Case "HyperLink".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "HyperLink")

            Case "Image".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Image")

            Case "ImageButton".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "ImageButton")

            Case "Label".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Label")

            Case "LinkButton".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "LinkButton")

            Case "Literal".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Literal")

            Case "Menu".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Menu")

            Case "Pagination".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Pagination")

            Case "PagingControl".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "PagingControl")

            Case "PushButton".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "PushButton")

            Case "RangeFilter".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "RangeFilter")

            Case "Record".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Record")

            Case "Search".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Search")

            Case "SearchFilter".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "SearchFilter")

            Case "Selection".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Selection")

            Case "Table".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Table")

            Case "TableStatistic".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "TableStatistic")

            Case "Text".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "Text")

            Case "TextBox".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "TextBox")

            ' Any is the only input whose stored Type differs from its own name; it is stored as
            ' UserControl.
            Case "Any".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "UserControl")

            Case "UserControl".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "UserControl")

            Case "ParameterBinding".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "ParameterBinding")

            Case "TabContainer".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "TabContainer")

            Case "TabPanel".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "TabPanel")

            Case "UpdatePanel".ToLowerInvariant
                CreateOrUpdateAttribute("Type", "UpdatePanel")

            ' Name has already been stored when this throws, but the instance is never handed to
            ' the caller.
            Case Else
                Throw New Exception("ComponentAttributeGroup.New(name,type): Invalid compositor type:" + compositorType)
        End Select
    End Sub

    ''' <summary>
    ''' Builds an instance from XML text with an XmlSerializer for this class and casts the result.
    ''' XmlSerializer fills only public read/write members, so the private attribute and record-info
    ''' tables are not restored from the text. The reader is closed after a successful read.
    ''' </summary>
    Public Shared Function GetFromString(ByVal str As String) As Designer.Cdf.ComponentAttributeGroup
        Dim type As Type = GetType(ComponentAttributeGroup)
        Dim serializer As New XmlSerializer(type)

        Dim reader As New StringReader(str)
        Dim ret As ComponentAttributeGroup = DirectCast(serializer.Deserialize(reader), ComponentAttributeGroup)

        reader.Close()

        Return ret
    End Function

    ''' <summary>
    ''' Rebuilds through the name-and-type constructor, so the source needs a Type from that
    ''' constructor's list. It then copies every attribute and every passthrough entry. Record-info
    ''' properties, queries, the query definition, event bindings, substitution variables and the
    ''' parent are not copied, so the copy has no file path for its error messages.
    ''' </summary>
    Public Function Clone() As ComponentAttributeGroup
        Dim type As String = ""
        ' Type is read only when present because GetAttribute would throw; with no Type, ""
        ' reaches the constructor, which rejects it.
        If IsAttributePresent("Type") Then
            type = GetAttribute("Type")
        End If

        Dim compositor As New ComponentAttributeGroup(Name, type)

        ' The loop uses CreateOrUpdateAttribute, so the Name and Type the constructor already set
        ' are overwritten with the source values rather than duplicated.
        If Not attributes Is Nothing Then

            ' attributes
            Dim attributeEnum As IDictionaryEnumerator = attributes.GetEnumerator
            While attributeEnum.MoveNext
                ' A list (SpecifiedItems) is copied as a new list, not as its type name.
                If TypeOf attributeEnum.Value Is ArrayList Then
                    ' Written through GetAttributes because CreateOrUpdateAttribute takes only
                    ' strings; the new ArrayList is a shallow copy, so adding to one group's list
                    ' leaves the other alone while the elements themselves are shared.
                    compositor.GetAttributes().Item(attributeEnum.Key) = New ArrayList(CType(attributeEnum.Value, ArrayList))
                Else
                    ' Any other value goes through ToString, so the copy stores the value as text.
                    compositor.CreateOrUpdateAttribute(attributeEnum.Key.ToString, attributeEnum.Value.ToString)
                End If
            End While

        End If

        ' Uses the PassthroughList property, which a caller may have set to Nothing; each entry is
        ' re-added with its Value and Type so the copy keeps both.
        If Not PassthroughList Is Nothing Then
            Dim dictEnum As IDictionaryEnumerator = PassthroughList.GetEnumerator
            While dictEnum.MoveNext
                Dim value As PassthroughValue = CType(dictEnum.Value, PassthroughValue)
                compositor.AddOrModifyProperty(dictEnum.Key.ToString, value.Value, value.Type)
            End While
        End If

        Return compositor
    End Function

    '======================
    '=== Attribute management

    Public Function IsAttributePresent(ByVal name As String) As Boolean
        ' Exact, case-sensitive key test used by every attribute accessor; "name" does not find
        ' "Name".
        Return attributes.ContainsKey(name)
    End Function

    ''' <summary>
    ''' Changes only an existing attribute and returns False, without adding, when the name is
    ''' absent; CreateOrUpdateAttribute adds instead.
    ''' </summary>
    Public Function UpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
        If IsAttributePresent(name) = True Then
            attributes.Item(name) = value
            Return True
        End If
        Return False
    End Function

    '''--------------------------------------------------------------------------------------
    ''' <summary>
    ''' Create or update attribute
    ''' </summary>
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As GalvaVik.Designer.Cdf.Generated.PaginationType) As Boolean
        ' Each enum overload stores the enum member name obtained from Enum.GetName; a value with
        ' no named member gives Nothing, which is then stored as the attribute value.
        Return CreateOrUpdateAttribute(name, System.Enum.GetName(GetType(PaginationType), value))
    End Function
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As GalvaVik.Designer.Cdf.Generated.FieldStatisticScope) As Boolean
        Return CreateOrUpdateAttribute(name, System.Enum.GetName(GetType(FieldStatisticScope), value))
    End Function
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As GalvaVik.Designer.Cdf.Generated.FieldStatisticType) As Boolean
        Return CreateOrUpdateAttribute(name, System.Enum.GetName(GetType(FieldStatisticType), value))
    End Function
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As GalvaVik.Designer.Cdf.Generated.FieldValueStyleType) As Boolean
        Return CreateOrUpdateAttribute(name, System.Enum.GetName(GetType(FieldValueStyleType), value))
    End Function
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As GalvaVik.Designer.Cdf.Generated.ComponentType) As Boolean
        Return CreateOrUpdateAttribute(name, System.Enum.GetName(GetType(ComponentType), value))
    End Function

    ''' <summary>
    ''' Adds or replaces and always returns True, so the result never signals anything.
    ''' </summary>
    Public Function CreateOrUpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
        If IsAttributePresent(name) = True Then
            attributes.Item(name) = value
        Else
            attributes.Add(name, value)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Turns a Hashtable of bindings into an array. Each key must be a TypeNameHashkey supplying
    ''' Name and Type, and each value is either a SubstitutionVariableInformation, whose value,
    ''' server, database and table are copied, or plain text. fileBindings is looked up by the
    ''' variable name, not by the composite key, and a hit must be a FileInfo whose full path
    ''' becomes Filevalue.
    ''' </summary>
    Public Function CreateSubstitutionVariables(ByVal substBindings As Hashtable, ByVal fileBindings As Hashtable) As SubstitutionsTypeVariable()
        ' Sized to the binding count, so an empty table gives an upper bound of Count - 1 = -1, a
        ' zero-length array; with 3 bindings the bounds are 0 to 2, filled in Hashtable
        ' enumeration order, which is not sorted.
        Dim retSubstCol() As SubstitutionsTypeVariable = New SubstitutionsTypeVariable(substBindings.Count - 1) {}
        Dim index As Integer = 0
        Dim subEnumerator As IDictionaryEnumerator = substBindings.GetEnumerator()
        While (subEnumerator.MoveNext())
            Dim substVar As New SubstitutionsTypeVariable
            Dim hashKey As TypeNameHashkey = CType(subEnumerator.Key, TypeNameHashkey)
            substVar.Name = hashKey.Name
            substVar.Type = hashKey.Type
            If TypeOf subEnumerator.Value Is SubstitutionVariableInformation Then
                Dim substInfo As SubstitutionVariableInformation = CType(subEnumerator.Value, SubstitutionVariableInformation)
                substVar.Value = substInfo.SubstitutionValue
                substVar.Server = substInfo.ServerName
                substVar.Database = substInfo.DatabaseName
                substVar.Table = substInfo.TableName
            Else
                ' Values that are not information objects are converted with CType to String, so
                ' they must be text or convertible to it.
                substVar.Value = CType(subEnumerator.Value, String)
            End If
            ' A Hashtable indexer returns Nothing for a missing key, so a variable without a file
            ' leaves Filevalue unset; fileBindings itself must not be Nothing.
            If Not fileBindings(hashKey.Name) Is Nothing Then
                substVar.Filevalue = CType(fileBindings(hashKey.Name), FileInfo).FullName
            End If
            retSubstCol(index) = substVar
            index = index + 1
        End While
        Return retSubstCol
    End Function

    Public Property SubstitutionVariables() As SubstitutionsTypeVariable()
        Get
            Return _substitutionVars
        End Get
        Set(ByVal Value As SubstitutionsTypeVariable())
            _substitutionVars = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the value through CStr and throws ArgumentException, naming the compositor and its
    ''' file, when the attribute is missing; Name and the classification functions pass this
    ''' exception on for a missing Name or Type.
    ''' </summary>
    Public Function GetAttribute(ByVal name As String) As String
        If IsAttributePresent(name) = True Then
            Return CStr(attributes.Item(name))
        Else
            Dim msg As String
            ' CStr turns a missing Name into "", so the message still builds. The file path comes
            ' from the parent set in the constructor or through setParent; without a parent it is "".
            msg = "Attribute " & name & " does not exist in compositor " & CStr(attributes.Item("Name")) & " in file " & If(componentDef Is Nothing, "", componentDef.GetCdfPath())
            Throw New ArgumentException(msg)
        End If
    End Function

    ''' <summary>
    ''' Throws ArgumentException when no Name attribute exists, which also makes Clone throw.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return GetAttribute("Name")
        End Get
    End Property

    ''' <summary>
    ''' Looks in three places in order: the Field attribute, then a passthrough property Field
    ''' matched ignoring case, then InternalUse:Field, and returns "" when none exists. With no
    ''' attribute and a passthrough key "FIELD", the second step finds it.
    ''' </summary>
    Public ReadOnly Property FieldName() As String
        Get
            If IsAttributePresent("Field") Then
                Return GetAttribute("Field")
            Else
                ' The passthrough steps return the ToString text of the stored PassthroughValue,
                ' and the existence check before each one keeps GetPropertyString from meeting
                ' Nothing.
                If IsPropertyExists("Field", True) Then
                    Return GetPropertyString("Field", True)
                ElseIf IsPropertyExists("InternalUse:Field", True) Then
                    Return GetPropertyString("InternalUse:Field", True)
                Else
                    'This should never happened for now, until we have master generation for control generation
                    Return ""
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same three-step lookup as FieldName, using Table and InternalUse:Table.
    ''' </summary>
    Public ReadOnly Property TableName() As String
        Get
            If IsAttributePresent("Table") Then
                Return GetAttribute("Table")
            Else
                If IsPropertyExists("Table", True) Then
                    Return GetPropertyString("Table", True)
                ElseIf IsPropertyExists("InternalUse:Table", True) Then
                    Return GetPropertyString("InternalUse:Table", True)
                Else
                    'This should never happened for now, until we have master generation for control generation
                    Return ""
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Throws ArgumentException when the attribute is absent, while the passthrough and record-info
    ''' removers silently ignore a missing name; returns True otherwise.
    ''' </summary>
    Public Function RemoveAttribute(ByVal name As String) As Boolean
        If IsAttributePresent(name) = True Then
            attributes.Remove(name)
        Else
            Dim msg As String = "Attribute " & name & " does not exist in compositor " & _
                                CStr(attributes.Item("Name")) & " in file " & If(componentDef Is Nothing, "", componentDef.GetCdfPath())
            Throw New ArgumentException(msg)
        End If

        Return True
    End Function

    '======================
    '=== Get all attributes

    Public Function GetAttributes() As IDictionary
        ' Returns the live table, not a copy, so writes through the result change this group;
        ' Clone uses this to store ArrayList values that the string setters cannot take.
        Return attributes
    End Function

    ''' <summary>
    ''' Builds a snapshot of NameValuePair objects in the table's sorted key order, reading by index
    ''' from the SortedList; values pass through CStr, so each must be convertible to text.
    ''' </summary>
    Public Function GetAttributeList() As ArrayList
        Dim list As New ArrayList(attributes.Count)
        For i As Integer = 0 To attributes.Count - 1
            Dim pair As New ComponentDefinitionTypes.NameValuePair(CStr(attributes.GetKey(i)), _
                                                  CStr(attributes.GetByIndex(i)))
            list.Add(pair)
        Next
        Return list
    End Function

    Public Function IsSecurable() As Boolean
        ' The type is lowered once so every Case compares against lowered literals. Listed types
        ' and an empty Type are securable, FieldLabel is not, FieldValue depends on its display
        ' style, and any other type, such as Search or Selection, is not.
        Dim type As String = GetAttribute("Type").ToLowerInvariant

        Select Case type
            Case "Button".ToLowerInvariant, _
                 "FieldStatistic".ToLowerInvariant, _
                 "Footer".ToLowerInvariant, _
                 "Header".ToLowerInvariant, _
                 "Html".ToLowerInvariant, _
                 "ImageButton".ToLowerInvariant, _
                 "Label".ToLowerInvariant, _
                 "TextBox".ToLowerInvariant, _
                 "LinkButton".ToLowerInvariant, _
                 "Literal".ToLowerInvariant, _
                 "Menu".ToLowerInvariant, _
                 "Page".ToLowerInvariant, _
                 "Pagination".ToLowerInvariant, _
                 "PushButton".ToLowerInvariant, _
                 "RangeFilter".ToLowerInvariant, _
                 "Record".ToLowerInvariant, _
                 "Table".ToLowerInvariant, _
                 "TableStatistic".ToLowerInvariant, _
                 "FieldFilter".ToLowerInvariant, _
                 "UserControl".ToLowerInvariant, _
                 "TabContainer".ToLowerInvariant, _
                 "UpdatePanel".ToLowerInvariant, _
                 "TabPanel".ToLowerInvariant, _
                 "FieldSort".ToLowerInvariant
                Return True

            ' Case "" and Nothing both match an empty Type, since VB compares Nothing as an empty
            ' string.
            Case "", Nothing
                Return True

            Case "FieldLabel".ToLowerInvariant
                Return False

            ' FieldValue depends on FieldDisplayStyle: "dropdownlist" gives True, an unlisted
            ' style gives False, and a missing style also gives False.
            Case "FieldValue".ToLowerInvariant
                If IsAttributePresent("FieldDisplayStyle") Then
                    Select Case GetAttribute("FieldDisplayStyle").ToLowerInvariant
                        Case "Literal".ToLowerInvariant, _
                             "Label".ToLowerInvariant, _
                             "ImageButton".ToLowerInvariant, _
                             "LinkButton".ToLowerInvariant, _
                             "TextBox".ToLowerInvariant, _
                             "DropDownList".ToLowerInvariant, _
                             "ListBox".ToLowerInvariant, _
                             "RadioButtonList".ToLowerInvariant, _
                             "CheckBox".ToLowerInvariant, _
                             "FileUpload".ToLowerInvariant, _
                             "FileDownload".ToLowerInvariant, _
                             "Image".ToLowerInvariant, _
                             "PushButton".ToLowerInvariant
                            Return True

                        Case Else
                            Return False
                    End Select
                Else
                    Return False
                End If

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Listed producers return True, the listed non-producers and an empty Type return False, and
    ''' FieldValue is a producer only with an ImageButton, LinkButton or PushButton style. Any type
    ''' not listed, such as Search or Selection, defaults to True, the opposite default from
    ''' IsSecurable.
    ''' </summary>
    Public Function IsEventProducer() As Boolean
        Dim type As String = GetAttribute("Type").ToLowerInvariant
        Select Case type
            Case "ImageButton".ToLowerInvariant, _
                 "LinkButton".ToLowerInvariant, _
                 "PushButton".ToLowerInvariant, _
                 "Table".ToLowerInvariant, _
                 "TableStatistic".ToLowerInvariant
                Return True

            Case "Button".ToLowerInvariant, _
                 "Footer".ToLowerInvariant, _
                 "Header".ToLowerInvariant, _
                 "Html".ToLowerInvariant, _
                 "Label".ToLowerInvariant, _
                 "FieldLabel".ToLowerInvariant, _
                 "Literal".ToLowerInvariant, _
                 "Menu".ToLowerInvariant, _
                 "Page".ToLowerInvariant, _
                 "Pagination".ToLowerInvariant, _
                 "RangeFilter".ToLowerInvariant, _
                 "Record".ToLowerInvariant, _
                 "Text".ToLowerInvariant, _
                 "UserControl".ToLowerInvariant
                Return False

            Case "", Nothing
                Return False
            Case "FieldLabel".ToLowerInvariant
                Return True
            Case "FieldValue".ToLowerInvariant
                ' Without a FieldDisplayStyle attribute a FieldValue is not treated as a producer.
                If IsAttributePresent("FieldDisplayStyle") Then
                    Select Case GetAttribute("FieldDisplayStyle").ToLowerInvariant
                        Case "ImageButton".ToLowerInvariant, _
                             "LinkButton".ToLowerInvariant, _
                             "PushButton".ToLowerInvariant
                            Return True

                        Case Else
                            Return False
                    End Select
                Else
                    Return False
                End If

            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Page, Record, Table and TableStatistic consume events and the listed controls do not. An
    ''' empty Type and every unlisted type, including FieldLabel, Search and Selection, count as
    ''' consumers. FieldValue is never a consumer, whatever its display style.
    ''' </summary>
    Public Function IsEventConsumer() As Boolean
        Dim type As String = GetAttribute("Type").ToLowerInvariant
        Select Case type
            Case "Page".ToLowerInvariant, _
                 "Record".ToLowerInvariant, _
                 "Table".ToLowerInvariant, _
                 "TableStatistic".ToLowerInvariant
                Return True

            Case "Button".ToLowerInvariant, _
                 "Footer".ToLowerInvariant, _
                 "Header".ToLowerInvariant, _
                 "Html".ToLowerInvariant, _
                 "FieldValue".ToLowerInvariant, _
                 "ImageButton".ToLowerInvariant, _
                 "Label".ToLowerInvariant, _
                 "LinkButton".ToLowerInvariant, _
                 "Literal".ToLowerInvariant, _
                 "Menu".ToLowerInvariant, _
                 "Pagination".ToLowerInvariant, _
                 "PushButton".ToLowerInvariant, _
                 "RangeFilter".ToLowerInvariant, _
                 "Text".ToLowerInvariant, _
                 "UserControl".ToLowerInvariant
                Return False

            Case "", Nothing
                Return True

            Case "FieldLabel".ToLowerInvariant
                Return True

            Case Else
                Return True
        End Select
    End Function

    '=============================
    ' Convenient wrappers for {record} definitions in Compositor,
    ' wrapped to allow for default returns of ""
    '============================
    Public Function IsRecordInfoAttributeAllow() As Boolean
        'Same logic as the one for the PassthroughAttribute
        Return IsPassthroughAttributesAllowed()
    End Function

    ''' <summary>
    ''' Case-sensitive lookup; an absent entry gives "" rather than Nothing.
    ''' </summary>
    Public Function GetRecordInfoAttribute(ByVal name As String) As String
        Return GetRecordInfoAttribute(name, False)
    End Function

    ''' <summary>
    ''' Falls back to "" when GetRecordInfoProperty finds nothing, so callers cannot tell an absent
    ''' entry from an empty value.
    ''' </summary>
    Public Function GetRecordInfoAttribute(ByVal name As String, ByVal ignoreCase As Boolean) As String
        Dim v As RecordInfoValue = GetRecordInfoProperty(name, ignoreCase)
        If IsNothing(v) Then Return ""
        Return v.Value
    End Function

    '====================
    '== These routines are for backwards compatibility only and should never be used in the future.

    ' Determine whether specified component allows attributes, e.g., whether specified compositor
    ' can have compositor.xxx based attributes -- like PassThroughValues and such stuff at the
    ' component level.

    Public Function IsPassthroughAttributesAllowed() As Boolean
        ' Only Text, Page and an empty Type are refused; every other type, including unlisted
        ' ones, allows passthrough attributes, and IsRecordInfoAttributeAllow returns the same
        ' answer.
        Dim type As String = GetAttribute("Type").ToLowerInvariant
        Select Case type
            Case "Text".ToLowerInvariant
                Return False

            Case "Page".ToLowerInvariant
                'Check parent(aka control group) for other types
                Return False

            Case "", Nothing
                Return False

            Case Else
                Return True
        End Select
    End Function

    ' Wrappers for {internaluse} definitions in Compositor, e.g., access to passthrough attributes
    Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String)
        ' Passes Nothing as the type, which keeps an existing entry's type on update and stores an
        ' empty type on insert.
        CreateOrUpdatePassthroughAttribute(name, value, Nothing)
    End Sub


    Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String, ByVal type As String)
        ' Matches the name case-sensitively through the String-type overload of
        ' AddOrModifyProperty.
        AddOrModifyProperty(name, value, type)
    End Sub

    Public Function GetRawPassthroughAttributeValueWithType(ByVal name As String, ByVal ignoreCase As Boolean) As PassthroughValue
        ' Returns the stored PassthroughValue itself, or Nothing when no key matches.
        Return GetProperty(name, ignoreCase)
    End Function


    'Record Info Manipulation routines
    Public Function IsRecordInfoPropertyExists(ByVal name As String, ByVal ignoreCase As Boolean) As Boolean

        ' The ignore-case path tries the exact key first, then compares every key through
        ' String.Compare, ignoring case under the current culture, so a miss costs one pass over
        ' the whole list.
        If ignoreCase = True Then
            If _RecordInfoList.ContainsKey(name) Then
                Return True
            End If
            Dim enumerator As IEnumerator = GetRecordInfoPropertyNames().GetEnumerator
            While enumerator.MoveNext
                Dim originalName As String = CStr(enumerator.Current)
                If (String.Compare(originalName, name, ignoreCase) = 0) Then
                    Return True
                End If
            End While
            Return False
        End If
        Return _RecordInfoList.ContainsKey(name)
    End Function

    ''' <summary>
    ''' SortedList.Item yields Nothing for a missing key, so the case-sensitive path needs no guard.
    ''' The ignore-case path prefers an exact match, then takes the first key in sorted order that
    ''' equals the name ignoring case; asking for "width" with keys "Height" and "Width" returns the
    ''' Width entry.
    ''' </summary>
    Public Function GetRecordInfoProperty(ByVal name As String, ByVal ignoreCase As Boolean) As RecordInfoValue

        If ignoreCase = False Then
            Dim value As RecordInfoValue = CType(_RecordInfoList.Item(name), RecordInfoValue)
            If Not IsNothing(value) Then
                Return value
            End If
        Else
            Dim innerRecordInfoKey As String
            'try case sensitive search first
            'If not present in there, then we check for the original name of each 
            Dim value As RecordInfoValue = GetRecordInfoProperty(name, False)
            If Not IsNothing(value) Then
                Return value
            End If

            'We will revert back to original search, as of today (6/17/04), and search original name.
            Dim enumerator As IEnumerator = GetRecordInfoPropertyNames().GetEnumerator
            While enumerator.MoveNext
                innerRecordInfoKey = CStr(enumerator.Current)
                If (String.Compare(innerRecordInfoKey, name, ignoreCase) = 0) Then
                    ' Re-reads with the found key's own spelling, since the SortedList itself
                    ' matches case-sensitively.
                    value = GetRecordInfoProperty(innerRecordInfoKey, False)
                    Return value
                End If
            End While
        End If
        ' Reached when no key matches on either path.
        Return Nothing
    End Function

    ''' <summary>
    ''' Exact removal ignores a missing name. The ignore-case path compares with
    ''' InvariantCultureIgnoreCase rather than the current culture used by the lookups, and removes
    ''' only the first match.
    ''' </summary>
    Public Sub RemoveRecordInfoProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
        If ignoreCase = False Then
            _RecordInfoList.Remove(name)
            Return
        End If
        Dim innerRecordInfoKey As String
        Dim allKeysEnumerator As IEnumerator = GetRecordInfoPropertyNames().GetEnumerator
        While allKeysEnumerator.MoveNext()
            innerRecordInfoKey = CStr(allKeysEnumerator.Current)
            If innerRecordInfoKey.Equals(name, StringComparison.InvariantCultureIgnoreCase) Then
                _RecordInfoList.Remove(innerRecordInfoKey)
                ' Leaving the loop right after Remove is required: the key enumerator belongs to
                ' the list just changed, and advancing it would throw InvalidOperationException.
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' Empties the list but keeps the same instance, so a list obtained earlier from
    ''' GetSortedRecordInfoProperties is now empty too.
    ''' </summary>
    Public Sub ClearRecordInfoProperties()
        _RecordInfoList.Clear()
    End Sub

    ''' <summary>
    ''' Exact-case lookup; sets Value on the object the list returns, and reports False without
    ''' adding an entry when none exists.
    ''' </summary>
    Public Function ModifyRecordInfoProperty(ByVal name As String, ByVal value As String) As Boolean
        Dim rivalue As RecordInfoValue = GetRecordInfoProperty(name, False)
        If IsNothing(rivalue) Then
            Return False
        End If
        rivalue.Value = value
        Return True
    End Function

    ''' <summary>
    ''' SortedList.Add throws ArgumentException when the name already exists, so callers that may
    ''' repeat a name use AddOrModifyRecordInfoProperty.
    ''' </summary>
    Public Sub SetRecordInfoProperty(ByVal name As String, ByVal value As String)
        Dim rivalue As New RecordInfoValue(value)
        _RecordInfoList.Add(name, rivalue)
    End Sub

    ''' <summary>
    ''' Both steps match case-sensitively, so "Width" and "width" end up as two separate entries.
    ''' </summary>
    Public Sub AddOrModifyRecordInfoProperty(ByVal name As String, ByVal value As String)
        If IsRecordInfoPropertyExists(name, False) Then
            ModifyRecordInfoProperty(name, value)
        Else
            SetRecordInfoProperty(name, value)
        End If
    End Sub

    ''' <summary>
    ''' Returns the live list; changes made through it bypass these routines.
    ''' </summary>
    Public Function GetSortedRecordInfoProperties() As SortedList
        Return _RecordInfoList
    End Function

    ''' <summary>
    ''' Live key collection in sorted order; the scans above enumerate it, so the list must not
    ''' change during such a scan.
    ''' </summary>
    Public Function GetRecordInfoPropertyNames() As ICollection
        Return _RecordInfoList.Keys
    End Function

    'PassThroughValues Manipulation routines
    Public Function IsPropertyExists(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As Boolean
        ' Mirrors IsRecordInfoPropertyExists for passthrough entries: exact key first, then a
        ' case-insensitive scan under the current culture.
        If ignoreCase = True Then
            If _PassthroughList.ContainsKey(name) Then
                Return True
            End If
            Dim enumerator As IEnumerator = GetPropertyNames().GetEnumerator
            While enumerator.MoveNext
                Dim originalName As String = CStr(enumerator.Current)
                If (String.Compare(originalName, name, ignoreCase) = 0) Then
                    Return True
                End If
            End While
            Return False
        End If
        Return _PassthroughList.ContainsKey(name)
    End Function

    ''' <summary>
    ''' Returns the ToString text of the found PassthroughValue; with no match GetProperty gives
    ''' Nothing and ToString throws NullReferenceException, so callers such as FieldName check
    ''' IsPropertyExists first.
    ''' </summary>
    Public Function GetPropertyString(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As String
        Return GetProperty(name, ignoreCase).ToString()
    End Function

    ''' <summary>
    ''' Same lookup order as GetRecordInfoProperty: exact key, then the first sorted key that
    ''' matches ignoring case, else Nothing.
    ''' </summary>
    Public Function GetProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As PassthroughValue
        If ignoreCase = False Then
            Dim value As PassthroughValue = CType(_PassthroughList.Item(name), PassthroughValue)
            If Not IsNothing(value) Then
                Return value
            End If
        Else
            Dim innerPassThroughKey As String
            'try case sensitive search first
            'If not present in there, then we check for the original name of each 
            Dim value As PassthroughValue = GetProperty(name, False)
            If Not IsNothing(value) Then
                Return value
            End If

            'We will revert back to original search, as of today (6/17/04), and search original name.
            Dim enumerator As IEnumerator = GetPropertyNames().GetEnumerator
            While enumerator.MoveNext
                innerPassThroughKey = CStr(enumerator.Current)
                If (String.Compare(innerPassThroughKey, name, ignoreCase) = 0) Then
                    value = GetProperty(innerPassThroughKey, False)
                    Return value
                End If
            End While
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Uses InvariantCultureIgnoreCase and stops after the first removal, so other keys that differ
    ''' only in case remain.
    ''' </summary>
    Public Sub RemoveProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
        If ignoreCase = False Then
            _PassthroughList.Remove(name)
            Return
        End If
        Dim innerPassThroughKey As String
        Dim allKeysEnumerator As IEnumerator = GetPropertyNames().GetEnumerator
        While allKeysEnumerator.MoveNext()
            innerPassThroughKey = CStr(allKeysEnumerator.Current)
            If innerPassThroughKey.Equals(name, StringComparison.InvariantCultureIgnoreCase) Then
                ' As in RemoveRecordInfoProperty, exiting here keeps the now-invalid key
                ' enumerator from being advanced.
                _PassthroughList.Remove(innerPassThroughKey)
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' Clears whichever list PassthroughList currently holds, which the property setter may have
    ''' replaced.
    ''' </summary>
    Public Sub ClearProperties()
        _PassthroughList.Clear()
    End Sub

    ''' <summary>
    ''' Always changes the found entry's Value, and its Type only when type is not Nothing, so
    ''' ModifyProperty("Width", "10", Nothing) keeps the old type. Returns False without adding when
    ''' nothing matches.
    ''' </summary>
    Public Function ModifyProperty(ByVal name As String, ByVal value As String, ByVal type As String, Optional ByVal ignoreCase As Boolean = False) As Boolean
        Dim pvalue As PassthroughValue = GetProperty(name, ignoreCase)
        If IsNothing(pvalue) Then
            Return False
        End If
        pvalue.Value = value
        If Not IsNothing(type) Then
            pvalue.Type = type
        End If
        Return True
    End Function

    ''' <summary>
    ''' Nothing becomes String.Empty so every stored entry has a type string; a duplicate name makes
    ''' SortedList.Add throw ArgumentException.
    ''' </summary>
    Public Sub SetProperty(ByVal name As String, ByVal value As String, ByVal type As String)
        'Cannot add existing name
        If IsNothing(type) Then
            type = String.Empty
        End If

        Dim pvalue As New PassthroughValue(value, type)
        _PassthroughList.Add(name, pvalue)
    End Sub

    ''' <summary>
    ''' With ignoreCase True, an existing key that differs only in case is updated in place instead
    ''' of a second key being added. The type is never changed here, and a new entry gets an empty
    ''' type.
    ''' </summary>
    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, Optional ByVal ignoreCase As Boolean = False)
        If IsPropertyExists(name, ignoreCase) Then
            ModifyProperty(name, value, Nothing, ignoreCase)
        Else
            SetProperty(name, value, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Stores the enum member name as the type text, then goes through the String-type overload.
    ''' </summary>
    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As GalvaVik.Designer.Cdf.Generated.PassThroughValueType)
        AddOrModifyProperty(name, value, System.Enum.GetName(GetType(PassThroughValueType), type))
    End Sub

    ''' <summary>
    ''' Case-sensitive add-or-update that also sets the type: a Nothing type keeps the existing one
    ''' on update and becomes empty on insert.
    ''' </summary>
    Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As String)
        If IsPropertyExists(name, False) Then
            ModifyProperty(name, value, type, False)
        Else
            SetProperty(name, value, type)
        End If
    End Sub

    ''' <summary>
    ''' Returns the live list, the same one PassthroughList exposes.
    ''' </summary>
    Public Function GetSortedProperties() As SortedList
        Return _PassthroughList
    End Function

    Public Function GetPropertyNames() As ICollection
        Return _PassthroughList.Keys
    End Function

    '== querys management

    Public Function HasQueryDefinition() As Boolean
        ' Reads through the QueryDefinition property, so a value set there is seen here.
        Return Not QueryDefinition Is Nothing
    End Function

    Public Function GetQueryDefinition() As ComponentDefinitionTypes.QueryDefinition
        Return QueryDefinition
    End Function

    Public Function HasQuerys() As Boolean
        ' False both when no list was ever created and when RemoveQuerys emptied it.
        If querys Is Nothing OrElse querys.Count <= 0 Then
            Return False
        End If
        Return True
    End Function

    Public Function GetQuerys() As ArrayList
        Return querys
    End Function

    ''' <summary>
    ''' Reads the Prefix of the first query's right side, which AddQuery fills with the right
    ''' control prefix; later queries are ignored. Returns "" when there are no queries or a key is
    ''' missing, and also when an entry is not a Hashtable, because the Try turns the failed cast
    ''' into "".
    ''' </summary>
    Public Function GetQueryControlName() As String
        Try
            Dim querys As ArrayList = Me.GetQuerys()
            If (Not IsNothing(querys)) AndAlso (querys.Count > 0) Then
                Dim query As Hashtable = CType(querys.Item(0), Hashtable)
                If query.Contains("RightQueryContent") Then
                    Dim rightQueryContent As Hashtable = CType(query.Item("RightQueryContent"), Hashtable)
                    If rightQueryContent.Contains("Prefix") Then
                        Return rightQueryContent.Item("Prefix").ToString()
                    End If
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the same value as GetQueryControlName, with the same fallbacks to "".
    ''' </summary>
    Private Function GetQueryRightControlName() As String
        Try
            Dim querys As ArrayList = Me.GetQuerys()
            If (Not IsNothing(querys)) AndAlso (querys.Count > 0) Then
                Dim query As Hashtable = CType(querys.Item(0), Hashtable)
                If query.Contains("RightQueryContent") Then
                    Dim rightQueryContent As Hashtable = CType(query.Item("RightQueryContent"), Hashtable)
                    If rightQueryContent.Contains("Prefix") Then
                        Return rightQueryContent.Item("Prefix").ToString()
                    End If
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Returns the first query's ForeignKeyName, or "" when it is absent or a cast fails.
    ''' </summary>
    Private Function GetQueryForeignKey() As String
        Try
            Dim querys As ArrayList = Me.GetQuerys()
            If (Not IsNothing(querys)) AndAlso (querys.Count > 0) Then
                Dim query As Hashtable = CType(querys.Item(0), Hashtable)
                If query.Contains("ForeignKeyName") Then
                    Return query.Item("ForeignKeyName").ToString()
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Clears the list but keeps it, so querys stays non-Nothing and AddQuery reuses it.
    ''' </summary>
    Public Sub RemoveQuerys()
        If Not IsNothing(querys) Then
            querys.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Appends one join in the shape shown below. The left side is always typed TableField and the
    ''' right side Control, and these key names are the ones every query getter reads. Duplicate
    ''' queries are not checked for.
    ''' </summary>
    Public Sub AddQuery(ByVal fk As String, ByVal leftPrefix As String, ByVal leftSuffix As String, ByVal rightPrefix As String, ByVal rightSuffix As String)
        '<Querys>
        '	<Query>
        '		<ForeignKeyName>FK_Customers_1</ForeignKeyName>
        '		<LeftQueryContent>
        '			<Type>TableField</Type>
        '			<Prefix>Customers</Prefix>
        '			<Suffix>CustomerID</Suffix>
        '		</LeftQueryContent>
        '		<RightQueryContent>
        '			<Type>Control</Type>
        '			<Prefix>Cust</Prefix>
        '			<Suffix>txtCustomerID</Suffix>
        '		</RightQueryContent>
        '	</Query>
        '</Querys>

        Dim query As New Hashtable

        query.Add("ForeignKeyName", fk)

        ' left part
        Dim leftQueryContent As New Hashtable
        leftQueryContent.Add("Type", "TableField")
        leftQueryContent.Add("Prefix", leftPrefix)
        leftQueryContent.Add("Suffix", leftSuffix)
        query.Add("LeftQueryContent", leftQueryContent)

        ' right part
        Dim rightQueryContent As New Hashtable
        rightQueryContent.Add("Type", "Control")
        rightQueryContent.Add("Prefix", rightPrefix)
        rightQueryContent.Add("Suffix", rightSuffix)
        query.Add("RightQueryContent", rightQueryContent)

        ' The list is created only on the first AddQuery, so every reader above checks querys for
        ' Nothing.
        If IsNothing(querys) Then
            querys = New ArrayList
        End If
        querys.Add(query)
    End Sub

    ''' <summary>
    ''' In every query whose right side has Type Control and a Prefix equal to oldname under a
    ''' case-sensitive match, Prefix becomes newname. Renaming "Cust" to "CustMain" updates the
    ''' AddQuery sample, while a right side with another Type or with Prefix "cust" is left alone.
    ''' </summary>
    Public Sub RenameDriverInQuery(ByVal oldname As String, ByVal newname As String)
        If Not querys Is Nothing Then
            For Each query As Hashtable In querys
                If query.ContainsKey("RightQueryContent") Then
                    Dim rightQueryContent As Hashtable = CType(query("RightQueryContent"), Hashtable)
                    If rightQueryContent.ContainsKey("Type") AndAlso rightQueryContent("Type").ToString.Equals("Control", StringComparison.InvariantCulture) _
                       AndAlso rightQueryContent.ContainsKey("Prefix") AndAlso rightQueryContent("Prefix").ToString.Equals(oldname, StringComparison.InvariantCulture) Then
                        rightQueryContent("Prefix") = newname
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the first query is read; it must hold ForeignKeyName, as AddQuery ensures, because
    ''' ToString on a missing value fails.
    ''' </summary>
    Public Function GetQueryFK() As String
        If querys Is Nothing OrElse querys.Count = 0 Then
            Return ""
        End If
        Dim innerQuery As Hashtable = CType(querys(0), Hashtable)
        Return innerQuery("ForeignKeyName").ToString
    End Function

    ''' <summary>
    ''' Reads the first query's left Prefix, the table side in AddQuery's layout.
    ''' </summary>
    Public Function GetQueryLeftPrefix() As String
        If querys Is Nothing OrElse querys.Count = 0 Then
            Return ""
        End If
        Dim innerQuery As Hashtable = CType(querys(0), Hashtable)
        Dim leftQueryContent As Hashtable = CType(innerQuery("LeftQueryContent"), Hashtable)
        Return leftQueryContent("Prefix").ToString
    End Function

    ''' <summary>
    ''' Unlike the first-query getters, collects the left Suffix of every query in list order: two
    ''' queries on CustomerID and OrderID give {"CustomerID", "OrderID"}, and no queries give an
    ''' empty array. ToArray with the String type needs every suffix to be a String.
    ''' </summary>
    Public Function GetQueryLeftSuffix() As String()
        Dim leftQueryContent As Hashtable

        Dim suffixList As New ArrayList
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each innerQuery As Hashtable In querys
                leftQueryContent = CType(innerQuery("LeftQueryContent"), Hashtable)
                suffixList.Add(leftQueryContent("Suffix"))
            Next
        End If
        Return CType(suffixList.ToArray((GetType(String))), String())
    End Function

    ''' <summary>
    ''' Writes the same newname as the left Suffix of every query that has one, not only the first.
    ''' </summary>
    Public Sub UpdateQueryLeftSuffix(ByVal newname As String)
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each innerQuery As Hashtable In querys
                Dim leftQueryContent As Hashtable = CType(innerQuery("LeftQueryContent"), Hashtable)
                If leftQueryContent.ContainsKey("Suffix") Then
                    leftQueryContent("Suffix") = newname
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same as UpdateQueryLeftSuffix for the right side, the control suffix in AddQuery's layout.
    ''' </summary>
    Public Sub UpdateQueryRightSuffix(ByVal newname As String)
        If Not querys Is Nothing AndAlso querys.Count <> 0 Then
            For Each innerQuery As Hashtable In querys
                Dim rightQueryContent As Hashtable = CType(innerQuery("RightQueryContent"), Hashtable)
                If rightQueryContent.ContainsKey("Suffix") Then
                    rightQueryContent("Suffix") = newname
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the public eventBindings list itself, not a copy.
    ''' </summary>
    Public Function GetAllEventBindings() As IList
        Return eventBindings
    End Function


    Public Property QueryDefinition() As ComponentDefinitionTypes.QueryDefinition
        Get
            Return _queryDefinition
        End Get
        Set(ByVal Value As ComponentDefinitionTypes.QueryDefinition)
            _queryDefinition = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list through the setter redirects every passthrough routine to the new list,
    ''' which must hold PassthroughValue entries because the getters cast each value.
    ''' </summary>
    Public Property PassthroughList() As SortedList

        Get
            Return _PassthroughList
        End Get

        Set(ByVal Value As SortedList)
            _PassthroughList = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the parent whose file path appears in missing-attribute errors; needed after the
    ''' name-and-type constructor and after Clone, which both leave it Nothing.
    ''' </summary>
    Public Sub setParent(ByVal compDef As ComponentDefinition)
        componentDef = compDef
    End Sub

    Public Function getParent() As ComponentDefinition
        Return componentDef
    End Function


End Class
