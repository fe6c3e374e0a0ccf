Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Root of an options file: the master option set that ships with the designer
''' (Designer\AppwizardOptions.xml) and an application's AppInfo.xml share this form.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlRootAttribute("AppwizardOptions")> _
Public Class AppwizardOptions
    Inherits OptionGroup

    Private Const MASTER_FILE_NAME As String = "AppwizardOptions.xml"

    ''' <summary>
    ''' A fresh copy of the master option set.
    ''' </summary>
    Public Shared Function GetFromXML() As AppwizardOptions
        ' The text comes from CacheUtilsCommon.GetFile, which keeps .xml files cached until their
        ' last write time changes. FromString still deserializes a new object graph on every call,
        ' so a caller can change the result without affecting later calls.
        Return FromString(CacheUtilsCommon.GetFile(SharedUtils.GetDesignerPath("", MASTER_FILE_NAME)))
    End Function

    ''' <summary>
    ''' The master option set with the application's file laid over it: its values replace the
    ''' master's, and options or groups the master lacks are added.
    ''' </summary>
    Public Shared Function GetFromXML(ByVal file As FileInfo) As AppwizardOptions
        ' The master is loaded first and the application file is laid over it. For example, a
        ' master holding A=1 and B=2 and a file holding A=5 and C=7 give A=5, B=2, then C appended
        ' last. For A, the master's type, order, browsable and valuedescriptor are kept.
        Dim master As AppwizardOptions = GetFromXML()
        master.Overlay(FromString(CacheUtilsCommon.GetFile(file.FullName)))
        Return master
    End Function

    Public Shared Sub SaveToXML(ByVal filePath As String, ByVal options As AppwizardOptions)
        Dim doc As New XmlDocument
        ' The object is serialized into an XmlDocument rather than straight to disk, so a
        ' declaration can be added and the file written through SharedUtils.WriteXmlFile. The
        ' nodes are committed to the document when the Using block closes the writer.
        Using w As XmlWriter = doc.CreateNavigator().AppendChild()
            Dim ns As New XmlSerializerNamespaces
            ' Registering the empty prefix and namespace stops the serializer from adding the xsi
            ' and xsd namespace declarations to the root element.
            ns.Add("", "")
            Dim ser As New XmlSerializer(GetType(AppwizardOptions))
            ser.Serialize(w, options, ns)
        End Using
        ' The navigator's writer emits no XML declaration, so one is inserted ahead of the root.
        ' This runs after the writer is closed, once DocumentElement exists.
        doc.InsertBefore(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing), doc.DocumentElement)
        SharedUtils.WriteXmlFile(filePath, doc)
    End Sub

    Private Shared Function FromString(ByVal xml As String) As AppwizardOptions
        Using r As New StringReader(xml)
            ' Text whose root element is not AppwizardOptions, or text that is malformed, makes
            ' Deserialize throw InvalidOperationException.
            Return CType(New XmlSerializer(GetType(AppwizardOptions)).Deserialize(r), AppwizardOptions)
        End Using
    End Function

    ''' <summary>
    ''' Lays the table's values (display values turned back into real ones) over these options.
    ''' </summary>
    Public Sub UpdateAppwizardOptions(ByVal pt As PropertyTable)
        ' A Nothing table leaves the options unchanged.
        If IsNothing(pt) Then Return
        ' The table is first rebuilt into an unnamed group tree with real values, then merged by
        ' name. Only values of existing options change, and entries unknown to these options are
        ' appended.
        Overlay(FromPropertyTable(pt))
    End Sub

    ''' <summary>
    ''' The group (Nothing: all options) as nested PropertyTables holding display values.
    ''' </summary>
    Public Function GetPropertyTable(ByVal group As OptionGroup) As PropertyTable
        ' Nothing means the whole option set. Recursive calls pass each nested group in turn.
        If IsNothing(group) Then group = Me
        Dim pt As New PropertyTable
        If Not IsNothing(group.option) Then
            For Each o As AppOption In group.option
                Dim ps As New PropertySpec(o.name, o.type)
                ps.ValueDescriptor = o.valuedescriptor
                ps.Browsable = o.browsable
                ps.PropertyOrder = o.order
                ' A missing value is shown as "" without going through the display conversion.
                ' FromPropertyTable later converts that "" back through GetRealFromDisplayValue.
                If IsNothing(o.value) Then
                    ps.Value = ""
                Else
                    ps.Value = AppInfoSettings.GetDisplayFromRealValue(o.value, o.valuedescriptor)
                End If
                pt.Add(ps)
            Next
        End If
        If Not IsNothing(group.group) Then
            For Each g As OptionGroup In group.group
                ' A nested group becomes a spec whose value is itself a PropertyTable.
                ' FromPropertyTable tells groups from options by that value's type, not by the
                ' type name given here.
                Dim ps As New PropertySpec(g.name, GetType(PropertyTable).FullName)
                ps.Value = GetPropertyTable(g)
                pt.Add(ps)
            Next
        End If
        Return pt
    End Function

    Private Shared Function FromPropertyTable(ByVal pt As PropertyTable) As OptionGroup
        Dim result As New OptionGroup
        Dim options As New List(Of AppOption)
        Dim groups As New List(Of OptionGroup)
        For Each ps As PropertySpec In pt.Properties
            ' Each spec becomes a group when its value is a PropertyTable, and an option
            ' otherwise. For example, specs Title="X" and Layout=(table) give one option, Title,
            ' and one group, Layout.
            If TypeOf ps.Value Is PropertyTable Then
                Dim g As OptionGroup = FromPropertyTable(CType(ps.Value, PropertyTable))
                g.name = ps.Name
                groups.Add(g)
            Else
                Dim o As New AppOption
                o.name = ps.Name
                o.type = ps.TypeName
                o.browsable = ps.Browsable
                o.order = ps.PropertyOrder
                o.valuedescriptor = ps.ValueDescriptor
                ' A Nothing value leaves o.value Nothing. Overlay then copies that Nothing over
                ' the matching option's value.
                If Not IsNothing(ps.Value) Then
                    ' The invariant culture makes non-string values such as numbers turn into the
                    ' same text on any machine before conversion.
                    o.value = AppInfoSettings.GetRealFromDisplayValue(Convert.ToString(ps.Value, System.Globalization.CultureInfo.InvariantCulture), ps.ValueDescriptor)
                End If
                options.Add(o)
            End If
        Next
        ' Both arrays are always set, empty rather than Nothing, so Overlay's loops simply do
        ' nothing when a table has no options or no groups.
        result.option = options.ToArray()
        result.group = groups.ToArray()
        Return result
    End Function
End Class

''' <summary>
''' A named set of options and nested groups.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class OptionGroup

    Private nameField As String

    Private optionField() As AppOption

    Private groupField() As OptionGroup

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Each option is written as a repeated "option" child element directly inside the group, with
    ''' no wrapping element. Groups nest the same way as "group" elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("option")> _
    Public Property [option]() As AppOption()
        Get
            Return Me.optionField
        End Get
        Set(ByVal value As AppOption())
            Me.optionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("group")> _
    Public Property group() As OptionGroup()
        Get
            Return Me.groupField
        End Get
        Set(ByVal value As OptionGroup())
            Me.groupField = value
        End Set
    End Property

    ''' <summary>
    ''' Takes src's values for options of the same name, recursing into groups of the same name;
    ''' src's other options and groups are added.
    ''' </summary>
    Friend Sub Overlay(ByVal src As OptionGroup)
        If Not IsNothing(src.option) Then
            For Each o As AppOption In src.option
                Dim target As AppOption = Nothing
                ' Array.Find returns the first option with an equal name, so a duplicate name
                ' later in the array is never updated.
                If Not IsNothing(Me.option) Then target = Array.Find(Me.option, Function(x) x.name = o.name)
                If IsNothing(target) Then
                    ' The appended option is src's own object, not a copy, so both trees share it
                    ' afterwards.
                    Me.option = Append(Me.option, o)
                Else
                    ' Only the value is taken from src. Type, order, browsable and valuedescriptor
                    ' stay as they were.
                    target.value = o.value
                End If
            Next
        End If
        If Not IsNothing(src.group) Then
            For Each g As OptionGroup In src.group
                Dim target As OptionGroup = Nothing
                If Not IsNothing(Me.group) Then target = Array.Find(Me.group, Function(x) x.name = g.name)
                If IsNothing(target) Then
                    ' An unmatched group is shared by reference along with all of its contents.
                    Me.group = Append(Me.group, g)
                Else
                    ' A matched group is merged recursively, so nested options are matched by name
                    ' within that group only.
                    target.Overlay(g)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new array of length n+1 on every call. A Nothing array counts as empty.
    ''' </summary>
    Private Shared Function Append(Of T)(ByVal arr As T(), ByVal item As T) As T()
        Dim l As New List(Of T)
        If Not IsNothing(arr) Then l.AddRange(arr)
        l.Add(item)
        Return l.ToArray()
    End Function
End Class

''' <summary>
''' One option: its real value as text, its type name, and what the options grid shows.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class AppOption

    Private nameField As String

    ''' <summary>
    ''' The initial value equals the DefaultValueAttribute below. The serializer therefore omits
    ''' type="System.String", and reading it back without the attribute restores the same value.
    ''' browsable True and order 0 behave the same way.
    ''' </summary>
    Private typeField As String = "System.String"

    Private browsableField As Boolean = True

    Private orderField As Integer

    Private valueField As String

    Private valuedescriptorField As ValueDescriptor

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute("System.String")> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(True)> _
    Public Property browsable() As Boolean
        Get
            Return Me.browsableField
        End Get
        Set(ByVal value As Boolean)
            Me.browsableField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(), _
     System.ComponentModel.DefaultValueAttribute(0)> _
    Public Property order() As Integer
        Get
            Return Me.orderField
        End Get
        Set(ByVal value As Integer)
            Me.orderField = value
        End Set
    End Property

    ''' <summary>
    ''' value and valuedescriptor carry no XmlAttribute, so they are written as child elements named
    ''' "value" and "valuedescriptor".
    ''' </summary>
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

    Public Property valuedescriptor() As ValueDescriptor
        Get
            Return Me.valuedescriptorField
        End Get
        Set(ByVal value As ValueDescriptor)
            Me.valuedescriptorField = value
        End Set
    End Property
End Class

''' <summary>
''' The allowed values of an option: a ValueList or a ValueRange.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ValueDescriptor

    Private itemField As Object

    ''' <summary>
    ''' The element name selects the type: &lt;valuelist&gt; reads as ValueList and
    ''' &lt;valuerange&gt; as ValueRange. Serializing an Item of any other type throws.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("valuelist", GetType(ValueList)), _
     System.Xml.Serialization.XmlElementAttribute("valuerange", GetType(ValueRange))> _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set(ByVal value As Object)
            Me.itemField = value
        End Set
    End Property
End Class

<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ValueList

    ''' <summary>
    ''' The choices are written as repeated "optionitem" elements, in array order.
    ''' </summary>
    Private optionitemField() As OptnListItem

    <System.Xml.Serialization.XmlElementAttribute("optionitem")> _
    Public Property optionitem() As OptnListItem()
        Get
            Return Me.optionitemField
        End Get
        Set(ByVal value As OptnListItem())
            Me.optionitemField = value
        End Set
    End Property
End Class

''' <summary>
''' One choice of a ValueList: the text shown and the value stored.
''' </summary>
<System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class OptnListItem

    Private displaynameField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property displayname() As String
        Get
            Return Me.displaynameField
        End Get
        Set(ByVal value As String)
            Me.displaynameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class
