' Holds one component definition in two forms that must be kept in step: editable attribute groups
' (one for the component itself, one per named compositor in a sorted dictionary) and an
' XmlSerializer object model of the same document. Loading (the path constructor, FromStrXml,
' FromXml, GetSubComponentAttributeGroups) deserializes into the object model through readCdf, and
' initializeFromXmlDef then copies that model into the groups. Saving (ToStrXml, PrintToFile,
' Clone) goes the other way: RenewSelfXml and getXmlComposedOf rebuild Self and ComposedOf just
' before serializing. Between those points edits touch only the groups, except the version, page
' definition and layout definition, which live only in the object model. The query helpers scan
' the compositor groups by Type, InsideControl, Field and pass-through properties to find panels,
' buttons, field values, labels and filters.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Xml.XPath

' <remarks>
'     Responsibilities:
'         The purpose of this document is to store all the settings that
'           the user will make in the User interface
' </remarks>
Public Class ComponentDefinition
    ''' <summary>
    ''' The XmlSerializer object model that is read from and written to XML. Its Self and ComposedOf
    ''' parts are overwritten from the groups on every ToStrXml, so changes made to them directly
    ''' are lost at the next save. Version, PageDefinition and LayoutDefinition are kept only here.
    ''' </summary>
    Private xmlComponentDefinition As Cdf.Generated.ComponentDefinition
    ''' <summary>
    ''' Attributes of the component itself. Replaced wholesale by initializeFromXmlDef on every load
    ''' and by RenewSelf; every key in it must be one of the names RenewSelfXml maps, or
    ''' serialization throws ArgumentException.
    ''' </summary>
    Private selfAttributeGroup As ComponentAttributeGroup
    ''' <summary>
    ''' Compositor groups keyed by compositor name. Being a SortedList, enumeration follows sorted
    ''' key order, so every "first" match found by the lookup helpers, and the order of ComposedOf
    ''' in saved XML, is by name, not by insertion. The dictionary is public and is also returned
    ''' live by GetAttributeGroups, so changes made through it skip the Page and duplicate checks in
    ''' AddCompositor.
    ''' </summary>
    Public subComponentAttributeGroups As IDictionary = New SortedList(0)
    ''' <summary>
    ''' Set only by the path constructor; GetCdfPath falls back to a path derived from the Layout
    ''' attribute when it is Nothing, and ToXPathDocument reads this file.
    ''' </summary>
    Private myCdfPath As String
    Const noOfRequiredAttributesForImage As Integer = 1

    ''' <summary>
    ''' Compiled schema shared by all instances; validateCdf loads it on first use and reuses the
    ''' same object afterwards.
    ''' </summary>
    Private Shared _CdfSchema As XmlSchema = Nothing

    ''' <summary>
    ''' Blank definition. The self group starts empty, so the saved Self gets only Type Unspecified
    ''' and ReadOnly until attributes are added; Generator and Version are stamped from the running
    ''' designer.
    ''' </summary>
    Public Sub New()
        selfAttributeGroup = New ComponentAttributeGroup(Me)
        xmlComponentDefinition = New Cdf.Generated.ComponentDefinition
        xmlComponentDefinition.Generator = "GalvaVik Designer"
        xmlComponentDefinition.Version = SharedUtils.GetVersionMajorMinor()
    End Sub

    ''' <summary>
    ''' Loads an existing definition from cdfPath; here Generator and Version come from the file
    ''' rather than being stamped.
    ''' </summary>
    Public Sub New(ByVal cdfPath As String)
        myCdfPath = cdfPath
        ' This is the primary constructor that will be used during webForm operations
        Dim cachedCdf As String = CacheUtilsCommon.GetFile(cdfPath)
        FromStrXml(cachedCdf)
    End Sub

    ''' <summary>
    ''' Wraps an already built self group; its parent link is set by RenewSelfXml the first time the
    ''' definition is serialized.
    ''' </summary>
    Public Sub New(ByVal selfAttributes As ComponentAttributeGroup)
        selfAttributeGroup = selfAttributes
        xmlComponentDefinition = New Cdf.Generated.ComponentDefinition
        xmlComponentDefinition.Generator = "GalvaVik Designer"
        xmlComponentDefinition.Version = SharedUtils.GetVersionMajorMinor()
    End Sub

    ''' <summary>
    ''' Swaps in a new self group and rebuilds Self at once, so an unsupported attribute name in it
    ''' throws ArgumentException here rather than at the next save.
    ''' </summary>
    Public Sub RenewSelf(ByVal selfAttributes As ComponentAttributeGroup)
        selfAttributeGroup = selfAttributes
        RenewSelfXml()
    End Sub

    'check for if the containing start element in the document is "ComponentDefinition"
    Public Shared Function IsFileOK(ByVal fInfo As FileInfo) As Boolean
        ' Works as a cheap type check on a file: a missing file, unreadable text or malformed XML
        ' all give False instead of an exception. Only a root element named ComponentDefinition,
        ' in any letter case, gives True; the content is not checked against the schema.
        If Not fInfo.Exists Then Return False

        Dim strContent As String
        Dim doc As XmlDocument

        Try
            strContent = CacheUtilsCommon.GetFile(fInfo.FullName)
            doc = New XmlDocument
            ' External references such as a DTD or entities are not resolved while loading.
            doc.XmlResolver = Nothing
            doc.LoadXml(strContent)
        Catch ex As Exception
            Return False
        Finally
        End Try

        If Not doc Is Nothing AndAlso
        Not doc.DocumentElement Is Nothing AndAlso
        doc.DocumentElement.Name.Equals("ComponentDefinition", StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rebuilds Self from scratch out of the self group, mapping each dictionary entry by key to
    ''' one SelfType property. Type starts as Unspecified and stays so unless a "Type" entry exists.
    ''' Keys not listed in the Select Case throw ArgumentException, so a new self attribute needs a
    ''' case here and a matching copy in initializeFromXmlDef.
    ''' </summary>
    Private Sub RenewSelfXml()
        ' Points the group back at this definition even when it was supplied through a constructor
        ' or RenewSelf.
        selfAttributeGroup.setParent(Me)
        xmlComponentDefinition.Self = New Cdf.Generated.SelfType()

        Dim selfAttributes As IDictionary = selfAttributeGroup.GetAttributes()
        xmlComponentDefinition.Self.Type = Generated.ComponentType.Unspecified
        For Each entry As DictionaryEntry In selfAttributes
            Select Case (entry.Key.ToString())
                Case "Name"
                    xmlComponentDefinition.Self.Name = entry.Value.ToString()
                Case "Type"
                    xmlComponentDefinition.Self.Type = ComponentDefinitionRoutines.ConvertToComponentType(entry.Value.ToString())
                Case "DisplayName"
                    xmlComponentDefinition.Self.DisplayName = entry.Value.ToString()
                Case "Layout"
                    xmlComponentDefinition.Self.Layout = entry.Value.ToString()
                Case "Description"
                    xmlComponentDefinition.Self.Description = entry.Value.ToString()
                Case "GenerateDirectory"
                    xmlComponentDefinition.Self.GenerateDirectory = entry.Value.ToString()
                Case "MenuType"
                    xmlComponentDefinition.Self.MenuType = entry.Value.ToString()
                Case "MenuOrientation"
                    xmlComponentDefinition.Self.MenuOrientation = entry.Value.ToString()
                Case "MasterLayout"
                    xmlComponentDefinition.Self.MasterLayout = entry.Value.ToString()
                Case "GenClassInterfaces"
                    xmlComponentDefinition.Self.GenClassInterfaces = entry.Value.ToString()
                Case "GenClassConstructorCode"
                    xmlComponentDefinition.Self.GenClassConstructorCode = entry.Value.ToString()
                Case "GenClassCustomCode"
                    xmlComponentDefinition.Self.GenClassCustomCode = entry.Value.ToString()
                Case "GenClassCustomCodeInSec1"
                    xmlComponentDefinition.Self.GenClassCustomCodeInSec1 = entry.Value.ToString()
                Case "ReadOnly"
                    ' Boolean.Parse accepts only "True" or "False" in any case, with surrounding
                    ' white space; other text throws FormatException and aborts the save.
                    xmlComponentDefinition.Self.ReadOnly = Boolean.Parse(entry.Value.ToString())
                Case "LoginRequired"
                    xmlComponentDefinition.Self.LoginRequired = entry.Value.ToString()
                Case "CheckSum"
                    xmlComponentDefinition.Self.CheckSum = entry.Value.ToString()
                Case "MenuFileToHilite"
                    xmlComponentDefinition.Self.MenuFileToHilite = entry.Value.ToString()
                Case "MenuHiliteItem"
                    xmlComponentDefinition.Self.MenuHiliteItem = entry.Value.ToString()
                ' Reached for any key not mapped above, which stops serialization of the whole
                ' document.
                Case Else
                    Throw New ArgumentException("Attribute " & entry.Key.ToString() & " on self is not supported")
            End Select

        Next

        ' Event bindings are held outside the attribute dictionary and converted on their own.
        xmlComponentDefinition.Self.EventBindings = ComponentDefinitionRoutines.ConvertToXmlEventBindings(selfAttributeGroup.eventBindings)
    End Sub

    ''' <summary>
    ''' Converts each compositor group to its XML form in sorted key order. An empty dictionary
    ''' gives an array of length zero, since a VB upper bound of -1 declares no elements.
    ''' </summary>
    Private Function getXmlComposedOf() As Cdf.Generated.ContainedComponentType()
        Dim result(subComponentAttributeGroups.Count - 1) As Cdf.Generated.ContainedComponentType
        Dim compositorInfo As DictionaryEntry
        Dim compositorAttributes As ComponentAttributeGroup

        Dim index As Integer = 0
        For Each compositorInfo In subComponentAttributeGroups
            compositorAttributes = CType(compositorInfo.Value, ComponentAttributeGroup)
            result(index) = ComponentDefinitionRoutines.ConvertToXmlCompositor(compositorAttributes)
            index = index + 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the in-memory groups from the freshly deserialized object model; FromStrXml,
    ''' FromXml and GetSubComponentAttributeGroups call it right after readCdf. Optional string
    ''' fields are copied only when present, while Type and ReadOnly are always written. Compositors
    ''' are added to the existing dictionary without clearing it, so loading into an instance that
    ''' already holds a compositor of the same name makes SortedList.Add throw ArgumentException.
    ''' </summary>
    Private Sub initializeFromXmlDef()
        selfAttributeGroup = New ComponentAttributeGroup(Me)
        If xmlComponentDefinition.Self.Name IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("Name", xmlComponentDefinition.Self.Name)
        End If
        selfAttributeGroup.CreateOrUpdateAttribute("Type", xmlComponentDefinition.Self.Type)
        If xmlComponentDefinition.Self.Layout IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("Layout", xmlComponentDefinition.Self.Layout.ToString())
        End If

        If xmlComponentDefinition.Self.GenerateDirectory IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("GenerateDirectory", xmlComponentDefinition.Self.GenerateDirectory.ToString())
        End If

        If xmlComponentDefinition.Self.DisplayName IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("DisplayName", xmlComponentDefinition.Self.DisplayName.ToString())
        End If
        If xmlComponentDefinition.Self.Description IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("Description", xmlComponentDefinition.Self.Description)
        End If

        If xmlComponentDefinition.Self.GenClassInterfaces IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("GenClassInterfaces", xmlComponentDefinition.Self.GenClassInterfaces.ToString())
        End If
        If xmlComponentDefinition.Self.GenClassConstructorCode IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("GenClassConstructorCode", xmlComponentDefinition.Self.GenClassConstructorCode.ToString())
        End If
        If xmlComponentDefinition.Self.GenClassCustomCode IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("GenClassCustomCode", xmlComponentDefinition.Self.GenClassCustomCode.ToString())
        End If
        If xmlComponentDefinition.Self.GenClassCustomCodeInSec1 IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("GenClassCustomCodeInSec1", xmlComponentDefinition.Self.GenClassCustomCodeInSec1.ToString())
        End If

        If xmlComponentDefinition.Self.LoginRequired IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("LoginRequired", xmlComponentDefinition.Self.LoginRequired.ToString())
        End If
        If xmlComponentDefinition.Self.CheckSum IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("CheckSum", xmlComponentDefinition.Self.CheckSum.ToString())
        End If

        If xmlComponentDefinition.Self.MasterLayout IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("MasterLayout", xmlComponentDefinition.Self.MasterLayout.ToString())
        End If

        If xmlComponentDefinition.Self.MenuType IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("MenuType", xmlComponentDefinition.Self.MenuType.ToString())
        End If
        If xmlComponentDefinition.Self.MenuFileToHilite IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("MenuFileToHilite", xmlComponentDefinition.Self.MenuFileToHilite.ToString())
        End If
        If xmlComponentDefinition.Self.MenuHiliteItem IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("MenuHiliteItem", xmlComponentDefinition.Self.MenuHiliteItem.ToString())
        End If
        If xmlComponentDefinition.Self.MenuOrientation IsNot Nothing Then
            selfAttributeGroup.CreateOrUpdateAttribute("MenuOrientation", xmlComponentDefinition.Self.MenuOrientation.ToString())
        End If
        ' ReadOnly is stored as Boolean.ToString, "True" or "False", which is the form
        ' Boolean.Parse in RenewSelfXml reads back.
        selfAttributeGroup.CreateOrUpdateAttribute("ReadOnly", xmlComponentDefinition.Self.ReadOnly.ToString())
        If xmlComponentDefinition.Self.EventBindings IsNot Nothing Then
            ' Left as the new group set it up when the XML has no event bindings.
            selfAttributeGroup.eventBindings = CType(ComponentDefinitionRoutines.ConvertFromXmlEventBindings(xmlComponentDefinition.Self.EventBindings), ArrayList)
        End If

        If xmlComponentDefinition.ComposedOf IsNot Nothing Then
            For Each compositorAttr As Cdf.Generated.ContainedComponentType In xmlComponentDefinition.ComposedOf
                Dim attributeGroup As ComponentAttributeGroup = ComponentDefinitionRoutines.ConvertFromXmlCompositor(compositorAttr)
                attributeGroup.setParent(Me)
                ' Keyed by the compositor's XML Name; two compositors with the same Name make Add
                ' throw.
                subComponentAttributeGroups.Add(compositorAttr.Name, attributeGroup)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies by round trip: ToStrXml serializes the current state and a new instance parses it, so
    ''' the clone is built from XML text and carries the Version, page and layout definitions as
    ''' well. Because ToStrXml runs RenewSelfXml, cloning throws when the self group holds an
    ''' unsupported attribute.
    ''' </summary>
    Public Function Clone() As ComponentDefinition
        Dim xmlString As String = ToStrXml()

        Dim cd As New ComponentDefinition
        cd.FromStrXml(xmlString)

        Return cd
    End Function

    Public Function IsCompositorExisting(ByVal compositorName As String) As Boolean
        Return subComponentAttributeGroups.Contains(compositorName)
    End Function

    ''' <summary>
    ''' Returns a new array in sorted name order; the groups in it are the ones this definition
    ''' holds, so changing one changes the definition.
    ''' </summary>
    Public Function GetCompositors() As ComponentAttributeGroup()
        Dim compositors As ComponentAttributeGroup() = _
        New ComponentAttributeGroup(subComponentAttributeGroups.Count - 1) {}

        Dim enumer As IEnumerator = subComponentAttributeGroups.Keys.GetEnumerator()
        Dim index As Integer = 0

        While (enumer.MoveNext())
            Dim compositorName As String = _
            CType(enumer.Current, String)
            compositors(index) = CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
            index = index + 1
        End While

        Return compositors
    End Function


    ''' <summary>
    ''' Replaces this instance's object model with the one parsed from xmlStr, rebuilds the groups
    ''' from it, and returns the live compositor dictionary. A document without any compositor
    ''' throws ArgumentException, after the state has already been replaced.
    ''' </summary>
    Public Function GetSubComponentAttributeGroups(ByVal xmlStr As String) As IDictionary
        Dim strReader As StringReader = Nothing
        Dim cdfReader As XmlTextReader = Nothing

        Try
            strReader = New StringReader(xmlStr)
            cdfReader = New XmlTextReader(strReader)
        Finally
            If (Not IsNothing(cdfReader)) Then cdfReader.Close()
        End Try

        Try
            strReader = New StringReader(xmlStr)
            cdfReader = New XmlTextReader(strReader)
            ' True selects the Config branch of readCdf.
            readCdf(cdfReader, True)
        Finally
            cdfReader.Close()
        End Try

        initializeFromXmlDef()
        If subComponentAttributeGroups.Count = 0 Then
            Throw New ArgumentException("SubComponentAttributeGroups Doesnot contain ComponentAttributes")
        End If
        Return subComponentAttributeGroups

    End Function

    ''' <summary>
    ''' Throws ArgumentException for an unknown name instead of returning Nothing.
    ''' </summary>
    Public Function GetCompositor(ByVal compositorName As String) As ComponentAttributeGroup
        If Not IsCompositorExisting(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " does not exist")
        End If

        Return CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
    End Function

#Region "Queries"
    'Query Methods available only for Page and Transaction component definitions
    Public Function HasTableControl() As Boolean
        ' Scans compositors for Type "Table"; when the loop ends without a match the function
        ' returns VB's default value, False.
        Dim compositorInfo As DictionaryEntry
        Dim compositorAttributes As ComponentAttributeGroup

        For Each compositorInfo In subComponentAttributeGroups
            compositorAttributes = CType(compositorInfo.Value, ComponentAttributeGroup)
            If compositorAttributes.IsAttributePresent("Type") AndAlso (compositorAttributes.GetAttribute("Type") = "Table") Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Same scan as HasTableControl, for Type "Record".
    ''' </summary>
    Public Function HasRecordControl() As Boolean
        Dim compositorInfo As DictionaryEntry
        Dim compositorAttributes As ComponentAttributeGroup

        For Each compositorInfo In subComponentAttributeGroups
            compositorAttributes = CType(compositorInfo.Value, ComponentAttributeGroup)
            If compositorAttributes.IsAttributePresent("Type") AndAlso (compositorAttributes.GetAttribute("Type") = "Record") Then
                Return True
            End If
        Next
    End Function

    Public Function IsSelfAttributeExisting(ByVal attrName As String) As Boolean
        Return selfAttributeGroup.IsAttributePresent(attrName)
    End Function

    ''' <summary>
    ''' Checks the named compositor's pass-through properties, as opposed to
    ''' IsCompositorAttributeExisting, which checks its attributes; an unknown compositor throws
    ''' ArgumentException.
    ''' </summary>
    Public Function IsCompositorPassThroughAttributeExisting(ByVal compositorName As String, ByVal attrName As String) As Boolean
        'Pass through attributes Cannot be same as Direct target Attributes
        If Not IsCompositorExisting(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " does not exist")
        End If

        Dim attributeGroup As ComponentAttributeGroup = CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        Return attributeGroup.IsPropertyExists(attrName, False)
    End Function

    Public Function IsCompositorAttributeExisting(ByVal compositorName As String, ByVal attrName As String) As Boolean
        ' IsCompositorPassThroughAttributeExisting can be used for checking the Properties present in a compositor
        If Not IsCompositorExisting(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " does not exist")
        End If

        Dim attributeGroup As ComponentAttributeGroup = CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        Return attributeGroup.IsAttributePresent(attrName)
    End Function

    ''' <summary>
    ''' Returns the compositors whose attributes or pass-through properties match every name/value
    ''' pair in queryAttributes. Nothing returns all compositors, and so does an empty list, since
    ''' matchAll then stays True. For each pair an attribute is checked first and a property only
    ''' when no such attribute exists; a name found in neither rejects the compositor. Values are
    ''' compared with String.Equals, which is case-sensitive and ordinal.
    ''' </summary>
    Public Function SelectCompositors(ByVal queryAttributes As IList) As IList
        ' Test For Empty result
        'Does one need to lock the document as the document is being modified
        'While selecting the Compositor
        Dim compositors As IList
        Dim compositorInfo As DictionaryEntry

        'If queryAttributes Is nothing then return all the Compositors
        If queryAttributes Is Nothing Then
            compositors = New ArrayList(subComponentAttributeGroups.Count)
            For Each compositorInfo In subComponentAttributeGroups
                compositors.Add(compositorInfo.Value)
            Next
            Return compositors
        End If
        Dim componentGroup As ComponentAttributeGroup

        compositors = New ArrayList(0)

        For Each compositorInfo In subComponentAttributeGroups
            componentGroup = CType(compositorInfo.Value, ComponentAttributeGroup)
            ' Each Compositor has to be verified against the list of the attributes
            Dim matchAll As Boolean = True

            ' Example: the pairs Type=Table and InsideControl=Panel1 keep only a Table group
            ' inside Panel1; the first mismatch ends the inner loop early.
            For Each queryAttribute As ComponentDefinitionTypes.NameValuePair In queryAttributes
                If componentGroup.IsAttributePresent(queryAttribute.Name) Then
                    Dim componentGroupVal As String = componentGroup.GetAttribute(queryAttribute.Name)
                    ' A present attribute whose value is Nothing counts as a match for any query
                    ' value, so such a group passes a Type=Table query.
                    If Not componentGroupVal Is Nothing Then
                        If Not componentGroupVal.Equals(queryAttribute.Value) Then
                            matchAll = False
                            Exit For
                        End If
                    End If
                ElseIf componentGroup.IsPropertyExists(queryAttribute.Name, False) Then
                    Dim propertyVal As String = componentGroup.GetProperty(queryAttribute.Name, False).Value
                    If Not propertyVal Is Nothing Then
                        If Not propertyVal.Equals(queryAttribute.Value) Then
                            matchAll = False
                            Exit For
                        End If
                    End If
                Else
                    matchAll = False
                    Exit For
                End If
            Next

            If matchAll Then
                compositors.Add(componentGroup)
            End If
        Next
        ' Result order follows the sorted compositor names.
        Return compositors
    End Function

#End Region
    ''' <summary>
    ''' Serializes the current state; Self and ComposedOf are rebuilt from the groups just before
    ''' Serialize, so the string reflects all pending edits. Because the writer wraps a
    ''' StringWriter, the XML declaration carries the StringWriter's UTF-16 encoding, not the UTF-8
    ''' set in settings; PrintToFile rewrites the declaration before saving.
    ''' </summary>
    Public Function ToStrXml() As String
        Dim sw As New StringWriter()
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        settings.Encoding = New UTF8Encoding()
        Dim writer As XmlWriter = XmlWriter.Create(sw, settings)
        Dim serializer As New XmlSerializer(GetType(Cdf.Generated.ComponentDefinition))
        RenewSelfXml()
        xmlComponentDefinition.ComposedOf = getXmlComposedOf()
        serializer.Serialize(writer, xmlComponentDefinition)
        ' Flushing and closing the XmlWriter before reading the StringBuilder makes sure every
        ' buffered character has reached it.
        writer.Flush()
        writer.Close()
        Dim sb As StringBuilder = sw.GetStringBuilder()
        sw.Flush()
        sw.Close()
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reads the file at myCdfPath, so the result shows what is on disk, not unsaved edits; it
    ''' needs an instance built from a path.
    ''' </summary>
    Public Function ToXPathDocument() As XPathDocument
        Return New XPathDocument(myCdfPath)
    End Function

    ''' <summary>
    ''' Parses xmlStr into the object model and then rebuilds the groups from it. Unlike FromXml
    ''' there is no schema validation, only deserialization, and parse failures arrive as
    ''' InvalidOperationException from readCdf.
    ''' </summary>
    Public Sub FromStrXml(ByVal xmlStr As String)
        'Read the Component Def from the given XML string into the Class Members
        Dim cdfReader As XmlTextReader = Nothing
        Dim strReader As StringReader
        Try
            strReader = New StringReader(xmlStr)
            cdfReader = New XmlTextReader(strReader)
            readCdf(cdfReader, False)
        Finally
            cdfReader.Close()
        End Try

        initializeFromXmlDef()
    End Sub

    'add AdvancedConfiguration
    Public Function GetCompDefFromXMLStr(ByVal xmlStr As String) As ComponentDefinition
        'xmlString can contains Page Definantion. Deserialize this string with the Version in the String
        Dim cdfReader As XmlTextReader = Nothing
        ' Parses xmlStr into a separate object model and builds a new definition from it; this
        ' instance is not modified.
        Dim strReader As StringReader

        Dim myXmlComponentDefinition As Cdf.Generated.ComponentDefinition
        Dim serializer As XmlSerializer
        Dim retComDef As ComponentDefinition
        Try
            strReader = New StringReader(xmlStr)
            cdfReader = New XmlTextReader(strReader)
            ' No external references are followed while deserializing.
            cdfReader.XmlResolver = Nothing
            serializer = New XmlSerializer(GetType(Cdf.Generated.ComponentDefinition))

            myXmlComponentDefinition = CType(serializer.Deserialize(cdfReader), Cdf.Generated.ComponentDefinition)

            retComDef = GetCompDefinition(myXmlComponentDefinition)
        Finally
            cdfReader.Close()
            serializer = Nothing
        End Try

        Return retComDef
    End Function

    ''' <summary>
    ''' Builds a new definition holding only the compositors and the page definition of
    ''' genDefinition. Self attributes and the layout definition are not carried over, and Generator
    ''' and Version come from the parameterless constructor rather than from genDefinition.
    ''' </summary>
    Private Function GetCompDefinition(ByVal genDefinition As Cdf.Generated.ComponentDefinition) As ComponentDefinition
        Dim myCompDef As New ComponentDefinition
        If genDefinition.ComposedOf IsNot Nothing Then
            For Each compositorElement As Cdf.Generated.ContainedComponentType In genDefinition.ComposedOf
                Dim attributeGroup As ComponentAttributeGroup = ComponentDefinitionRoutines.ConvertFromXmlCompositor(compositorElement)
                ' Compositors are keyed by their "Name" attribute; a later compositor repeating an
                ' earlier Name is skipped, so the first in XML order wins.
                If Not myCompDef.IsCompositorExisting(attributeGroup.GetAttribute("Name")) Then
                    myCompDef.AddCompositor(attributeGroup.GetAttribute("Name"), attributeGroup)
                End If
            Next
        End If

        Dim pageDef As String = genDefinition.PageDefinition
        ' Stored exactly as deserialized, without adding CDATA markers.
        myCompDef.SetPageDefinition(pageDef, False)

        Return myCompDef
    End Function

    ''' <summary>
    ''' Writes the definition to filePath with a UTF-8 declaration, then reads the written file back
    ''' through the path constructor.
    ''' </summary>
    Public Sub PrintToFile(ByVal filePath As String)
        ' Constructing a Version throws when the stored string is not a valid version, before
        ' anything is serialized or written. Example: "3.1" parses, while "3" or "" throws.
        Dim cdfVersion As Version = New Version(xmlComponentDefinition.Version)
        Dim xmlStr As String = ToStrXml()
        Dim cdfDoc As XmlDocument = New XmlDocument()
        cdfDoc.LoadXml(xmlStr)

        Dim node As Xml.XmlNode
        Dim reloadedDefinition As ComponentDefinition = Nothing

        'add xml declaration before writing
        For Each node In cdfDoc.ChildNodes
            If node.NodeType = XmlNodeType.XmlDeclaration Then
                cdfDoc.RemoveChild(node)
                cdfDoc.InsertBefore(cdfDoc.CreateXmlDeclaration("1.0", "UTF-8", "no"), cdfDoc.DocumentElement)
                Exit For
            End If
        Next

        SharedUtils.WriteXmlFile(filePath, cdfDoc)

        reloadedDefinition = Nothing
        'read the written file back
        If File.Exists(filePath) Then
            ' Reading the file back parses it again, so output that cannot be deserialized
            ' surfaces as an exception from this call.
            reloadedDefinition = New ComponentDefinition(filePath)
        End If
    End Sub

    ''' <summary>
    ''' Loads from raw bytes in two passes over the same buffer: the first only validates against
    ''' the schema, the second deserializes. A reader is forward-only, so a fresh stream and reader
    ''' are made for each pass. A validation error throws InvalidOperationException before the
    ''' object model or groups change; the return value is always an empty string.
    ''' </summary>
    Public Function FromXml(ByVal xmlBuffer() As Byte) As String
        Dim memStream As MemoryStream
        Dim cdfReader As XmlTextReader
        'Read the Component Def from the given XML string into the Class Members

        memStream = New MemoryStream(xmlBuffer)
        cdfReader = New XmlTextReader(memStream)
        validateCdf(cdfReader)
        cdfReader.Close()
        memStream.Close()
        memStream = New MemoryStream(xmlBuffer)
        cdfReader = New XmlTextReader(memStream)
        readCdf(cdfReader, False)
        cdfReader.Close()
        memStream.Close()
        initializeFromXmlDef()
        Return ""
    End Function

    ''' <summary>
    ''' Reads the whole document through a schema-validating reader. With no ValidationEventHandler
    ''' attached, the first validation error is thrown as an exception, which is rewrapped as
    ''' InvalidOperationException carrying only its message.
    ''' </summary>
    Private Function validateCdf(ByVal xmlReader As XmlTextReader) As String
        Dim settings As New XmlReaderSettings()
        Dim validatingReader As XmlReader
        Dim tmp As String

        settings.ValidationType = System.Xml.ValidationType.Schema

        ' The schema is loaded through SharedUtils.GetDesignerPath once under its target
        ' namespace, and the XmlSchema returned by Add is kept in the shared field; later calls
        ' add that cached object instead of reading the file again.
        If IsNothing(_CdfSchema) Then
            _CdfSchema = settings.Schemas.Add("http://www.galvavik.com/designer", _
                       SharedUtils.GetDesignerPath("XML", "CdfSchema.xsd"))
        Else
            settings.Schemas.Add(_CdfSchema)
        End If
        ' As in readCdf, references in the document itself (DTD, entities, schema locations)
        ' are not resolved.
        xmlReader.XmlResolver = Nothing
        settings.XmlResolver = Nothing
        validatingReader = System.Xml.XmlReader.Create(xmlReader, settings)

        ' Read is called until the end because validation happens node by node as the reader
        ' advances.
        Try
            Do While validatingReader.Read()
                tmp = validatingReader.Name   ' To Verify the associated Schema Reader
            Loop
        Catch e As System.Exception
            Dim errMsg As String = e.Message
            Throw New InvalidOperationException(errMsg)
        Finally
            validatingReader.Close()
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Deserializes the reader into xmlComponentDefinition, replacing the previous object model.
    ''' Any failure, including malformed XML, is rethrown as InvalidOperationException carrying only
    ''' the original message, so callers handle that one type and the inner exception is not kept.
    ''' </summary>
    Private Sub readCdf(ByVal cdfReader As XmlTextReader, Optional ByVal Config As Boolean = False)
        Dim serializer As XmlSerializer
        cdfReader.XmlResolver = Nothing
        Try
            If Config Then
                serializer = New XmlSerializer(GetType(Cdf.Generated.ComponentDefinition))
                xmlComponentDefinition = CType(serializer.Deserialize(cdfReader), Cdf.Generated.ComponentDefinition)
            Else
                serializer = New XmlSerializer(GetType(Cdf.Generated.ComponentDefinition))
                xmlComponentDefinition = CType(serializer.Deserialize(cdfReader), Cdf.Generated.ComponentDefinition)
            End If

        Catch e As System.Exception
            Dim errMsg As String = e.Message
            Throw New InvalidOperationException(errMsg)
        Finally
            serializer = Nothing
        End Try
    End Sub

#Region "Page Definition"
    ' <summary> Returns the page definition in the form of XML </summary>
    Public Function GetPageDefinition() As String
        ' Returns the page definition with every CDATA opening and closing marker removed, undoing
        ' SetPageDefinition with makeCdataFlg True. Example: "<![CDATA[<div id=a/>]]>" becomes
        ' "<div id=a/>". Markers are removed anywhere in the text, not only at the ends; Nothing
        ' is returned when no definition is stored.
        If Not xmlComponentDefinition Is Nothing AndAlso Not xmlComponentDefinition.PageDefinition Is Nothing Then
            Dim pageDefinition As String = xmlComponentDefinition.PageDefinition
            pageDefinition = pageDefinition.Replace("<![CDATA[", "")
            pageDefinition = pageDefinition.Replace("]]>", "")
            Return pageDefinition
        End If
        Return Nothing
    End Function

#End Region
#Region "PanelHelpers"
    ''' <summary>
    ''' Panels are compositors of Type "Table" or "Record", returned in sorted name order.
    ''' </summary>
    Public Function GetPanels() As ComponentAttributeGroup()

        Dim lstPanels As New ArrayList
        Dim panelAttributeGroup As ComponentAttributeGroup

        For Each panelAttributeGroup In subComponentAttributeGroups.Values
            If panelAttributeGroup.GetAttribute("Type") = "Table" OrElse panelAttributeGroup.GetAttribute("Type") = "Record" Then
                lstPanels.Add(panelAttributeGroup)
            End If
        Next
        Return CType(lstPanels.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

#End Region

#Region "FieldValue Helper Routines"

    ''' <summary>
    ''' Returns the FieldValue compositors whose InsideControl equals panelControlName; an empty
    ''' name returns an empty array without scanning.
    ''' </summary>
    Public Function GetFieldValues(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstFieldValues As New ArrayList
        Dim fvAttributeGroup As ComponentAttributeGroup

        If panelControlName = "" Then
            Return CType(lstFieldValues.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If

        For Each fvAttributeGroup In subComponentAttributeGroups.Values
            If fvAttributeGroup.GetAttribute("Type") = "FieldValue" AndAlso fvAttributeGroup.GetAttribute("InsideControl") = panelControlName Then
                lstFieldValues.Add(fvAttributeGroup)
            End If
        Next
        Return CType(lstFieldValues.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

    ''' <summary>
    ''' First FieldValue in the panel, in sorted name order, whose Field attribute equals fieldName;
    ''' Nothing if none.
    ''' </summary>
    Public Function GetFieldValue(ByVal panelControlName As String, ByVal fieldName As String) As ComponentAttributeGroup
        Dim lstFieldValues As ComponentAttributeGroup() = GetFieldValues(panelControlName)
        For Each fvAttributeGroup As ComponentAttributeGroup In lstFieldValues
            If fvAttributeGroup.IsAttributePresent("Field") AndAlso fvAttributeGroup.GetAttribute("Field") = fieldName Then
                Return fvAttributeGroup
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the ImageButton in the same panel whose ControlToUpdate pass-through property names
    ''' the field's FieldValue compositor. Example: a FieldValue named "CustomerFV" for field
    ''' "Customer" in "Panel1" matches an ImageButton in "Panel1" whose ControlToUpdate is
    ''' "CustomerFV". Returns Nothing when the field or such a button is absent.
    ''' </summary>
    Public Function GetQuickAddButton(ByVal panelControlName As String, ByVal fieldName As String) As ComponentAttributeGroup
        Dim FieldValue As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If FieldValue Is Nothing Then Return Nothing

        For Each attributeGroup As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If attributeGroup.GetAttribute("Type") = "ImageButton" AndAlso attributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso attributeGroup.IsPropertyExists("ControlToUpdate", False) AndAlso attributeGroup.GetPropertyString("ControlToUpdate", False) = FieldValue.Name Then
                Return attributeGroup
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' First requires some FieldValue for the field to exist, then searches again for one whose
    ''' FieldDisplayStyle is "Image". The result can differ from GetFieldValue's when the field has
    ''' several FieldValues with different styles.
    ''' </summary>
    Public Function GetImageField(ByVal panelControlName As String, ByVal fieldName As String) As ComponentAttributeGroup
        Dim ImageFieldValue As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If ImageFieldValue Is Nothing Then Return Nothing

        For Each attributeGroup As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If attributeGroup.GetAttribute("Type") = "FieldValue" AndAlso attributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso attributeGroup.IsAttributePresent("FieldDisplayStyle") AndAlso attributeGroup.GetAttribute("FieldDisplayStyle") = "Image" AndAlso attributeGroup.IsAttributePresent("Field") AndAlso attributeGroup.GetAttribute("Field") = fieldName Then
                Return attributeGroup
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same two-step search as GetImageField, for FieldDisplayStyle "FileUpload".
    ''' </summary>
    Public Function GetFileUploadField(ByVal panelControlName As String, ByVal fieldName As String) As ComponentAttributeGroup
        Dim FileFieldValue As ComponentAttributeGroup = GetFieldValue(panelControlName, fieldName)
        If FileFieldValue Is Nothing Then Return Nothing

        For Each attributeGroup As ComponentAttributeGroup In subComponentAttributeGroups.Values
            If attributeGroup.GetAttribute("Type") = "FieldValue" AndAlso attributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso attributeGroup.IsAttributePresent("FieldDisplayStyle") AndAlso attributeGroup.GetAttribute("FieldDisplayStyle") = "FileUpload" AndAlso attributeGroup.IsAttributePresent("Field") AndAlso attributeGroup.GetAttribute("Field") = fieldName Then
                Return attributeGroup
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Helpers to access the XML Document"

#Region "Helper routines for Page compositor"

#End Region

#Region "Helpers to access the Panel compoentnts from the Page Component"

#Region "Panel Button Helper Routine"
    ''' <summary>
    ''' Panel buttons are ImageButtons in the panel that have no ControlToUpdate property (buttons
    ''' with one are what GetQuickAddButton finds) and whose InsideItemTemplate is absent or
    ''' "False". GetRowButtons takes the "True" ones, so the two results never overlap.
    ''' </summary>
    Public Function GetPanelButtons(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstPanelButtons As New ArrayList
        Dim panelButtonAttributeGroup As ComponentAttributeGroup

        For Each panelButtonAttributeGroup In subComponentAttributeGroups.Values
            If panelButtonAttributeGroup.GetAttribute("Type") = "ImageButton" AndAlso panelButtonAttributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso Not panelButtonAttributeGroup.IsPropertyExists("ControlToUpdate", False) Then
                Dim insideItemTemplate As Boolean = False
                If panelButtonAttributeGroup.IsAttributePresent("InsideItemTemplate") Then
                    ' Boolean.Parse throws FormatException for text other than True or False.
                    insideItemTemplate = Boolean.Parse(panelButtonAttributeGroup.GetAttribute("InsideItemTemplate"))
                End If
                If insideItemTemplate = False Then
                    lstPanelButtons.Add(panelButtonAttributeGroup)
                End If
            End If
        Next
        Return CType(lstPanelButtons.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function
#End Region

#Region "Row Button Helper Routine"
    ''' <summary>
    ''' Complement of GetPanelButtons: ImageButtons without ControlToUpdate whose InsideItemTemplate
    ''' is explicitly "True". An empty panel name is not handled separately here and is compared
    ''' like any other name.
    ''' </summary>
    Public Function GetRowButtons(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstRowButtons As New ArrayList
        Dim rowButtonAttributeGroup As ComponentAttributeGroup

        For Each rowButtonAttributeGroup In subComponentAttributeGroups.Values
            If rowButtonAttributeGroup.GetAttribute("Type") = "ImageButton" AndAlso rowButtonAttributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso Not rowButtonAttributeGroup.IsPropertyExists("ControlToUpdate", False) Then
                Dim insideItemTemplate As Boolean = False
                If rowButtonAttributeGroup.IsAttributePresent("InsideItemTemplate") Then
                    insideItemTemplate = Boolean.Parse(rowButtonAttributeGroup.GetAttribute("InsideItemTemplate"))
                End If
                If insideItemTemplate = True Then
                    lstRowButtons.Add(rowButtonAttributeGroup)
                End If
            End If
        Next
        Return CType(lstRowButtons.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function
#End Region

#Region "FieldLabel Helper Routine"
    ''' <summary>
    ''' Labels are compositors of Type "FieldSort" or "Literal" in the given panel; an empty name
    ''' returns an empty array.
    ''' </summary>
    Public Function GetFieldLabels(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstFieldLabels As New ArrayList
        Dim fieldLabelAttributeGroup As ComponentAttributeGroup

        If panelControlName = "" Then
            Return CType(lstFieldLabels.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If

        For Each fieldLabelAttributeGroup In subComponentAttributeGroups.Values
            If (fieldLabelAttributeGroup.GetAttribute("Type") = "FieldSort" OrElse fieldLabelAttributeGroup.GetAttribute("Type") = "Literal") AndAlso fieldLabelAttributeGroup.GetAttribute("InsideControl") = panelControlName Then
                lstFieldLabels.Add(fieldLabelAttributeGroup)
            End If
        Next
        Return CType(lstFieldLabels.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function
#End Region

#Region "SearchButton Helper Routine"
    Public Function GetSearchButtons(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstSearchButtons As New ArrayList
        Dim searchButtonAttributeGroup As ComponentAttributeGroup

        ' An empty panel name returns an empty array without scanning.
        If panelControlName = "" Then
            Return CType(lstSearchButtons.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If

        For Each searchButtonAttributeGroup In subComponentAttributeGroups.Values
            ' A group matches when its Type is "Button", its Button-CommandName property is
            ' "Search", and it is inside the given panel.
            If searchButtonAttributeGroup.GetAttribute("Type") = "Button" AndAlso searchButtonAttributeGroup.IsPropertyExists("Button-CommandName", False) AndAlso searchButtonAttributeGroup.GetPropertyString("Button-CommandName", False) = "Search" AndAlso searchButtonAttributeGroup.IsAttributePresent("InsideControl") AndAlso searchButtonAttributeGroup.GetAttribute("InsideControl") = panelControlName Then
                lstSearchButtons.Add(searchButtonAttributeGroup)
            End If
        Next
        Return CType(lstSearchButtons.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function
#End Region

#Region "FieldLabel Helper Routine"
    ''' <summary>
    ''' First label in sorted name order whose Field attribute equals fieldName; Nothing if there is
    ''' none or panelControlName is empty.
    ''' </summary>
    Public Function GetFieldLabel(ByVal panelControlName As String, ByVal fieldName As String) As ComponentAttributeGroup
        Dim lstFieldLabels As ComponentAttributeGroup() = GetFieldLabels(panelControlName)
        For Each fieldLabelAttributeGroup As ComponentAttributeGroup In lstFieldLabels
            If fieldLabelAttributeGroup.IsAttributePresent("Field") AndAlso fieldLabelAttributeGroup.GetAttribute("Field") = fieldName Then
                Return fieldLabelAttributeGroup
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region "Helper routines for Searches/Filters (InsideControl of Panel(Primary/Logical))"

    ' Query Definition Logical
    Public Function GetSearchFilters(ByVal panelControlName As String) As ComponentAttributeGroup()
        ' SearchFilter compositors in the given panel; an empty name gives an empty array.
        Dim lstSearchFilters As New ArrayList
        Dim searchFilterAttributeGroup As ComponentAttributeGroup

        If panelControlName = "" Then
            Return CType(lstSearchFilters.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If

        For Each searchFilterAttributeGroup In subComponentAttributeGroups.Values
            If searchFilterAttributeGroup.GetAttribute("Type") = "SearchFilter" AndAlso searchFilterAttributeGroup.GetAttribute("InsideControl") = panelControlName Then
                lstSearchFilters.Add(searchFilterAttributeGroup)
            End If
        Next
        Return CType(lstSearchFilters.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

#End Region

#Region "Helper routines for Filters (InsideControl of Panel(Primary/Logical)"
    ''' <summary>
    ''' Returns the first FieldFilter or DateFilter in the panel whose Field and FilterOperator
    ''' properties equal the arguments. A candidate must also carry an InternalUse:Table property
    ''' and a FieldDisplayStyle attribute, the same requirements GetFilters applies. An empty panel
    ''' name returns Nothing.
    ''' </summary>
    Public Function GetFilter(ByVal panelControlName As String, ByVal fieldName As String, ByVal filterOperator As String) As ComponentAttributeGroup

        Dim filterAttributeGroup As ComponentAttributeGroup
        If panelControlName = "" Then
            Return Nothing
        End If
        For Each filterAttributeGroup In subComponentAttributeGroups.Values
            If filterAttributeGroup.GetAttribute("Type") = "FieldFilter" OrElse _
            filterAttributeGroup.GetAttribute("Type") = "DateFilter" Then
                If filterAttributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso _
                filterAttributeGroup.IsPropertyExists("InternalUse:Table", False) AndAlso _
                filterAttributeGroup.IsPropertyExists("Field", False) AndAlso _
                filterAttributeGroup.GetPropertyString("Field", False) = fieldName AndAlso _
                filterAttributeGroup.IsAttributePresent("FieldDisplayStyle") AndAlso _
                filterAttributeGroup.IsPropertyExists("FilterOperator", False) AndAlso _
                filterAttributeGroup.GetPropertyString("FilterOperator", False) = filterOperator Then
                    Return filterAttributeGroup
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' All FieldFilter and DateFilter compositors in the panel that have InternalUse:Table and
    ''' Field properties and a FieldDisplayStyle attribute, in sorted name order.
    ''' </summary>
    Public Function GetFilters(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstFilters As New ArrayList
        Dim filterAttributeGroup As ComponentAttributeGroup
        If panelControlName = "" Then
            Return CType(lstFilters.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If
        For Each filterAttributeGroup In subComponentAttributeGroups.Values
            If filterAttributeGroup.GetAttribute("Type") = "FieldFilter" OrElse _
            filterAttributeGroup.GetAttribute("Type") = "DateFilter" Then
                If filterAttributeGroup.GetAttribute("InsideControl") = panelControlName AndAlso filterAttributeGroup.IsPropertyExists("InternalUse:Table", False) AndAlso filterAttributeGroup.IsPropertyExists("Field", False) AndAlso filterAttributeGroup.IsAttributePresent("FieldDisplayStyle") Then
                    lstFilters.Add(filterAttributeGroup)
                End If
            End If
        Next
        Return CType(lstFilters.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function

#End Region

#Region "Helper routines for attributes within the Component (InsideControl of Page )"
    ''' <summary>
    ''' Every compositor of any Type whose InsideControl equals the name; groups without
    ''' InsideControl are skipped before comparing.
    ''' </summary>
    Public Function GetInsideControls(ByVal panelControlName As String) As ComponentAttributeGroup()
        Dim lstAttributeGroups As New ArrayList
        Dim filterAttributeGroup As ComponentAttributeGroup
        If panelControlName = "" Then
            Return CType(lstAttributeGroups.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
        End If
        For Each filterAttributeGroup In subComponentAttributeGroups.Values
            If filterAttributeGroup.IsAttributePresent("InsideControl") AndAlso filterAttributeGroup.GetAttribute("InsideControl") = panelControlName Then
                lstAttributeGroups.Add(filterAttributeGroup)
            End If
        Next
        Return CType(lstAttributeGroups.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())
    End Function
#End Region

#End Region

#End Region
    ''' <summary>
    ''' Counterpart of GetPageDefinition for the layout definition, removing the CDATA markers added
    ''' by SetLayoutDefinition.
    ''' </summary>
    Public Function GetLayoutDefinition() As String
        If Not xmlComponentDefinition Is Nothing AndAlso Not xmlComponentDefinition.LayoutDefinition Is Nothing Then
            Dim layoutDefinition As String = xmlComponentDefinition.LayoutDefinition
            layoutDefinition = layoutDefinition.Replace("<![CDATA[", "")
            layoutDefinition = layoutDefinition.Replace("]]>", "")
            Return layoutDefinition
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses the stored version, padding a two-part value with a zero build so that "3.1" becomes
    ''' 3.1.0 and matches the three-part form written by SetVersion. Any failure, including a
    ''' missing or malformed version string, becomes ArgumentException; with no object model the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetVersion() As Version
        Try
            Dim versionStr As String
            If Not xmlComponentDefinition Is Nothing Then
                versionStr = xmlComponentDefinition.Version
                ' Version needs at least two parts; only a two-part string gets ".0" appended,
                ' while three- and four-part strings pass unchanged.
                If versionStr.Split("."c).Length = 2 Then
                    versionStr &= ".0"
                End If
                Return New Version(versionStr)
            End If
        Catch ex As Exception
            Throw New ArgumentException("Incorrect version for the current page")
        End Try
    End Function

    ''' <summary>
    ''' Returns "" for a version made only of white space, the stored text unchanged otherwise, and
    ''' Nothing when there is no object model.
    ''' </summary>
    Public Function GetVersionInString() As String
        If Not xmlComponentDefinition Is Nothing Then
            If xmlComponentDefinition.Version.Trim() = "" Then
                Return ""
            Else
                Return xmlComponentDefinition.Version
            End If
        End If
    End Function


    Public Sub SetVersion(ByVal version As Version)
        xmlComponentDefinition.Version = version.Major.ToString() & "." & version.Minor.ToString() & "." & version.Build.ToString()
    End Sub

    ''' <summary>
    ''' First Record compositor in sorted name order, or Nothing.
    ''' </summary>
    Public Function GetFirstRecordPanel() As ComponentAttributeGroup
        Dim compositorInfo As DictionaryEntry
        Dim compositorAttributes As ComponentAttributeGroup

        For Each compositorInfo In subComponentAttributeGroups
            compositorAttributes = CType(compositorInfo.Value, ComponentAttributeGroup)
            If compositorAttributes.IsAttributePresent("Type") AndAlso (compositorAttributes.GetAttribute("Type") = "Record") Then
                Return compositorAttributes
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' First Table compositor in sorted name order, or Nothing.
    ''' </summary>
    Public Function GetFirstTablePanel() As ComponentAttributeGroup
        Dim compositorInfo As DictionaryEntry
        Dim compositorAttributes As ComponentAttributeGroup

        For Each compositorInfo In subComponentAttributeGroups
            compositorAttributes = CType(compositorInfo.Value, ComponentAttributeGroup)
            If compositorAttributes.IsAttributePresent("Type") AndAlso (compositorAttributes.GetAttribute("Type") = "Table") Then
                Return compositorAttributes
            End If
        Next
        Return Nothing
    End Function

#Region "Page Definition"


    ''' <summary>
    ''' Stores the page definition in the object model, optionally wrapped in CDATA markers that
    ''' GetPageDefinition strips again; does nothing when there is no object model. The value goes
    ''' out with the next ToStrXml.
    ''' </summary>
    Public Sub SetPageDefinition(ByVal pageDef As String, ByVal makeCdataFlg As Boolean)
        If Not xmlComponentDefinition Is Nothing Then
            If makeCdataFlg Then
                pageDef = "<![CDATA[" & pageDef & "]]>"
            End If
            xmlComponentDefinition.PageDefinition = pageDef
        End If
    End Sub


    ''' <summary>
    ''' Same as SetPageDefinition, for the layout definition.
    ''' </summary>
    Public Sub SetLayoutDefinition(ByVal layoutDef As String, ByVal makeCdataFlg As Boolean)
        If Not xmlComponentDefinition Is Nothing Then
            If makeCdataFlg Then
                layoutDef = "<![CDATA[" & layoutDef & "]]>"
            End If
            xmlComponentDefinition.LayoutDefinition = layoutDef
        End If
    End Sub

#End Region

#Region "Field Value Compositor Helpers"
    ''' <summary>
    ''' Returns the ArrayList stored under the FieldValue compositor's "SpecifiedItems" attribute,
    ''' or Nothing when it has none; an unknown compositor throws ArgumentException. The key match
    ''' is case-sensitive, and a stored value of another type makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Public Function GetFVEnumerations(ByVal fvCompositorName As String) As ArrayList
        Dim enumLst As ArrayList

        If Not subComponentAttributeGroups.Contains(fvCompositorName) Then
            Throw New ArgumentException("FieldValue Compositor " & fvCompositorName & " not found")
        End If

        Dim fvAttributeGroup As ComponentAttributeGroup = _
            CType(subComponentAttributeGroups.Item(fvCompositorName),  _
            ComponentAttributeGroup)
        Dim compositorAttributes As IDictionary = fvAttributeGroup.GetAttributes()
        Dim key As String
        Dim attributeInfo As DictionaryEntry

        enumLst = Nothing
        For Each attributeInfo In compositorAttributes
            key = CType(attributeInfo.Key, String)
            If key.Equals("SpecifiedItems") Then
                enumLst = CType(attributeInfo.Value, ArrayList)
                Exit For
            End If
        Next

        Return enumLst
    End Function
#End Region

    ''' <summary>
    ''' An unknown compositor throws ArgumentException; otherwise the result is whatever
    ''' GetAttribute returns for the name.
    ''' </summary>
    Public Function GetCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String) As String
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
          CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        Return compAttrGrp.GetAttribute(attributeName)
    End Function

    ''' <summary>
    ''' Reads the Value of the named pass-through property; an unknown compositor throws
    ''' ArgumentException.
    ''' </summary>
    Public Function GetCompositorPassthroughAttribute(ByVal compositorName As String, _
                                ByVal attributeName As String) As String
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
          CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        Return compAttrGrp.GetProperty(attributeName, False).Value
    End Function

    ''' <summary>
    ''' Without a stored path, the definition file is taken to sit beside the layout: the Layout
    ''' self attribute is resolved through SharedUtils.GetApplicationPath and the text after its
    ''' last dot is replaced by "xml". Example: a resolved path ending "Orders.html" gives one
    ''' ending "Orders.xml". A resolved path with no dot makes Substring throw.
    ''' </summary>
    Public Function GetCdfPath() As String
        If IsNothing(myCdfPath) Then
            'Name is same as layout name
            Dim Cdfpath As String = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "")
            Dim basePath As String = Cdfpath.Substring(0, Cdfpath.LastIndexOf("."))
            Return basePath & ".xml"
        Else
            Return myCdfPath
        End If
    End Function

    ''' <summary>
    ''' Looks for the layout beside the definition path, trying the .html extension and then .htm on
    ''' the same base name; Nothing when neither file exists.
    ''' </summary>
    Public Function GetLayoutPath() As String
        Dim cdfPath As String = GetCdfPath()
        If cdfPath Is Nothing Then
            cdfPath = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "")
        End If
        Dim basePath As String = cdfPath.Substring(0, cdfPath.LastIndexOf("."))

        ' For Layouts , along with .html we need to look at .htm also
        If System.IO.File.Exists(basePath & ".html") Then
            Return basePath & ".html"
        ElseIf System.IO.File.Exists(basePath & ".htm") Then
            Return basePath & ".htm"
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Same probe as GetLayoutPath, but returns the shared base path without an extension.
    ''' </summary>
    Public Function GetLayoutPathWithoutExt() As String
        Dim cdfPath As String = GetCdfPath()
        If cdfPath Is Nothing Then
            cdfPath = SharedUtils.GetApplicationPath(xmlComponentDefinition.Self.Layout, "")
        End If
        Dim basePath As String = cdfPath.Substring(0, cdfPath.LastIndexOf("."))

        If System.IO.File.Exists(basePath & ".html") Then
            Return basePath
        ElseIf System.IO.File.Exists(basePath & ".htm") Then
            Return basePath
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the live dictionary, not a copy.
    ''' </summary>
    Public Function GetAttributeGroups() As IDictionary
        Return subComponentAttributeGroups
    End Function

#Region "Event Binding Methods"
    ''' <summary>
    ''' Returns the self group's list object itself.
    ''' </summary>
    Public Function GetEventBindingsForSelf() As IList
        Return selfAttributeGroup.eventBindings
    End Function

    Public Function GetSelfAttribute(ByVal attributeName As String) As String
        Return selfAttributeGroup.GetAttribute(attributeName)
    End Function

#End Region

#Region "XmlDocument Modifiers"

    ' Currently these functions remove the node unconditionally

    Public Function RemoveCompositor(ByVal compositorName As String) As Boolean
        'Remove the Compositor from the document

        If Not subComponentAttributeGroups.Contains(compositorName) Then
            ' Removal is unconditional once the name exists, and True is returned whenever no
            ' exception occurs.
            Throw New ArgumentException("Compositor " & compositorName & " is not found in Self")
        End If
        subComponentAttributeGroups.Remove(compositorName)
        Return True
    End Function


    ''' <summary>
    ''' An unknown compositor throws ArgumentException; removal is delegated to RemoveAttribute, and
    ''' True is returned regardless of its result.
    ''' </summary>
    Public Function RemoveCompositorAttribute(ByVal compositorName As String, _
                                ByVal attributeName As String) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        compAttrGrp.RemoveAttribute(attributeName)

        Return True
    End Function

    ''' <summary>
    ''' Unlike the compositor variants, passes on RemoveAttribute's own result.
    ''' </summary>
    Public Function RemoveSelfAttribute(ByVal attributeName As String) As Boolean
        Return selfAttributeGroup.RemoveAttribute(attributeName)
    End Function

    ''' <summary>
    ''' An unknown compositor throws ArgumentException; otherwise always True.
    ''' </summary>
    Public Function RemoveCompositorPassthroughAttribute(ByVal compositorName As String, _
                                ByVal passthroughAttributeName As String, _
                                     Optional ByVal ignoreCase As Boolean = False) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        compAttrGrp.RemoveProperty(passthroughAttributeName, ignoreCase)
        Return True
    End Function

    ''' <summary>
    ''' Removes every pass-through property of the compositor and keeps its attributes.
    ''' </summary>
    Public Sub RemoveCompositorPassthroughAttributes(ByVal compositorName As String)
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        compAttrGrp.ClearProperties()
    End Sub

    ''' <summary>
    ''' A new name that is already another compositor's key throws ArgumentException from
    ''' UpdateCompositorAttribute, and nothing is changed.
    ''' </summary>
    Public Function RenameCompositor(ByVal oldCompositorName As String, _
          ByVal newCompositorName As String) As Boolean
        ' Only the Name attribute is changed; the new key comes from UpdateCompositorAttribute
        ' re-inserting the group under its Name.
        If Not subComponentAttributeGroups.Contains(oldCompositorName) Then
            Throw New ArgumentException("Compositor " & oldCompositorName & " is not found in Self")
        End If

        'Update the Name Attribute which is the Key to sorted list
        Return UpdateCompositorAttribute(oldCompositorName, "Name", newCompositorName)

    End Function


    ''' <summary>
    ''' Adds the group under compositorName, which is not compared with the group's own Name
    ''' attribute; a later UpdateCompositorAttribute moves it to its Name. Page groups and names
    ''' already present throw ArgumentException, checked in that order before anything is stored.
    ''' </summary>
    Public Sub AddCompositor(ByVal compositorName As String, ByVal attrGroup As ComponentAttributeGroup)
        ' Add Compositor to the Document

        Dim nodeType As String = attrGroup.GetAttribute("Type")
        If nodeType = "Page" Then Throw New ArgumentException("Can not add Page type as a compositor")

        If subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " has already been added to Self")
        End If

        subComponentAttributeGroups.Add(compositorName, attrGroup)
        ' The parent is set after insertion, so the group refers back to this definition.
        attrGroup.setParent(Me)
    End Sub

    ''' <summary>
    ''' Removes any compositor with this name before adding; if AddCompositor then throws, for
    ''' example because attrGroup has Type Page, the old compositor stays removed.
    ''' </summary>
    Public Sub AddOrUpdateCompositor(ByVal compositorName As String, ByVal attrGroup As ComponentAttributeGroup)
        ' Replace an existing Compositor of the same name
        If subComponentAttributeGroups.Contains(compositorName) Then
            RemoveCompositor(compositorName)
        End If
        AddCompositor(compositorName, attrGroup)
    End Sub


    ''' <summary>
    ''' Any name is accepted here, but the next save throws in RenewSelfXml unless the name is one
    ''' it maps.
    ''' </summary>
    Public Sub CreateOrUpdateSelfAttribute(ByVal attributeName As String, ByVal attributeValue As String)
        selfAttributeGroup.CreateOrUpdateAttribute(attributeName, attributeValue)
    End Sub

    Public Function UpdateSelfAttribute(ByVal attributeName As String, ByVal attributeValue As String) As Boolean
        'Update the  attribute in the Self
        Return selfAttributeGroup.UpdateAttribute(attributeName, attributeValue)
    End Function

    ''' <summary>
    ''' Changes a compositor attribute without re-keying; changing Name this way makes the
    ''' dictionary key and the Name attribute differ, whereas RenameCompositor and
    ''' UpdateCompositorAttribute move the key.
    ''' </summary>
    Public Function CreateOrUpdateCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String, ByVal attributeValue As String) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        Return compAttrGrp.CreateOrUpdateAttribute(attributeName, attributeValue)
    End Function

    ''' <summary>
    ''' The three overloads differ only in the third argument passed to AddOrModifyProperty: the
    ''' literal False here, a type name as text, or a PassThroughValueType.
    ''' </summary>
    Public Function CreateOrUpdateCompositorPassthroughAttribute(ByVal compositorName As String, _
    ByVal attributeName As String, ByVal attributeValue As String) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        compAttrGrp.AddOrModifyProperty(attributeName, attributeValue, False)

        Return True
    End Function

    Public Function CreateOrUpdateCompositorPassthroughAttribute(ByVal compositorName As String, _
    ByVal attributeName As String, ByVal attributeValue As String, ByVal attributeType As String) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        compAttrGrp.AddOrModifyProperty(attributeName, attributeValue, attributeType)

        Return True
    End Function

    Public Function CreateOrUpdateCompositorPassthroughAttribute(ByVal compositorName As String, _
    ByVal attributeName As String, ByVal attributeValue As String, ByVal attributeType As Cdf.Generated.PassThroughValueType) As Boolean
        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
           CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        compAttrGrp.AddOrModifyProperty(attributeName, attributeValue, attributeType)

        Return True
    End Function

    ''' <summary>
    ''' Stores enumerations under "SpecifiedItems" in the dictionary returned by the group's
    ''' GetAttributes, replacing any earlier list; GetFVEnumerations reads the same key.
    ''' </summary>
    Public Function CreateOrUpdateFVEnumerations(ByVal fvCompositorName As String, _
          ByVal enumerations As ArrayList) As Boolean
        Dim compositorAttributes As IDictionary

        If Not subComponentAttributeGroups.Contains(fvCompositorName) Then
            Throw New ArgumentException("Compositor " & fvCompositorName & " not found")
        End If

        Dim fvAttributeGroup As ComponentAttributeGroup = _
            CType(subComponentAttributeGroups.Item(fvCompositorName), _
            ComponentAttributeGroup)

        compositorAttributes = fvAttributeGroup.GetAttributes()

        If compositorAttributes.Contains("SpecifiedItems") Then
            compositorAttributes.Item("SpecifiedItems") = enumerations
        Else
            compositorAttributes.Add("SpecifiedItems", enumerations)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Updates one attribute and then re-inserts the group under its current Name attribute, which
    ''' is how RenameCompositor changes the key. Example: renaming "Grid1" to "Grid2" checks that
    ''' "Grid2" is free, sets Name, removes key "Grid1" and adds key "Grid2". For any other
    ''' attribute the group is removed and re-added under its unchanged Name.
    ''' </summary>
    Public Function UpdateCompositorAttribute _
        (ByVal compositorName As String, ByVal attributeName As String, _
          ByVal attributeValue As String) As Boolean

        'Update the Compositor Attribute in the dictionary

        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim compAttrGrp As ComponentAttributeGroup = _
         CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)
        ' Checked before the update, so a clash leaves the group and the dictionary untouched;
        ' renaming to the current name is allowed.
        If attributeName = "Name" AndAlso attributeValue <> compositorName AndAlso subComponentAttributeGroups.Contains(attributeValue) Then
            Throw New ArgumentException("Compositor " & attributeValue & " has already been added to Self")
        End If

        Dim retVal As Boolean = compAttrGrp.UpdateAttribute(attributeName, attributeValue)

        If subComponentAttributeGroups.Contains(compositorName) Then
            subComponentAttributeGroups.Remove(compositorName)
        End If
        ' If the group's Name differs from the key it was stored under, it moves to its Name here.
        subComponentAttributeGroups.Add(compAttrGrp.GetAttribute("Name"), compAttrGrp)

        Return retVal
    End Function

    ''' <summary>
    ''' Replaces the compositor's query definition with the given object; an unknown compositor
    ''' throws ArgumentException.
    ''' </summary>
    Public Function setQueryDefinitionInCompositor(ByVal compositorName As String, _
                        ByVal queryDefinition As ComponentDefinitionTypes.QueryDefinition) As Boolean
        ' Set the Query Definition back in the Component Branch of the Compositor

        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If
        Dim compAttrGrp As ComponentAttributeGroup = _
         CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        compAttrGrp.QueryDefinition = queryDefinition

        Return True
    End Function

#Region " Event bindings routines "
    ''' <summary>
    ''' An ArrayList is stored as given, so later changes by the caller show in this definition; any
    ''' other IList is copied into the existing list after clearing it.
    ''' </summary>
    Public Function setEventBindingsInSelf(ByVal eventBindings As IList) As Boolean
        ' Set the Event Bindings back in the Self Branch of the CDF
        If TypeOf eventBindings Is ArrayList Then
            selfAttributeGroup.eventBindings = CType(eventBindings, ArrayList)
        Else
            ' Clear and AddRange keep the same list object, so references to it held elsewhere see
            ' the new bindings.
            selfAttributeGroup.eventBindings.Clear()
            selfAttributeGroup.eventBindings.AddRange(eventBindings)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rule as setEventBindingsInSelf, applied to the named compositor; an unknown compositor
    ''' throws ArgumentException.
    ''' </summary>
    Public Function setEventBindingsInCompositor(ByVal compositorName As String, _
                                      ByVal eventBindings As IList) As Boolean
        ' Set the Event Bindings back in the Compositor

        If Not subComponentAttributeGroups.Contains(compositorName) Then
            Throw New ArgumentException("Compositor " & compositorName & " not found")
        End If

        Dim compAttrGrp As ComponentAttributeGroup = _
                     CType(subComponentAttributeGroups.Item(compositorName), ComponentAttributeGroup)

        If TypeOf eventBindings Is ArrayList Then
            compAttrGrp.eventBindings = CType(eventBindings, ArrayList)
        Else
            compAttrGrp.eventBindings.Clear()
            compAttrGrp.eventBindings.AddRange(eventBindings)
        End If
        Return True
    End Function
#End Region
#End Region
End Class
