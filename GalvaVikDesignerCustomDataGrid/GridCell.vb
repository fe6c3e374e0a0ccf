' A DataGridView text cell that holds markup, parses it with ASPXParser, and shows one line per
' parsed tag that has an identifier instead of the raw text. Assigning Value goes through
' SetValue, which rebuilds the parser, the parallel identifier and tag arrays, the joined display
' string and the required size. Painting, mouse hit-testing and tag selection all read those
' arrays, so display line i always belongs to tag i. Merged blocks are modelled by SpannedBy
' pointing at an anchor cell whose rowspan and colspan attributes give the block size; Border
' works out which edges are outer ones. Editing methods change the parsed tree and write its text
' back to Value, which parses it again.
Imports System.Windows.Forms
Imports Parser
Imports System.Drawing

Public Class GridCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Identifier text per display line, built in SetValue in the same loop as _displayedTag, so
    ''' both arrays always have the same length and order.
    ''' </summary>
    Private _formattedStringArray() As String = New ArrayList().ToArray(GetType(String))
    ''' <summary>
    ''' The identifiers joined by line breaks and trimmed; GetFormattedValue returns this rather
    ''' than the raw markup.
    ''' </summary>
    Private _formattedValueString As String = ""
    ''' <summary>
    ''' Tags that have an identifier, one per display line; index i pairs with
    ''' _formattedStringArray(i).
    ''' </summary>
    Private _displayedTag() As Tag = New ArrayList().ToArray(GetType(Tag))
    ''' <summary>
    ''' Starting width, equal to the 100-pixel minimum that SetValue uses plus 7 pixels of padding
    ''' on each side (100 + 7 + 7 = 114).
    ''' </summary>
    Private _requiredWidth As Integer = 114
    ''' <summary>
    ''' Starting height, equal to the floor of 34 that SetValue enforces.
    ''' </summary>
    Private _requiredHeight As Integer = 34
    Private _selected As Boolean
    ''' <summary>
    ''' Anchor cell of the merged block this cell belongs to; a cell that is not merged points at
    ''' itself.
    ''' </summary>
    Private _spannedBy As GridCell
    ''' <summary>
    ''' When a tag is selected, the chosen tag sits at index 0 and the descendants the parser
    ''' returned follow it; empty means no tag is selected.
    ''' </summary>
    Private _selectedTagsArray As ArrayList

    ''' <summary>
    ''' Shared by every GridCell and created by the first cell constructed, so later cells reuse the
    ''' colours and font set up then.
    ''' </summary>
    Private Shared _selectedStyle As DataGridViewCellStyle
    Private Shared _headerStyle As DataGridViewCellStyle

    Private _attributes() As AttributeType
    ''' <summary>
    ''' Holds the parse of the current Value; SetValue replaces it whenever the text changes, and
    ''' InsertTagBefore reuses it for scratch parsing.
    ''' </summary>
    Private _parser As New ASPXParser

    Public Sub New()
        MyBase.New()

        Style.Padding = New Padding(7, 7, 7, 7)
        Style.Alignment = DataGridViewContentAlignment.TopLeft
        ' Each new cell starts as its own anchor. The SpannedBy setter leaves the span attributes
        ' alone when the value is Me.
        SpannedBy = Me
        Style.WrapMode = DataGridViewTriState.True

        Style.Font = New Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))


        ' Only the first cell constructed builds the shared styles; later cells skip both blocks.
        If _selectedStyle Is Nothing Then
            'The values from the GridCell's default style (e.g. Font, Padding) seem
            '  to be copied to the _selectedStyle, with only the changes to the
            '  _selectedStyle being reflected in the display. This allows new properties
            '  for the _selectedStyle to be added (e.g. BackColor).
            _selectedStyle = New DataGridViewCellStyle(Style)
            _selectedStyle.BackColor = Color.FromArgb(234, 236, 245)
        End If

        If _headerStyle Is Nothing Then
            _headerStyle = New DataGridViewCellStyle
            _headerStyle.Padding = New Padding(0, 0, 0, 0)
            _headerStyle.BackColor = SystemColors.Control
            _headerStyle.ForeColor = Color.Black
            _headerStyle.Alignment = DataGridViewContentAlignment.TopLeft
            _headerStyle.WrapMode = DataGridViewTriState.False
            _headerStyle.ForeColor = Color.SlateGray
            _headerStyle.Font = New Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        End If

        ' Created last so that SetSelectedTag, the Selected setter and HasSelectedTags can rely on
        ' the list not being Nothing.
        _selectedTagsArray = New ArrayList()
    End Sub
    Public Shared ReadOnly Property SelectedStyle() As DataGridViewCellStyle
        Get
            Return _selectedStyle
        End Get
    End Property
    ''' <summary>
    ''' Never returns Nothing: a Nothing value reads as "". Setting it goes through the base Value
    ''' property, so SetValue runs.
    ''' </summary>
    Public Property StringValue() As String
        Get
            If Value Is Nothing Then
                Return ""
            Else
                Return Value.ToString()
            End If
        End Get
        Set(ByVal value As String)
            Me.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Neighbour in the same column one row up, or Nothing for the first row. The three properties
    ''' below work the same way for the other directions, each returning Nothing at the grid edge.
    ''' </summary>
    Public ReadOnly Property AboveCell() As GridCell
        Get
            If RowIndex > 0 Then
                Return CType(DataGridView.Rows(RowIndex - 1).Cells(ColumnIndex), GridCell)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property BelowCell() As GridCell
        Get
            If RowIndex + 1 < DataGridView.RowCount Then
                Return CType(DataGridView.Rows(RowIndex + 1).Cells(ColumnIndex), GridCell)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property LeftCell() As GridCell
        Get
            If ColumnIndex > 0 Then
                Return CType(DataGridView.Rows(RowIndex).Cells(ColumnIndex - 1), GridCell)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property RightCell() As GridCell
        Get
            If ColumnIndex + 1 < DataGridView.ColumnCount Then
                Return CType(DataGridView.Rows(RowIndex).Cells(ColumnIndex + 1), GridCell)
            Else
                Return Nothing
            End If
        End Get
    End Property
    'Indicates if the cell is a top part of a merged cell
    Public ReadOnly Property IsMergedToTop() As Boolean
        Get
            ' True when the neighbour above has the same anchor object, compared by reference, so
            ' both cells are in one merged block.
            Dim otherCell As GridCell = AboveCell
            If Not otherCell Is Nothing Then
                If Not otherCell.SpannedBy Is SpannedBy Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    'Indicates if the cell is a bottom part of a merged cell
    Public ReadOnly Property IsMergedToBottom() As Boolean
        Get
            Dim otherCell As GridCell = BelowCell
            If Not otherCell Is Nothing Then
                If Not otherCell.SpannedBy Is SpannedBy Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    'Indicates if the cell is a left part of a merged cell
    Public ReadOnly Property IsMergedToLeft() As Boolean
        Get
            Dim otherCell As GridCell = LeftCell
            If Not otherCell Is Nothing Then
                If Not otherCell.SpannedBy Is SpannedBy Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    'Indicates if the cell is a right part of a merged cell 
    Public ReadOnly Property IsMergedToRight() As Boolean
        Get
            Dim otherCell As GridCell = RightCell
            If Not otherCell Is Nothing Then
                If Not otherCell.SpannedBy Is SpannedBy Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Casts the owning DataGridView; Row, Column, hit-testing and painting all depend on the cell
    ''' living in a Grid.
    ''' </summary>
    Public ReadOnly Property Grid() As Grid
        Get
            Return CType(DataGridView, Grid)
        End Get
    End Property
    Public ReadOnly Property Row() As GridRow
        Get
            Return Grid.GetRow(RowIndex)
        End Get

    End Property
    Public ReadOnly Property Column() As GridColumn
        Get
            Return Grid.GetColumn(ColumnIndex)
        End Get
    End Property
    Public ReadOnly Property IsSectionHeader() As Boolean
        Get
            ' A cell whose row cannot be resolved counts as a normal cell.
            Return Row IsNot Nothing AndAlso Row.IsSectionHeader
        End Get
    End Property

    Public ReadOnly Property RequiredWidth() As Integer
        Get
            Return _requiredWidth
        End Get
    End Property
    Public ReadOnly Property RequiredHeight() As Integer
        Get
            Return _requiredHeight
        End Get
    End Property

    ''' <summary>
    ''' Marks an edge as outer when it lies on the edge of the anchor's block. Example: anchor at
    ''' row 2, column 3 with RowSpan 2 and CellSpan 3; the cell at row 3, column 5 gets no top (2≠3)
    ''' and no left (3≠5), but gets a bottom (2+2 = 3+1) and a right (3+3 = 5+1).
    ''' </summary>
    Public ReadOnly Property Border() As Border
        Get
            Dim cellBorder As New Border(False)
            If SpannedBy.RowIndex = RowIndex Then
                cellBorder.Top = True
            End If
            If SpannedBy.ColumnIndex = ColumnIndex Then
                cellBorder.Left = True
            End If
            If SpannedBy.RowSpan + SpannedBy.RowIndex = RowIndex + 1 Then
                cellBorder.Bottom = True
            End If
            If SpannedBy.CellSpan + SpannedBy.ColumnIndex = ColumnIndex + 1 Then
                cellBorder.Right = True
            End If
            cellBorder.Cell = Me
            Return cellBorder
        End Get
    End Property
    Public Property SpannedBy() As GridCell
        Get
            Return _spannedBy
        End Get
        Set(ByVal Value As GridCell)
            _spannedBy = Value
            ' A cell that joins another cell's block drops its own rowspan and colspan, so only
            ' the anchor carries span attributes.
            If _spannedBy IsNot Me Then
                RowSpan = 1
                CellSpan = 1
            End If
        End Set
    End Property
    ' Shadows, not Overrides: Mono's DataGridView reads and clears cells' Selected through the
    ' base property (ClearSelection runs whenever the current cell is set to Nothing), which
    ' would wipe the grid's own selection.
    Public Shadows Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            ' Setting the same value again does nothing. Deselecting also clears any tag selection
            ' held by this cell.
            If Value <> _selected Then
                _selected = Value
                If Not Value Then
                    SetSelectedTag(-1)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Selects the tag at the given position in TagsWithIdentifiers together with the descendants
    ''' the parser returns for it. A negative or out-of-range index only clears the selection, which
    ''' is how -1 is used to deselect.
    ''' </summary>
    Public Sub SetSelectedTag(ByVal index As Integer)
        ' Selecting the tag that is already selected returns early, so the list is not rebuilt.
        If GetSelectedTag() IsNot Nothing AndAlso GetTagIndex(GetSelectedTag()) = index Then
            Return
        End If

        If _selectedTagsArray.Count > 0 Then
            _selectedTagsArray.Clear()
        End If

        Try
            If index >= 0 AndAlso index < TagsWithIdentifiers.Length Then
                Dim children As ArrayList
                Dim selAspGenArray As ArrayList = New ArrayList()

                children = _parser.GetAllGenOrASPXTags(TagsWithIdentifiers()(index))
                ' The chosen tag goes in first so that GetSelectedTag and GetSelectedTagName can
                ' read index 0.
                selAspGenArray.Add(TagsWithIdentifiers()(index))
                selAspGenArray.AddRange(children)

                _selectedTagsArray.AddRange(selAspGenArray)
            End If
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    Public ReadOnly Property HasSelectedTags() As Boolean
        Get
            Return _selectedTagsArray.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Looks the tag up by reference, not by name; returns -1 when the tag is not one of this
    ''' cell's displayed tags.
    ''' </summary>
    Public Function GetTagIndex(ByVal tag As Tag) As Integer
        Dim index As Integer
        For index = 0 To TagsWithIdentifiers.Length - 1
            If tag Is TagsWithIdentifiers()(index) Then
                Return index
            End If
        Next
        Return -1
    End Function
    Public Function GetSelectedTagName() As String
        If _selectedTagsArray.Count > 0 Then
            Return CType(_selectedTagsArray(0), Tag).Identifier
        Else
            Return ""
        End If
    End Function
    Public Function GetSelectedTag() As Tag
        If _selectedTagsArray.Count > 0 Then
            Return CType(_selectedTagsArray(0), Tag)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Only calls SetSelectedTag when something is selected, so clearing an empty selection does no
    ''' work.
    ''' </summary>
    Public Sub ClearSelectedTag()
        If _selectedTagsArray.Count > 0 Then
            SetSelectedTag(-1)
        End If
    End Sub

    ''' <summary>
    ''' Read from the "rowspan" attribute with 1 as the fallback. A span of 1 is stored by removing
    ''' the attribute; for example, setting 3 stores "3" and setting 1 deletes it.
    ''' </summary>
    Public Property RowSpan() As Integer
        Get
            Return AttributeType.GetAttributeIntValue(_attributes, "rowspan", 1)
        End Get
        Set(ByVal Value As Integer)
            If Value = 1 Then
                AttributeType.RemoveAttribute(_attributes, "rowspan")
            Else
                AttributeType.AddOrUpdateAttribute(_attributes, "rowspan", Value.ToString())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored the same way as RowSpan, but under the "colspan" attribute.
    ''' </summary>
    Public Property CellSpan() As Integer
        Get
            Return AttributeType.GetAttributeIntValue(_attributes, "colspan", 1)
        End Get
        Set(ByVal Value As Integer)
            If Value = 1 Then
                AttributeType.RemoveAttribute(_attributes, "colspan")
            Else
                AttributeType.AddOrUpdateAttribute(_attributes, "colspan", Value.ToString())
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the cell's own array, not a copy.
    ''' </summary>
    Public ReadOnly Property Attributes() As AttributeType()
        Get
            Return _attributes
        End Get
    End Property
    ''' <summary>
    ''' Checks only the tags at the parser's current DOM level and compares names case-insensitively
    ''' through ToUpperInvariant.
    ''' </summary>
    Public Function HasTabContainer() As Boolean
        Dim tagList As ArrayList = _parser.GenAndAspInCurrentDomLevel
        For Each t As Tag In tagList
            If t.Name.ToUpperInvariant() = "GEN:TABCONTAINER" Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Maps the point to a display line, takes that line's identifier text, and asks the parser for
    ''' the tag with that id. An empty cell returns Nothing without hit-testing.
    ''' </summary>
    Public Function GetTagUnderMouse(ByVal mousePos As Point) As Tag
        If Not StringValue = "" Then
            Dim tagName As String = GetTextUnderMouse(mousePos)
            Return _parser.GetTagById(tagName)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns "" when the point is on no line; otherwise returns the identifier text of the line
    ''' that was hit.
    ''' </summary>
    Public Function GetTextUnderMouse(ByVal mousePos As Point) As String
        Dim tagRow As Integer
        Dim tags() As String

        tags = FormattedValueArray
        tagRow = GetTagIndexUnderMouse(mousePos)

        If tagRow < 0 Then
            Return ""
        End If

        Return tags(tagRow)
    End Function
    ''' <summary>
    ''' Returns the display line under a point in grid coordinates, or -1 when there is none. Lines
    ''' share the content height equally, in the same way Paint lays them out.
    ''' </summary>
    Public Function GetTagIndexUnderMouse(ByVal mousePos As Point) As Integer
        Dim tagRow As Integer
        Dim cellRect As Rectangle
        Dim contentRect As Rectangle
        Dim rowHeight As Integer
        Dim tags() As String
        Dim offsetRelative As Integer
        Dim offsetAbsolute As Integer

        cellRect = Grid.GetCellDisplayRectangle(ColumnIndex, RowIndex, False)
        contentRect = ContentBounds
        tags = FormattedValueArray
        If tags.Length = 0 Then
            Return -1
        End If

        ' Whole-pixel line height; Math.Max keeps the divisor at least 1 when there are more lines
        ' than pixels. Example: content height 40 with 3 lines gives 40 \ 3 = 13.
        rowHeight = Math.Max(contentRect.Height \ tags.Length, 1)
        offsetRelative = mousePos.Y - (cellRect.Top + contentRect.Top)
        ' Measured from where Paint draws the text: Mono's ContentBounds starts at the cell's left
        ' edge, not inside the padding.
        offsetAbsolute = mousePos.X - (cellRect.Left + Style.Padding.Left + 1)

        If offsetRelative >= 0 AndAlso offsetRelative < contentRect.Height AndAlso offsetAbsolute < contentRect.Width Then
            ' The pixels left over below the last whole line belong to the last line.
            tagRow = Math.Min(offsetRelative \ (rowHeight), tags.Length - 1)

            Dim width As Single = Utils.MeasureDisplayStringWidth(Grid.Graphic, tags(tagRow), Style.Font)
            ' A point to the right of the measured identifier text misses, so only the text itself
            ' is clickable, not the rest of the line.
            If offsetAbsolute > width Then
                Return -1
            End If
        Else
            Return -1
        End If

        Return tagRow
    End Function
    ''' <summary>
    ''' Ignores the incoming value and returns the string SetValue prepared; section header rows
    ''' show nothing here because their text is painted separately.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        If IsSectionHeader Then
            Return ""
        End If

        Return GetFormattedValueString()
    End Function
    ''' <summary>
    ''' Returns the internal array itself, so callers see the current lines without a copy.
    ''' </summary>
    Public Function FormattedValueArray() As String()
        Return _formattedStringArray
    End Function
    Public Function GetDisplayedTag() As Tag()
        Return _displayedTag
    End Function
    Public Function GetFormattedValueString() As String
        Return _formattedValueString
    End Function
    ''' <summary>
    ''' Returns the same array as GetDisplayedTag; its indices match FormattedValueArray, which
    ''' GetTextUnderMouse and SetSelectedTag rely on.
    ''' </summary>
    Public Function TagsWithIdentifiers() As Tag()
        Return _displayedTag
    End Function
    Public Function GetTagByName(ByVal tagName As String) As Tag
        Return _parser.GetTagById(tagName)
    End Function
    ''' <summary>
    ''' Removes the tag with the given id. A following sibling whose text is only whitespace, such
    ''' as the line break AddTag or InsertTagBefore adds, is removed as well. Writing the parser's
    ''' text back to Value runs SetValue, which parses the new text again.
    ''' </summary>
    Public Sub RemoveTag(ByVal name As String)
        Dim foundTag As Tag = _parser.GetTagById(name)
        Dim nextSibling As Tag = foundTag.GetNextSibling
        If Not nextSibling Is Nothing Then
            Dim fullTagValueWithChild As String = nextSibling.GetFullTagValueWithChild
            If fullTagValueWithChild.Trim = "" Then
                _parser.Remove(nextSibling, True)
            End If
        End If
        _parser.Remove(foundTag, True)
        Value = _parser.ToString
    End Sub
    ''' <summary>
    ''' Same as the overload above, but for a Tag object that must come from this cell's current
    ''' parse.
    ''' </summary>
    Public Sub RemoveTag(ByVal tagToRemove As Tag)
        Dim nextSibling As Tag = tagToRemove.GetNextSibling
        If Not nextSibling Is Nothing Then
            Dim fullTagValueWithChild As String = nextSibling.GetFullTagValueWithChild
            If fullTagValueWithChild.Trim = "" Then
                _parser.Remove(nextSibling, True)
            End If
        End If
        _parser.Remove(tagToRemove, True)
        Value = _parser.ToString
    End Sub
    ''' <summary>
    ''' Parses the new content on its own to get its top-level nodes, then parses the cell's text
    ''' again and inserts those nodes before the named sibling. The node list must be taken before
    ''' the second Parse call, because that call replaces the parser's tree.
    ''' </summary>
    Public Sub InsertTagBefore(ByVal siblingTagName As String, ByVal contentToInsert As String)
        Dim siblingTag As Tag = _parser.GetTagById(siblingTagName)
        Dim prevSibling As Tag = siblingTag.GetPrevSibling
        contentToInsert = contentToInsert.Trim
        If Not prevSibling Is Nothing Then
            ' Adds a line break before the content when the previous sibling does not already end
            ' with one, so the inserted markup starts on its own line.
            If Not prevSibling.Value.Trim(" "c).EndsWith(vbCrLf) Then
                contentToInsert = " " & vbCrLf & contentToInsert
            End If
        End If
        contentToInsert = contentToInsert & " " & vbCrLf
        _parser.Parse(contentToInsert)
        Dim nodeList As ArrayList = CType(_parser.GetRoot, Tag).ChildTags.ToArrayList
        _parser.Parse(StringValue)
        ' The sibling is looked up again because the Tag found earlier belongs to the tree the
        ' first Parse call replaced.
        siblingTag = _parser.GetTagById(siblingTagName)

        For Each t As Tag In nodeList
            ' Each node goes in just before the sibling, so the nodes keep their original order.
            ' For example, A then B ends up as A, B, sibling.
            siblingTag.Parent.ChildTags.InsertBefore(siblingTag, t)
        Next
        Value = _parser.ToString
    End Sub
    ''' <summary>
    ''' Appends markup to the end of the cell's text. A line break goes in between unless the text
    ''' is empty or already ends with one once trailing spaces are ignored.
    ''' </summary>
    Public Sub AddTag(ByVal contentToInsert As String)

        contentToInsert = contentToInsert.Trim
        If Not StringValue = "" Then
            If Not StringValue.Trim(" "c).EndsWith(vbCrLf) Then
                contentToInsert = " " & vbCrLf & contentToInsert
            End If
        End If

        Value = StringValue & contentToInsert
    End Sub
    ''' <summary>
    ''' Loads attributes and value from a ColumnControl. Spans are taken from the control too, since
    ''' ignoreSpan is False; Nothing resets the cell to empty attributes and an empty value.
    ''' </summary>
    Public Sub SetColumnControl(ByVal colCtrl As ColumnControl)
        If colCtrl Is Nothing Then
            SetAttributes(Nothing, False)
            Value = ""
        Else
            SetAttributes(colCtrl.CellAttributes, False)
            Value = colCtrl.Value
        End If
    End Sub
    ''' <summary>
    ''' Only the cell with both a top and a left outer edge, meaning the one at its anchor's row and
    ''' column, produces a ColumnControl; the other cells of a merged block return Nothing.
    ''' </summary>
    Public Function GetColumnControl() As ColumnControl
        If Border.Left AndAlso Border.Top Then
            Dim colCtrl As New ColumnControl
            colCtrl.CellAttributes = _attributes
            If Not Value Is Nothing Then
                colCtrl.Value = StringValue
            End If
            Return colCtrl
        End If
        Return Nothing
    End Function
    Public Function GetGenAndASPXTagsInAllDomLevel() As ArrayList
        Return _parser.GenAndAspInAllDomLevel
    End Function
    Public Function GetGenAndAspInCurrentDomLevel() As ArrayList
        Return _parser.GenAndAspInCurrentDomLevel
    End Function
    ''' <summary>
    ''' Replaces the attribute array with a clone of the input. With ignoreSpan set, the cell keeps
    ''' its current spans. Example: current colspan 2 and incoming colspan 3 gives 2; no current
    ''' rowspan and incoming rowspan 4 removes rowspan.
    ''' </summary>
    Public Sub SetAttributes(ByVal attributes() As AttributeType, ByVal ignoreSpan As Boolean)
        If attributes Is Nothing Then
            ' A Nothing input becomes an empty array, so the span properties read their fallback
            ' of 1.
            _attributes = New ArrayList().ToArray(GetType(AttributeType))
        Else
            attributes = AttributeType.Clone(attributes)
            If ignoreSpan Then
                If AttributeType.HasAttribute(_attributes, "colspan") Then
                    AttributeType.AddOrUpdateAttribute(attributes, "colspan", AttributeType.GetAttributeValue(_attributes, "colspan"))
                Else
                    AttributeType.RemoveAttribute(attributes, "colspan")
                End If
                If AttributeType.HasAttribute(_attributes, "rowspan") Then
                    AttributeType.AddOrUpdateAttribute(attributes, "rowspan", AttributeType.GetAttributeValue(_attributes, "rowspan"))
                Else
                    AttributeType.RemoveAttribute(attributes, "rowspan")
                End If
            End If
            _attributes = attributes
        End If
    End Sub
    ''' <summary>
    ''' The index must be valid for _displayedTag; the result is true when that tag is the chosen
    ''' tag or one of its descendants.
    ''' </summary>
    Public Function IsSelectedCtrl(ByVal index As Integer) As Boolean
        Return _selectedTagsArray.Contains(_displayedTag(index))
    End Function

    'set border draw here
    Protected Overrides Sub PaintBorder(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal bounds As System.Drawing.Rectangle, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle)
        ' Section header rows get inset top and bottom edges. Other cells drop every edge that
        ' Border marks as inner, so a merged block shows a single outline.
        If IsSectionHeader Then
            advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.Inset
            advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.Inset
        Else
            Dim cellBorder As Border = Me.Border
            If Not cellBorder.Left Then
                advancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Right Then
                advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Top Then
                advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Bottom Then
                advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            End If
        End If
        MyBase.PaintBorder(graphics, clipBounds, bounds, cellStyle, advancedBorderStyle)
    End Sub

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' Cuts the state down to Visible so the base class does not draw its own selection
        ' colours; this cell's highlight comes from _selectedStyle instead.
        cellState = DataGridViewElementStates.Visible
        Dim ctrlH As Single

        Dim gridColumn As GridColumn = Me.Column

        Dim gridRow As GridRow = Me.Row
        Dim height As Single

        ' Height of one display line. With no lines the division is not finite, but both loops
        ' that use ctrlH then run zero times.
        ctrlH = CSng(Me.ContentBounds.Height / _formattedStringArray.Length)
        ' Highlights the cell when it is selected while its anchor holds no tag selection, or when
        ' its whole row or column is selected. The block containing the current cell and section
        ' headers keep their normal style.
        If (_selected AndAlso SpannedBy._selectedTagsArray.Count = 0) OrElse gridColumn.Selected OrElse gridRow.Selected Then
            If Not SpannedBy Is Grid.CurrentCell AndAlso Not IsSectionHeader() Then
                cellStyle = _selectedStyle
            End If
        End If

        If IsSectionHeader Then
            cellStyle = _headerStyle
        End If

        ' Repeats the edge rules from PaintBorder, because the Border paint pass below takes
        ' advancedBorderStyle directly.
        If IsSectionHeader Then
            advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.Inset
            advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.Inset
        Else
            Dim cellBorder As Border = Me.Border
            If Not cellBorder.Left Then
                advancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Right Then
                advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Top Then
                advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not cellBorder.Bottom Then
                advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            End If
        End If

        ' Only background and border are painted by the base class; the cell's own text is never
        ' painted by the base, and the identifiers are drawn by hand below.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.Background)

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.Border)

        ' Header text is painted only in columns 0, 6, 12 and so on.
        If IsSectionHeader() AndAlso ColumnIndex Mod 6 = 0 Then
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, Row.SectionHeaderText, Row.SectionHeaderText, errorText, cellStyle, advancedBorderStyle, DataGridViewPaintParts.ContentForeground)
        End If

        height = Style.Padding.Top + cellBounds.Y

        Dim paintTag As Tag
        ' Draws one identifier per line, stepping down by ctrlH each time. Selected tags are drawn
        ' in white on a blue box sized to the measured text.
        For Each paintTag In _displayedTag
            Dim width As Single = Utils.MeasureDisplayStringWidth(graphics, paintTag.Identifier, _selectedStyle.Font)
            If _selectedTagsArray.Contains(paintTag) Then
                graphics.FillRectangle(Brushes.Blue, cellBounds.X + cellStyle.Padding.Left, height, width + 2, ctrlH + 2)
                graphics.DrawString(paintTag.Identifier, _selectedStyle.Font, Brushes.White, cellBounds.X + cellStyle.Padding.Left + 1, height + 1)
            Else
                graphics.DrawString(paintTag.Identifier, _selectedStyle.Font, Brushes.Black, cellBounds.X + cellStyle.Padding.Left + 1, height + 1)
            End If
            height += ctrlH
        Next

        height = Style.Padding.Top + cellBounds.Y
        Dim dgCommand As DataGridCommand
        Dim underlinedTag As Tag
        For Each underlinedTag In _displayedTag
            ' Asks the grid, through a command, whether each tag should be underlined.
            ' Convert.ToBoolean turns a Nothing reply into False, so no line is drawn then.
            dgCommand = New DataGridCommand(CommandType.GetTagPropertyVisible, New Object() {underlinedTag})
            Grid.RaiseSendCommand(dgCommand)
            If Convert.ToBoolean(dgCommand.ReturnObj) Then
                Dim width As Single = Utils.MeasureDisplayStringWidth(graphics, underlinedTag.Identifier, _selectedStyle.Font)
                graphics.DrawLine(Pens.Black, cellBounds.X + cellStyle.Padding.Left + 2, height + ctrlH, width + cellBounds.X + cellStyle.Padding.Left, height + ctrlH)
            End If
            height += ctrlH
        Next

        If Not IsSectionHeader Then
            ' Marks a cell whose markup has no identifiers to show with a green triangle in its
            ' top-left corner, but only on the anchor, so a merged block gets one mark.
            If formattedValue Is Nothing OrElse formattedValue.ToString() = "" Then
                If StringValue.Trim() <> "" AndAlso SpannedBy Is Me Then
                    Dim gp As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
                    gp.AddLine(New Point(cellBounds.X, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y + 6))
                    gp.AddLine(New Point(cellBounds.X, cellBounds.Y + 6), New Point(cellBounds.X + 6, cellBounds.Y))
                    gp.AddLine(New Point(cellBounds.X + 6, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y))
                    graphics.FillPath(Brushes.LawnGreen, gp)
                    gp.Dispose()
                End If
            End If
        End If

        Dim drawBorderT As Boolean = False
        Dim drawBorderB As Boolean = False
        Dim drawBorderL As Boolean = False
        Dim drawBorderR As Boolean = False

        If (Selected OrElse Row.Selected OrElse Column.Selected) Then
            Dim newBorder As Border = Border

            ' A selected cell outlines only the edges where it meets an unselected neighbour or
            ' the grid edge, so adjacent selected cells form one outline.
            If _selected AndAlso SpannedBy._selectedTagsArray.Count = 0 Then
                If newBorder.Top AndAlso (AboveCell Is Nothing OrElse Not AboveCell.Selected) Then
                    drawBorderT = True
                End If
                If newBorder.Bottom AndAlso (BelowCell Is Nothing OrElse Not BelowCell.Selected) Then
                    drawBorderB = True
                End If
                If newBorder.Left AndAlso (LeftCell Is Nothing OrElse Not LeftCell.Selected) Then
                    drawBorderL = True
                End If
                If newBorder.Right AndAlso (RightCell Is Nothing OrElse Not RightCell.Selected) Then
                    drawBorderR = True
                End If
            End If

            ' The outer rows and columns of a row or column selection are outlined. A selected
            ' column is closed at the last row and a selected row at the last column.
            If Grid.GetSelectedTopRow() Is Row Then
                drawBorderT = True
            End If
            If Grid.GetSelectedBottomRow() Is Row Then
                drawBorderB = True
            End If
            If Column.Selected AndAlso BelowCell Is Nothing Then
                drawBorderB = True
            End If

            If Grid.GetSelectedLeftColumn() Is Column Then
                drawBorderL = True
            End If
            If Grid.GetSelectedRightColumn() Is Column Then
                drawBorderR = True
            End If
            If Row.Selected AndAlso RightCell Is Nothing Then
                drawBorderR = True
            End If
        End If

        ' A drop position sits between two rows. For example, RowIndexToDrop 4 draws a line on the
        ' top of row 4 and on the bottom of row 3. Columns work the same way below.
        If Not Grid.DragDropRowInfo Is Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex Then
            drawBorderT = True
        End If
        If Not Grid.DragDropRowInfo Is Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex + 1 Then
            drawBorderB = True
        End If
        If Not Grid.DragDropColumnInfo Is Nothing AndAlso Grid.DragDropColumnInfo.ColumnIndexToDrop = ColumnIndex Then
            drawBorderL = True
        End If
        If Not Grid.DragDropColumnInfo Is Nothing AndAlso Grid.DragDropColumnInfo.ColumnIndexToDrop = ColumnIndex + 1 Then
            drawBorderR = True
        End If
        ' For a block drop, the rectangle from the top to the bottom row index and from the left
        ' to the right column index is outlined on its four outer edges.
        If Not Grid.DragDropCellInfo Is Nothing AndAlso _
            Grid.DragDropCellInfo.TopRowIndexToDrop = Me.RowIndex AndAlso _
            Grid.DragDropCellInfo.LeftColumnIndexToDrop <= ColumnIndex AndAlso _
            Grid.DragDropCellInfo.RightColumnIndexToDrop >= ColumnIndex Then

            drawBorderT = True
        End If
        If Not Grid.DragDropCellInfo Is Nothing AndAlso _
            Grid.DragDropCellInfo.BottomRowIndexToDrop = Me.RowIndex AndAlso _
            Grid.DragDropCellInfo.LeftColumnIndexToDrop <= ColumnIndex AndAlso _
            Grid.DragDropCellInfo.RightColumnIndexToDrop >= ColumnIndex Then

            drawBorderB = True
        End If
        If Not Grid.DragDropCellInfo Is Nothing AndAlso _
            Grid.DragDropCellInfo.LeftColumnIndexToDrop = ColumnIndex AndAlso _
            Grid.DragDropCellInfo.TopRowIndexToDrop <= Me.RowIndex AndAlso _
            Grid.DragDropCellInfo.BottomRowIndexToDrop >= Me.RowIndex Then

            drawBorderL = True
        End If
        If Not Grid.DragDropCellInfo Is Nothing AndAlso _
            Grid.DragDropCellInfo.RightColumnIndexToDrop = ColumnIndex AndAlso _
            Grid.DragDropCellInfo.TopRowIndexToDrop <= Me.RowIndex AndAlso _
            Grid.DragDropCellInfo.BottomRowIndexToDrop >= Me.RowIndex Then

            drawBorderR = True
        End If

        ' The 2-pixel lines are drawn 1 pixel inside the cell bounds so they stay within this
        ' cell.
        Dim outlinePen As New Pen(Color.Black, 2.0F)
        If drawBorderT Then
            graphics.DrawLine(outlinePen, CSng(cellBounds.X), CSng(cellBounds.Y + 1), CSng(cellBounds.X + cellBounds.Width), CSng(cellBounds.Y + 1))
        End If
        If drawBorderB Then
            graphics.DrawLine(outlinePen, CSng(cellBounds.X), CSng(cellBounds.Y + cellBounds.Height - 1), CSng(cellBounds.X + cellBounds.Width), CSng(cellBounds.Y + cellBounds.Height - 1))
        End If
        If drawBorderL Then
            graphics.DrawLine(outlinePen, CSng(cellBounds.X + 1), CSng(cellBounds.Y), CSng(cellBounds.X + 1), CSng(cellBounds.Y + cellBounds.Height))
        End If
        If drawBorderR Then
            graphics.DrawLine(outlinePen, CSng(cellBounds.X + cellBounds.Width - 1), CSng(cellBounds.Y), CSng(cellBounds.X + cellBounds.Width - 1), CSng(cellBounds.Y + cellBounds.Height))
        End If
        outlinePen.Dispose()
    End Sub

    ''' <summary>
    ''' Runs whenever Value is assigned. It must compare against StringValue before MyBase.SetValue
    ''' at the end, because until then StringValue still returns the old text.
    ''' </summary>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        If value Is Nothing Then
            SetSelectedTag(-1)
        End If

        ' The tag selection survives an edit that only changes spaces or line breaks. For example,
        ' "<a/> " & vbCrLf & "<b/>" and "<a/><b/>" compare as equal.
        If Me.Value IsNot Nothing AndAlso value IsNot Nothing AndAlso _
               value.ToString.Replace(" ", "").Replace(vbCrLf, "") <> StringValue.Replace(" ", "").Replace(vbCrLf, "") Then
            SetSelectedTag(-1)
        End If
        _formattedValueString = ""
        ' Empty text resets the parser and both arrays. Text equal to the current value keeps the
        ' existing parse and arrays, and only the string and sizes below are rebuilt.
        If value Is Nothing OrElse value.ToString = "" Then
            _parser = New ASPXParser
            _formattedStringArray = New ArrayList().ToArray(GetType(String))
            _displayedTag = New ArrayList().ToArray(GetType(Tag))

        ElseIf value.ToString <> "" AndAlso value.ToString <> StringValue Then
            Dim nodeList As ArrayList
            _parser = New ASPXParser
            _parser.Parse(value.ToString)

            nodeList = _parser.GenAndAspInCurrentDomLevel

            Dim tagList As ArrayList = New ArrayList
            Dim nameList As ArrayList = New ArrayList

            Dim t As Tag
            ' Only tags that have an identifier get a display line; both lists are filled
            ' together, which keeps them aligned.
            For Each t In nodeList
                If t.HasIdentifier Then
                    nameList.Add(t.Identifier)
                    tagList.Add(t)
                End If
            Next

            _formattedStringArray = nameList.ToArray(GetType(String))
            _displayedTag = tagList.ToArray(GetType(Tag))
        End If

        Dim formattedStr As String
        For Each formattedStr In _formattedStringArray
            _formattedValueString += formattedStr & vbCrLf
        Next
        _formattedValueString = _formattedValueString.Trim

        Dim width As Integer = 100
        Dim measuredStr As String
        ' The width is the widest identifier, never less than 100, plus horizontal padding.
        For Each measuredStr In _formattedStringArray
            Dim w As Integer = CInt(Grid.Graphic.MeasureString(measuredStr, _selectedStyle.Font).Width)
            If width < w Then
                width = w
            End If
        Next
        _requiredWidth = width + Style.Padding.Left + Style.Padding.Right
        ' The height allows 13 pixels per line plus 17, never less than 34. For example, 3 lines
        ' give 13 × 3 + 17 = 56, and 1 line gives 30, which is raised to 34.
        Dim ctrlH As Integer = 13
        _requiredHeight = ctrlH * _formattedStringArray.Length + 17
        If _requiredHeight < 34 Then
            _requiredHeight = 34
        End If

        Return MyBase.SetValue(rowIndex, value)
    End Function
End Class
