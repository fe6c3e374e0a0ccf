' The cell stores markup text as its Value but displays only the identifiers of its top-level
' tags, one per line. Each query re-parses that text with a fresh ASPXParser. Tag selection and
' cut marks are kept as sets of identifiers, cleared whenever the text changes beyond spaces and
' line breaks, and Paint draws them as bands over the matching text lines. SpannedBy and Border
' let several cells look like one merged cell, while RowSpan and CellSpan live in the "rowspan"
' and "colspan" attributes. Refresh forces a redraw by reassigning Value and passes the redraw on
' to every cell spanned by this one.
Imports System.Windows.Forms
Imports System.Windows.Forms.DataGridView
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Parser
Public Class CustomDataGridViewCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Shared by every cell and built by the first cell constructed, as a copy of that cell's style
    ''' with no padding and an aqua background. Paint uses only its Font, for the highlighted
    ''' identifiers.
    ''' </summary>
    Private Shared _ctrlSelectedStyle As DataGridViewCellStyle
    ''' <summary>
    ''' Built lazily by SetAsSectionHeader. Every section header cell is given this same instance as
    ''' its Style.
    ''' </summary>
    Private Shared _headerStyle As DataGridViewCellStyle

    ''' <summary>
    ''' Cache key for GetFormattedValue: the raw text the cached identifier list was computed from,
    ''' so markup is re-parsed only when the text changes.
    ''' </summary>
    Private _prevValue As String = ""
    Private _prevFormattedValueString As String = ""
    ''' <summary>
    ''' Read by PaintBorder to drop edges and by GetColumnControl to find the cell that starts a
    ''' span.
    ''' </summary>
    Private _border As Border


    Public Sub New()
        MyBase.New()

        Border = New Border(True)
        Style.Padding = New Padding(7, 7, 7, 7)
        Style.Alignment = DataGridViewContentAlignment.TopLeft
        ' A new cell is spanned by itself. Refresh and Paint treat SpannedBy Is Me as "this cell
        ' owns the span", and Paint reads SpannedBy's selection set, so it has to point at a real
        ' cell.
        SpannedBy = Me
        Style.WrapMode = DataGridViewTriState.True
        Style.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

        ' Runs only for the first cell, so later cells' styles never change the shared highlight
        ' style.
        If _ctrlSelectedStyle Is Nothing Then
            _ctrlSelectedStyle = New DataGridViewCellStyle(Style)
            _ctrlSelectedStyle.Padding = New Padding(0, 0, 0, 0)
            _ctrlSelectedStyle.BackColor = System.Drawing.Color.Aqua()
        End If
        ' Every selection, cut and paint member uses these sets, so they must exist before any of
        ' them runs.
        _selectedTags = New Hashtable()
        _toBeCutPasteTagNames = New Hashtable()
    End Sub

#Region " Border "

    ''' <summary>
    ''' The setter always stores the new value but repaints only when Border.Equal reports a
    ''' difference from the current one.
    ''' </summary>
    Public Property Border() As Border
        Get
            Return _border
        End Get
        Set(ByVal Value As Border)
            If Value.Equal(_border) Then
                _border = Value
            Else
                _border = Value
                Refresh()
            End If
        End Set
    End Property

#End Region

#Region " SpannedBy "

    'Reference to the cell that spans this cell. This member is only set when 
    'this cell is spanned by another cell: if the value is Nothing the cell 
    'is not spanned. See "How to: Combine DataGridView Cells by Spanning" for more information.
    '
    Private _spannedBy As CustomDataGridViewCell
    ''' <summary>
    ''' Compared by reference, so a repaint happens only when a different cell (or Nothing) is
    ''' assigned.
    ''' </summary>
    Public Property SpannedBy() As CustomDataGridViewCell
        Get
            Return _spannedBy
        End Get
        Set(ByVal Value As CustomDataGridViewCell)
            If Value Is _spannedBy Then
                _spannedBy = Value
            Else
                _spannedBy = Value
                Refresh()
            End If
        End Set
    End Property

#End Region

#Region " Selected "

    Private _selected As Boolean
    ''' <summary>
    ''' The flag lives in _selected, which Paint reads; clearing it also drops any tag selection
    ''' inside the cell.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            If Not Value.Equals(_selected) Then
                _selected = Value
                If Not Value Then
                    _selectedTags.Clear()
                End If
                Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Used as a set of tag identifiers; the stored values are always empty strings.
    ''' </summary>
    Private _selectedTags As Hashtable
    Private _selectedTag As Tag
    ''' <summary>
    ''' Rebuilds the selection from scratch: the cell text is parsed and every tag returned by
    ''' GetAllGenOrAspxTagsFromParent for the identifier is added, the first one becoming
    ''' _selectedTag. The Finally block repaints even on the early returns. A duplicate identifier
    ''' in the list makes Hashtable.Add throw, and the exception is rethrown after the repaint.
    ''' </summary>
    Public Sub SetSelectedTag(ByVal tagToSelect As Tag)
        _selectedTags.Clear()
        _selectedTag = Nothing
        Try
            If tagToSelect Is Nothing Then Return
            Dim ctrlName As String = tagToSelect.Identifier
            If ctrlName = "" Then Return
            If Value.ToString = "" Then Return

            If ctrlName = "" Then Return
            Dim parser As ASPXParser = New ASPXParser()
            parser.Parse(Value.ToString)
            Dim tagList As ArrayList = parser.GetAllGenOrAspxTagsFromParent(ctrlName)
            If tagList.Count > 0 Then
                _selectedTag = tagList(0)
            End If
            For Each tag As Tag In tagList
                _selectedTags.Add(tag.Identifier, "")
            Next
        Catch ex As Exception
            Throw ex
        Finally
            Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Needs a prior SetSelectedTagToBeCut with a selected tag; otherwise _toBeCutPasteTag is
    ''' Nothing and reading Identifier throws.
    ''' </summary>
    Public Function GetToBeCutTagName() As String
        Return _toBeCutPasteTag.Identifier
    End Function

    ''' <summary>
    ''' Needs a prior successful SetSelectedTag; otherwise _selectedTag is Nothing and reading
    ''' Identifier throws.
    ''' </summary>
    Public Function GetSelectedTagName() As String
        Return _selectedTag.Identifier
    End Function

    Function GetSelectedTag() As Parser.Tag
        Return _selectedTag
    End Function
    ''' <summary>
    ''' Empties only the identifier set and leaves _selectedTag as it was; no repaint happens when
    ''' nothing was selected.
    ''' </summary>
    Public Sub ClearSelectedTag()
        If _selectedTags.Count > 0 Then
            _selectedTags.Clear()
            Refresh()
        End If
    End Sub
    Public ReadOnly Property HasSelectedTags() As Boolean
        Get
            Return _selectedTags.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Reads 1 when the attribute is absent. Setting 1 removes the attribute, so only spans other
    ''' than 1 are stored: RowSpan = 3 stores "3", and RowSpan = 1 deletes it. The setter does not
    ''' repaint.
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
    ''' Same scheme as RowSpan, using the "colspan" attribute.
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
    ''' Stays Nothing until SetAttributes or SetColumnControl runs, so RowSpan and CellSpan depend
    ''' on one of those being called first.
    ''' </summary>
    Private _attributes As AttributeType()
    Public ReadOnly Property Attributes() As AttributeType()
        Get
            Return _attributes
        End Get
    End Property

    ''' <summary>
    ''' Header status is inferred from the back color alone, so any style with a
    ''' SystemColors.Control background counts as a section header.
    ''' </summary>
    Public ReadOnly Property IsSectionHeader() As Boolean
        Get
            Return (Style.BackColor = SystemColors.Control)
        End Get
    End Property
#End Region

#Region " CuttedOrPasted and To be cut and pasted List "

    ''' <summary>
    ''' When set, Paint tints the whole spanning cell light blue; it is separate from the per-tag
    ''' cut set below.
    ''' </summary>
    Private _toBeCutOrPasted As Boolean
    Public Property ToBeCopyOrCut() As Boolean
        Get
            Return _toBeCutOrPasted
        End Get
        Set(ByVal value As Boolean)
            If value.Equals(_toBeCutOrPasted) Then Return
            _toBeCutOrPasted = value
            Refresh()
        End Set
    End Property


    Private _toBeCutPasteTagNames As Hashtable
    Private _toBeCutPasteTag As Tag
    ''' <summary>
    ''' Does nothing when no tag names are marked, even if the whole-cell ToBeCopyOrCut flag is set.
    ''' </summary>
    Public Sub ClearTagToBeCut()
        If _toBeCutPasteTagNames.Count > 0 Then
            ToBeCopyOrCut = False
            _toBeCutPasteTagNames.Clear()
            _toBeCutPasteTag = Nothing
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Copies the current tag selection into the cut set and switches off the whole-cell cut flag.
    ''' The selection itself is left in place.
    ''' </summary>
    Public Sub SetSelectedTagToBeCut()
        ToBeCopyOrCut = False
        _toBeCutPasteTagNames.Clear()
        _toBeCutPasteTag = _selectedTag
        Dim e As IDictionaryEnumerator = _selectedTags.GetEnumerator
        While e.MoveNext()
            _toBeCutPasteTagNames.Add(e.Key, e.Value)
        End While
        Refresh()
    End Sub

    Public ReadOnly Property HasCtrlToBeCut() As Boolean
        Get
            Return _toBeCutPasteTagNames.Count > 0
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Assigning the text plus a space and then the saved text makes the grid see two value
    ''' changes, which redraws the cell. SetValue ignores spaces when comparing, so these
    ''' assignments do not clear the selection. Only the owner of a span walks the grid; the loop
    ''' casts every row and cell to the custom types.
    ''' </summary>
    Public Sub Refresh()
        If Not Value Is Nothing Then
            Dim save As String = Value.ToString
            Me.Value = Value.ToString & " "
            Me.Value = save
        End If
        If SpannedBy Is Me Then
            Dim grid As DataGridView = DataGridView
            If Not grid Is Nothing Then
                If grid.RowCount > 0 AndAlso grid.ColumnCount > 0 Then
                    For Each row As CustomDataGridViewRow In grid.Rows
                        For Each cell As CustomDataGridViewCell In row.Cells
                            If cell.SpannedBy Is Me AndAlso Not cell Is Me Then
                                cell.Refresh()
                            End If
                        Next cell
                    Next row
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' For section headers, columns 0, 6, 12 and so on show the row's SectionHeaderText, and the
    ''' other columns use default formatting. For other cells, the displayed text is the cached
    ''' identifier list; it is recomputed only when the incoming value differs from _prevValue, and
    ''' a Nothing value returns the last cached text.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        If IsSectionHeader Then
            If ColumnIndex Mod 6 = 0 Then
                Return (CType(Me.DataGridView.Rows.Item(Me.RowIndex), CustomDataGridViewRow)).SectionHeaderText
            End If
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End If
        If Not value Is Nothing AndAlso _prevValue <> value.ToString Then
            _prevFormattedValueString = GetFormattedValueString()
            _prevValue = Me.Value.ToString()
        End If
        Return _prevFormattedValueString
    End Function

    ''' <summary>
    ''' Identifiers of the top-level tags that have one, in parse order; text with no identified
    ''' tags yields an empty array. Paint assumes this order matches the lines of the displayed
    ''' text.
    ''' </summary>
    Function GetFormattedValueArray() As String()
        If (Me.Value.ToString = "") Then
            Dim list As ArrayList = New ArrayList()
            Return list.ToArray(GetType(String))
        End If
        Dim parser As ASPXParser = New ASPXParser()
        parser.Parse(Me.Value.ToString)
        Dim topParentTagList As ArrayList = parser.GenAndAspInCurrentDomLevel
        Dim strList As ArrayList = New ArrayList()
        For Each tag As Tag In topParentTagList
            If (tag.HasIdentifier) Then
                strList.Add(tag.Identifier)
            End If
        Next
        Return strList.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Joins with CRLF and trims the trailing break, so for example {"Button1","Label2"} becomes
    ''' "Button1" CRLF "Label2".
    ''' </summary>
    Function GetFormattedValueString() As String
        Dim result As String = ""
        Dim arr() As String = GetFormattedValueArray()
        For Each val As String In arr
            result &= val & vbCrLf
        Next
        Return result.Trim
    End Function

    ''' <summary>
    ''' Same filter as GetFormattedValueArray, but it returns the Tag objects instead of their
    ''' identifiers.
    ''' </summary>
    Function GetTagsWithIdentifier() As Tag()
        If (Me.Value.ToString = "") Then
            Dim list As ArrayList = New ArrayList()
            Return list.ToArray(GetType(Tag))
        End If
        Dim parser As ASPXParser = New ASPXParser()
        parser.Parse(Me.Value.ToString)
        Dim topParentTagList As ArrayList = parser.GenAndAspInCurrentDomLevel
        Dim tagList As ArrayList = New ArrayList()
        For Each tag As Tag In topParentTagList
            If (tag.HasIdentifier) Then
                tagList.Add(tag)
            End If
        Next
        Return tagList.ToArray(GetType(Tag))
    End Function

    ''' <summary>
    ''' The tag comes from a parse made just for this call, so changing it does not change Value.
    ''' </summary>
    Public Function GetTagByName(ByVal tagName As String) As Tag
        Dim parser As ASPXParser = New ASPXParser()
        parser.Parse(Me.Value.ToString)
        Return parser.GetTagById(tagName)
    End Function

    ''' <summary>
    ''' If the next sibling holds only whitespace, for example the line break after the tag, it is
    ''' removed too so blank lines don't build up. Writing the new text through Value goes through
    ''' SetValue, which clears the selection when the text really changed.
    ''' </summary>
    Public Sub RemoveTag(ByVal name As String)
        Dim parser As ASPXParser = New ASPXParser()
        parser.Parse(Me.Value.ToString)
        Dim tagToRemove As Tag = parser.GetTagById(name)
        Dim nextSibling As Tag = tagToRemove.GetNextSibling()
        If Not (nextSibling Is Nothing) Then
            Dim s As String = nextSibling.GetFullTagValueWithChild
            If s.Trim = "" Then
                parser.Remove(nextSibling, True)
            End If
        End If
        parser.Remove(tagToRemove, True)
        Me.Value = parser.ToString
    End Sub

    ''' <summary>
    ''' The new content is parsed on its own to get its top-level nodes; the cell text is then
    ''' parsed again and each node is inserted before the named tag, in order, so the nodes keep
    ''' their relative order. If the previous sibling does not end in a line break (only spaces are
    ''' trimmed), a space and CRLF are put in front; a trailing space and CRLF are always added.
    ''' </summary>
    Public Sub InsertTagBefore(ByVal siblingTagName As String, ByVal contentToInsert As String)
        Dim parser As ASPXParser = New ASPXParser()
        parser.Parse(Me.Value.ToString)
        Dim tag As Tag = parser.GetTagById(siblingTagName)
        Dim prevSibling As Tag = tag.GetPrevSibling
        contentToInsert = contentToInsert.Trim
        If Not prevSibling Is Nothing Then
            If Not prevSibling.Value.Trim(" "c).EndsWith(vbCrLf) Then
                contentToInsert = " " & vbCrLf & contentToInsert
            End If
        End If
        contentToInsert &= " " + vbCrLf
        parser.Parse(contentToInsert)
        Dim tagList As ArrayList = CType(parser.GetRoot(), Tag).ChildTags.ToArrayList
        parser.Parse(Me.Value.ToString)
        tag = parser.GetTagById(siblingTagName)
        For Each newTag As Tag In tagList
            tag.Parent.ChildTags.InsertBefore(tag, newTag)
        Next
        Me.Value = parser.ToString
    End Sub

    ''' <summary>
    ''' Appends raw text without parsing it. A space and CRLF separator is added only when existing
    ''' non-empty text does not already end in a line break; an empty value receives the content as
    ''' it is.
    ''' </summary>
    Public Sub AddTag(ByVal contentToInsert As String)
        contentToInsert = contentToInsert.Trim()
        If Not Me.Value Is Nothing AndAlso Me.Value.ToString <> "" Then
            If Not Me.Value.ToString.Trim(" "c).EndsWith(vbCrLf) Then
                contentToInsert = " " & vbCrLf & contentToInsert
            End If
        End If
        Me.Value = Me.Value & contentToInsert
    End Sub
    ''' <summary>
    ''' Span and id attributes are copied too, because both ignore flags are False.
    ''' </summary>
    Public Sub SetColumnControl(ByVal colCtrl As ColumnControl)
        SetAttributes(colCtrl.CellAttributes, False, False)
    End Sub

    ''' <summary>
    ''' Only a cell with both left and top borders, the top-left cell of a span, yields a control;
    ''' the other cells of the span return Nothing.
    ''' </summary>
    Function GetColumnControl() As ColumnControl
        If Me.Border.Left AndAlso Me.Border.Top Then ' eliminate any other spanned by cell
            Dim newColCtrl As New ColumnControl
            newColCtrl.CellAttributes = _attributes
            If Not Value Is Nothing Then
                newColCtrl.Value = Value.ToString
            End If
            Return newColCtrl
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Incoming attributes are passed through ClonedAttributes before being stored. With
    ''' ignoreSpan, this cell's own colspan and rowspan win: for example, an incoming colspan=2 is
    ''' removed when the cell has none. With ignoreId, the same rule applies to id. A Nothing
    ''' argument resets the cell to an empty attribute array.
    ''' </summary>
    Sub SetAttributes(ByVal attributes As AttributeType(), ByVal ignoreSpan As Boolean, ByVal ignoreId As Boolean)
        If attributes Is Nothing Then
            _attributes = New ArrayList().ToArray(GetType(AttributeType))
        Else
            Dim colCtrl As ColumnControl = New ColumnControl
            colCtrl.CellAttributes = attributes
            attributes = colCtrl.ClonedAttributes()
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
            If ignoreId Then
                If AttributeType.HasAttribute(_attributes, "id") Then
                    AttributeType.AddOrUpdateAttribute(attributes, "id", AttributeType.GetAttributeValue(_attributes, "id"))
                Else
                    AttributeType.RemoveAttribute(attributes, "id")
                End If
            End If
            _attributes = attributes
        End If
    End Sub

    ' This is a TIP from Microsoft. Instead of customizing the way the DGV 
    ' has painted the cell (which is expensive), customize the way we set the 
    ' data type for the cell programmatically, because we know the type
    ' Set the cell style as needed, or this function can be overrriden for each
    ' column
    Public Sub SetAsSectionHeader()
        If _headerStyle Is Nothing Then
            _headerStyle = New DataGridViewCellStyle()
            _headerStyle.Padding = New Padding(0, 0, 0, 0)
            _headerStyle.BackColor = SystemColors.Control
            _headerStyle.ForeColor = Color.Black
            _headerStyle.Alignment = DataGridViewContentAlignment.BottomLeft
            _headerStyle.WrapMode = DataGridViewTriState.False
            _headerStyle.ForeColor = Color.SlateGray
            _headerStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, FontStyle.Italic, GraphicsUnit.Point, CType(0, Byte))
        End If
        Style = _headerStyle
    End Sub


    ''' <summary>
    ''' Looks up by identifier in the current tag selection set.
    ''' </summary>
    Public Function IsSelectedCtrl(ByVal ctrlName As String) As Boolean
        Return _selectedTags.Contains(ctrlName)
    End Function

    ''' <summary>
    ''' Section headers always get inset top and bottom edges. Other cells drop each edge whose
    ''' Border flag is off, which is how the cells of a span appear merged.
    ''' </summary>
    Protected Overrides Sub PaintBorder(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal bounds As System.Drawing.Rectangle, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle)
        If IsSectionHeader Then
            advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.Inset
            advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.Inset
        Else
            If Not _border.Left Then
                advancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not _border.Right Then
                advancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not _border.Top Then
                advancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            End If
            If Not _border.Bottom Then
                advancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            End If
        End If
        MyBase.PaintBorder(graphics, clipBounds, bounds, cellStyle, advancedBorderStyle)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, _
        ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, _
        ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
        ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, _
        ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
        ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
        ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        ' Discarding the grid's state means the built-in selection look never shows; the colours
        ' below depend only on this cell's own flags.
        cellState = DataGridViewElementStates.Visible

        If _toBeCutOrPasted AndAlso SpannedBy Is Me Then
            cellStyle.ForeColor = Color.Black
            cellStyle.BackColor = Color.LightBlue

        End If
        ' The whole-cell blue applies only when the spanning cell has no tag selection, so a tag
        ' highlight is not hidden by a full-cell highlight.
        If _selected AndAlso SpannedBy._selectedTags.Count = 0 Then
            cellStyle.ForeColor = Color.White
            cellStyle.BackColor = Color.Blue
        End If

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
            value, formattedValue, errorText, cellStyle, _
            advancedBorderStyle, System.Windows.Forms.DataGridViewPaintParts.All)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
            value, formattedValue, errorText, cellStyle, _
            advancedBorderStyle, System.Windows.Forms.DataGridViewPaintParts.Background)

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, _
            value, formattedValue, errorText, cellStyle, _
            advancedBorderStyle, System.Windows.Forms.DataGridViewPaintParts.ContentForeground)

        ' The content height is split evenly among the identifiers. With a content height of 60
        ' and 3 identifiers, each band is 20 high and the second one starts at the top padding
        ' plus 20. Each band is as wide as its identifier measured in the highlight font.
        If _selectedTags.Count > 0 Then
            Dim strList As String() = GetFormattedValueArray()
            Dim y As Single = Style.Padding.Top + cellBounds.Y
            Dim h As Single = CType(ContentBounds.Height / strList.Length, Single)
            For Each s As String In strList
                If _selectedTags.Contains(s) Then
                    Dim w As Single = graphics.MeasureString(s, _ctrlSelectedStyle.Font).Width
                    graphics.FillRectangle(Brushes.Blue, CType(cellBounds.X, Single) + CType(cellStyle.Padding.Left, Single), y, w, h + 2)
                    graphics.DrawString(s, _ctrlSelectedStyle.Font, Brushes.White, cellBounds.X + cellStyle.Padding.Left + 1, y + 1)
                End If
                y += h
            Next
        End If
        ' Cut bands are drawn only when the cell is not selected, so the selection highlight wins.
        If _toBeCutPasteTagNames.Count > 0 Then
            Dim strList As String() = GetFormattedValueArray()
            Dim y As Single = Style.Padding.Top + cellBounds.Y
            Dim h As Single = CType(ContentBounds.Height / strList.Length, Single)
            For Each s As String In strList
                If _toBeCutPasteTagNames.Contains(s) AndAlso Not _selected Then
                    Dim w As Single = graphics.MeasureString(s, _ctrlSelectedStyle.Font).Width
                    graphics.FillRectangle(Brushes.LightBlue, CType(cellBounds.X, Single) + CType(cellStyle.Padding.Left, Single), y, w, h + 2)
                    graphics.DrawString(s, _ctrlSelectedStyle.Font, Brushes.White, cellBounds.X + cellStyle.Padding.Left + 1, y + 1)
                End If
                y += h
            Next
        End If

        ' Text with content but no displayable identifiers, for example only unnamed tags, gets a
        ' small green triangle in the top-left corner so the cell doesn't look empty.
        If Not IsSectionHeader Then
            If formattedValue Is Nothing OrElse formattedValue.ToString = "" Then
                If Not Me.Value Is Nothing AndAlso Me.Value.ToString.Trim() <> "" Then
                    Dim textPath As GraphicsPath = New GraphicsPath()
                    textPath.AddLine(New Point(cellBounds.X, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y + 6))
                    textPath.AddLine(New Point(cellBounds.X, cellBounds.Y + 6), New Point(cellBounds.X + 6, cellBounds.Y))
                    textPath.AddLine(New Point(cellBounds.X + 6, cellBounds.Y), New Point(cellBounds.X, cellBounds.Y))
                    graphics.FillPath(Brushes.LawnGreen, textPath)
                    textPath.Dispose()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Me.Value still holds the old text here. A Nothing value, or a change that remains after
    ''' stripping spaces and CRLFs, clears all selection and cut state. A change in whitespace only,
    ''' like Refresh's added space, keeps it, which also stops Refresh from re-entering this branch.
    ''' </summary>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        If value Is Nothing Then
            _selectedTags.Clear()
            _selectedTag = Nothing
            _toBeCutPasteTagNames.Clear()
            _toBeCutPasteTag = Nothing
        End If
        If Not value Is Nothing AndAlso Not Me.Value Is Nothing AndAlso value.ToString.Replace(" ", "").Replace(vbCrLf, "") <> Me.Value.ToString.Replace(" ", "").Replace(vbCrLf, "") Then
            'Clear any tag selection when value is modified
            _selectedTags.Clear()
            _selectedTag = Nothing
            _toBeCutPasteTagNames.Clear()
            _toBeCutPasteTag = Nothing
            Refresh()
        End If
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
