''' <summary>
''' Wraps one data layout with the header text shown for it and with default cell and row attributes
''' built from the constructor's CSS class, style and scope strings. The constructor derives the
''' header from the layout's name. Initialize then turns the non-empty strings into attribute
''' arrays, which callers receive only as clones.
''' </summary>
Public Structure LayoutSection
    Private _layout As DataLayout
    Private _headerName As String
    Private _defaultAttributes() As AttributeType
    Private _defaultRowAttributes() As AttributeType

#Region " Initialization "

    ''' <summary>
    ''' sectionLayout must not be Nothing because its Name is read at once. Names not listed below
    ''' get an empty header, as do the search and button sections.
    ''' </summary>
    Public Sub New(ByVal sectionLayout As DataLayout, ByVal defaultCSSClass As String, Optional ByVal defaultStyle As String = "", Optional ByVal defaultScope As String = "", Optional ByVal defaultRowClass As String = "")
        Dim headerName As String = ""
        Select Case sectionLayout.Name
            Case "SearchandFilter"
                headerName = ""
            Case "Button"
                headerName = ""
            Case "AboveNonRepeater"
                headerName = "Column headings"
            Case "Repeater"
                headerName = "Table row"
            Case "BelowNonRepeater"
                headerName = "Totals"
            Case "PageButtons"
                headerName = "PageButtons"
        End Select

        _layout = sectionLayout
        Initialize(headerName, defaultCSSClass, defaultStyle, defaultScope, defaultRowClass)
    End Sub

    Private Sub Initialize(ByVal headerName As String, ByVal defaultCSSClass As String, ByVal defaultStyle As String, ByVal defaultScope As String, ByVal defaultRowClass As String)
        _headerName = headerName
        Dim defaultAttributeList As New ArrayList()
        ' Attributes are added in class, style, scope order and empty strings are skipped. For
        ' class "grid", no style and scope "col", the result holds class and scope only.
        If defaultCSSClass <> "" Then
            Dim element As New AttributeType
            element.Name = "class"
            element.AttributeValue = defaultCSSClass
            defaultAttributeList.Add(element)
        End If

        If defaultStyle <> "" Then
            Dim element As New AttributeType
            element.Name = "style"
            element.AttributeValue = defaultStyle
            defaultAttributeList.Add(element)
        End If

        If defaultScope <> "" Then
            Dim element As New AttributeType
            element.Name = "scope"
            element.AttributeValue = defaultScope
            defaultAttributeList.Add(element)
        End If

        'Default Row Attribute
        Dim defaultRowAttributeList As New ArrayList()
        If defaultRowClass <> "" Then
            Dim element As New AttributeType
            element.Name = "class"
            element.AttributeValue = defaultRowClass
            defaultRowAttributeList.Add(element)
        End If

        _defaultAttributes = DirectCast(defaultAttributeList.ToArray(GetType(AttributeType)), AttributeType())
        _defaultRowAttributes = DirectCast(defaultRowAttributeList.ToArray(GetType(AttributeType)), AttributeType())
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property Layout() As DataLayout
        Get
            Return _layout
        End Get
    End Property

    ''' <summary>
    ''' Callers get the output of ClonedAttributes. This structure never hands out the stored
    ''' _defaultAttributes array itself.
    ''' </summary>
    Public Function GetClonedDefaultAttributes() As AttributeType()
        ' A temporary ColumnControl lends its ClonedAttributes logic to the stored array.
        Dim colControl As New ColumnControl()
        colControl.CellAttributes = _defaultAttributes
        Return colControl.ClonedAttributes()
    End Function

    Public Function GetClonedDefaultRowAttributes() As AttributeType()
        ' Uses the same cloning route as above, through a temporary RowControl.
        Dim row As New RowControl
        row.RowAttributes = _defaultRowAttributes
        Return row.ClonedAttributes
    End Function

    Public ReadOnly Property SectionHeaderDisplayName() As String
        Get
            Return _headerName
        End Get
    End Property

    Public ReadOnly Property SectionName() As SectionNameType
        Get
            ' Enum.Parse is case-sensitive here and throws ArgumentException when the layout name
            ' is not a SectionNameType member, so layout names must match the enum exactly.
            Return CType([Enum].Parse(GetType(SectionNameType), _layout.Name), SectionNameType)
        End Get
    End Property

#End Region

End Structure
