''' <summary>
''' Holds one designer grid's kind and sections, and derives from them a default selected column, a
''' prototype layout file for the kind and the list of section layouts. The constructor stores the
''' sections before it scans them, because the scan reads the stored array. The scan runs only when
''' auto scroll is requested for a table data view. In every other case the index stays zero. A copy
''' of this structure shares the same sections array.
''' </summary>
Public Structure GridLayout
    Private _gridType As GridType
    Private _layoutSections() As LayoutSection
    Private _defaultSelectedColumnIndex As Integer

    Public Sub New(ByVal gridKind As GridType, ByVal sections() As LayoutSection, Optional ByVal shouldApplyAutoScroll As Boolean = False)
        _gridType = gridKind
        _layoutSections = sections

        If shouldApplyAutoScroll Then
            If gridKind = GridType.TableControlDataView Then
                ' Only table data views look for a column holding generated tags; record panels,
                ' buttons and the other kinds keep column zero.
                _defaultSelectedColumnIndex = GetDefaultSelectedColumnIndex(sections)
            Else
                _defaultSelectedColumnIndex = 0
            End If
        Else
            _defaultSelectedColumnIndex = 0
        End If
    End Sub


    'Search for the first column whose value contains GEN:FIELDVALUE, GEN:FIELDLABEL, GEN:TABLE or GEN:RECORD and return its column index
    Private Function GetDefaultSelectedColumnIndex(ByVal sections() As LayoutSection) As Integer

        ' This sentinel sits above any realistic column index. A match lowers it, and if it
        ' survives the scan the function returns zero.
        Const invalidColumnIndex As Integer = 999999
        Dim selectedColumnIndex As Integer = invalidColumnIndex

        Dim section As LayoutSection
        If Not (sections Is Nothing) Then
            ' First go through the sections
            For Each section In _layoutSections
                If Not section.Layout Is Nothing Then
                    If Not section.Layout.Row Is Nothing Then
                        ' Get rows
                        Dim row As RowControl
                        ' Because it is declared with an initializer inside the section loop, it
                        ' starts false for each section, so each section contributes only its
                        ' first row that holds a tagged cell.
                        Dim foundDefaultColumnInRow As Boolean = False
                        For Each row In section.Layout.Row
                            If Not row Is Nothing AndAlso Not row.Cell Is Nothing Then
                                ' Now go through the cell
                                Dim colStartIndex As Integer = 0
                                Dim j As Integer
                                For j = 0 To row.Cell.Length - 1
                                    ' The span is added before the test, so colStartIndex - 1 is
                                    ' the last column the cell covers. With spans 2 and 1, a tag
                                    ' in the first cell gives 1 and a tag in the second gives 2.
                                    colStartIndex += row.Cell(j).CellSpan
                                    If Not row.Cell(j).Value Is Nothing Then
                                        ' The value passes through InvariantUCase before it is
                                        ' compared with the upper-case tag literals below.
                                        Dim cellValue_UC As String = BaseClasses.Utils.StringUtils.InvariantUCase(row.Cell(j).Value)
                                        Dim containsField As Boolean
                                        containsField = cellValue_UC.Contains("GEN:FIELDVALUE") _
                                            OrElse cellValue_UC.Contains("GEN:FIELDLABEL") _
                                            OrElse cellValue_UC.Contains("GEN:TABLE") _
                                            OrElse cellValue_UC.Contains("GEN:RECORD")
                                        If containsField Then
                                            ' Keeps the smallest index across sections, so a tag
                                            ' at column 1 in a later section beats one at column 3
                                            ' in an earlier section.
                                            If (colStartIndex - 1) < selectedColumnIndex Then
                                                selectedColumnIndex = colStartIndex - 1
                                            End If
                                            foundDefaultColumnInRow = True
                                            ' Only the first tagged cell in a row counts; cells to
                                            ' its right are not examined.
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            If foundDefaultColumnInRow Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

        End If

        If selectedColumnIndex = invalidColumnIndex Then
            Return 0
        End If

        Return selectedColumnIndex
    End Function

    Public ReadOnly Property DefaultSelectedColumnIndex() As Integer
        Get
            Return _defaultSelectedColumnIndex
        End Get
    End Property

    Public Function GetPrototype() As LayoutDefinition
        Dim prototypeFilePath As String = ""
        Select Case _gridType
            Case GridType.Button
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Button.xml")
            Case GridType.TableControlDataView
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Table Panel.xml")
            Case GridType.RecordControlDataView
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Record Panel.xml")
            Case GridType.SearchandFilter
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Search and Filter.xml")
            Case GridType.PageButton
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Page Button.xml")
            Case GridType.EmptyPanel
                prototypeFilePath = SharedUtils.GetCombinedPath("LayoutDefinition", "Prototype", "Empty Panel.xml")
        End Select

        ' Each of the six GridType members maps to its own XML file under
        ' LayoutDefinition/Prototype, which is read through GetFromXML on every call.
        Return LayoutDefinition.GetFromXML(prototypeFilePath)
    End Function

    Public ReadOnly Property LayoutSections() As LayoutSection()
        Get
            ' Returns the stored array itself, not a copy, so changes a caller makes to its
            ' elements show up in this layout.
            Return _layoutSections
        End Get
    End Property

    Public Function GetDataLayouts() As DataLayout()
        Dim layouts As New ArrayList()
        ' A default-constructed GridLayout has no sections, and the result is then an empty array.
        If Not _layoutSections Is Nothing Then
            Dim section As LayoutSection
            For Each section In _layoutSections
                ' Layouts keep section order, and a section whose Layout is Nothing yields a
                ' Nothing entry.
                layouts.Add(section.Layout)
            Next
        End If
        Return DirectCast(layouts.ToArray(GetType(DataLayout)), DataLayout())
    End Function

End Structure
