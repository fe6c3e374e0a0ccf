''' <summary>
''' The grid's layout manager, over a GridLayout. Each LayoutSection becomes a row section
''' (AboveNonRepeater is the Header, Repeater the Repeater, BelowNonRepeater the Totals, any
''' other the Others), and the sections' layouts are joined into one DataLayout whose rows carry
''' their section. Sections that map to the same row section share it, and the first of them
''' gives its header text and default attributes.
''' </summary>
Public Class BaseLayout

    Private _gridLayout As GridLayout
    Private _rowSections As RowSectionType()
    Private _sections As New Hashtable
    Private _dataLayout As DataLayout

    Public Sub New(ByVal gridLayout As GridLayout)
        _gridLayout = gridLayout
        Dim rowSections As New ArrayList
        Dim layouts As New ArrayList
        If gridLayout.LayoutSections IsNot Nothing Then
            For Each section As LayoutSection In gridLayout.LayoutSections
                Dim rowSection As RowSectionType = ToRowSection(section.SectionName)
                If Not rowSections.Contains(rowSection) Then
                    rowSections.Add(rowSection)
                    _sections.Add(rowSection, section)
                End If
                layouts.Add(section.Layout)
            Next
        End If
        _rowSections = DirectCast(rowSections.ToArray(GetType(RowSectionType)), RowSectionType())
        _dataLayout = Join(DirectCast(layouts.ToArray(GetType(DataLayout)), DataLayout()))
    End Sub

    Public Shared Function ToRowSection(ByVal sectionName As SectionNameType) As RowSectionType
        Select Case sectionName
            Case SectionNameType.AboveNonRepeater
                Return RowSectionType.Header
            Case SectionNameType.Repeater
                Return RowSectionType.Repeater
            Case SectionNameType.BelowNonRepeater
                Return RowSectionType.Totals
            Case Else
                Return RowSectionType.Others
        End Select
    End Function

    ''' <summary>
    ''' One layout holding the rows of all the given section layouts in their order, each row's
    ''' Section set from its layout's Name. The rest (table attributes, prolog, epilog, panel
    ''' name) comes from the first layout. Nothing when there is no layout.
    ''' </summary>
    Public Shared Function Join(ByVal layouts As DataLayout()) As DataLayout
        Dim result As DataLayout = Nothing
        Dim rows As New ArrayList
        For Each layout As DataLayout In layouts
            Dim copy As DataLayout = layout.Clone()
            If result Is Nothing Then result = copy
            If copy.Row Is Nothing Then Continue For
            Dim rowSection As RowSectionType = ToRowSection(CType([Enum].Parse(GetType(SectionNameType), layout.Name), SectionNameType))
            For Each row As RowControl In copy.Row
                row.Section = rowSection
                rows.Add(row)
            Next
        Next
        If result IsNot Nothing Then
            result.Row = DirectCast(rows.ToArray(GetType(RowControl)), RowControl())
        End If
        Return result
    End Function

    Public ReadOnly Property DataLayout() As DataLayout
        Get
            Return _dataLayout
        End Get
    End Property

    ''' <summary>
    ''' The row sections in the order the grid shows them.
    ''' </summary>
    Public ReadOnly Property RowSections() As RowSectionType()
        Get
            Return _rowSections
        End Get
    End Property

    ''' <summary>
    ''' The grid type's prototype, its sections joined like the layout's.
    ''' </summary>
    Public Function GetPrototype() As DataLayout
        Return Join(_gridLayout.GetPrototype().DataLayout)
    End Function

    ''' <summary>
    ''' "" when the section has no header row.
    ''' </summary>
    Public Function GetSectionHeaderText(ByVal section As RowSectionType) As String
        Return DirectCast(_sections(section), LayoutSection).SectionHeaderDisplayName
    End Function

    Public Function GetDefaultSelectedColumnIndex() As Integer
        Return _gridLayout.DefaultSelectedColumnIndex
    End Function

    ''' <summary>
    ''' A copy of the section's default cell attributes, the same for every column.
    ''' </summary>
    Public Function GetCellAttribute(ByVal columnIndex As Integer, ByVal section As RowSectionType) As AttributeType()
        Return DirectCast(_sections(section), LayoutSection).GetClonedDefaultAttributes()
    End Function

    ''' <summary>
    ''' A copy of the section's default row attributes.
    ''' </summary>
    Public Function GetRowAttribute(ByVal section As RowSectionType) As AttributeType()
        Return DirectCast(_sections(section), LayoutSection).GetClonedDefaultRowAttributes()
    End Function

End Class
