' Alignment and command enums for the designer grid, plus shared helpers. The alignment helpers
' read and write text-align and vertical-align inside an attribute array's "style" value, parsing
' it into a CssStyleCollection from CssStyleTools.Create. The single-array overloads do the
' parsing and writing. The ArrayList overloads apply them to each cell not covered by another
' cell's span, and the setters pass changed attributes back through SetAttributes. The remaining
' helpers measure how wide text really draws, find the focused control in a tree, append a unit to
' a number, and ask a grid's command handler whether the page is proforma.
Imports System.Collections
Imports System.Web.UI
Imports GalvaVik.DesignerUI
Imports GalvaVik.CSharpUtilities

''' <summary>
''' Unknown stands for "not set" and also for mixed values across several selected cells.
''' </summary>
Public Enum TextAlignmentType
    Left
    Center
    Justify
    Right
    Unknown
End Enum

''' <summary>
''' The CSS keyword for each member is spelled out in Get/SetVerticalAlignment; Subscript and
''' Superscript map to "sub" and "sup".
''' </summary>
Public Enum VerticalAlignmentType
    Baseline
    Bottom
    Middle
    Subscript
    Superscript
    TextTop
    TextBottom
    Top
    Unknown
End Enum

Public Enum MergeStyle
    Column
    Row
    Both
End Enum

''' <summary>
''' Kinds of requests carried by DataGridCommand; in this file only IsProforma is used, by
''' IsProforma below.
''' </summary>
Public Enum CommandType
    ApplyTabContainer
    CanPaste
    CanCopyOrCut
    CommitAllTabChanges
    CommitCodeTabInput
    CreateBlankPanel
    GetTabs
    ResetCodeTab
    Copy
    DisplayOutputDialogMessage
    DoubleClick
    GetUniqueName
    PromptRecreatePage
    IsMasterPage
    IsProforma
    PageDirective
    Paste
    QuickEditUpdate
    RemoveTabContainer
    Rename
    SetupConfigureMI
    SetupEditMI
    SetupPageSizeMI
    SetupQueryWizardMI
    SetupPropertyMI
    ShouldUnderline
    UpdateSaveCode
    ZoomIn
    ZoomOut
    CanCut
    CanEditCopy
    CanEditPaste
    CopyCells
    PasteCells
    CreateTabContainer
    DoubleClickTag
    GetCodeTabs
    GetNewID
    NewGUID
    ProcessAttributeID
    OpenRenameTagDialog
    GetPropertyMenu
    GetQueryMenu
    GetTagPropertyVisible
    GetEnableExpressionActionMI
    GetVisibleExpressionActionMI
    GetCssClassExpressionActionMI
End Enum


Public Class Utils


    ''' <summary>
    ''' The whole style string is lowercased before parsing, so "TEXT-ALIGN: Center" reads as
    ''' Center. Any exception while reading or parsing is swallowed, which leaves the collection as
    ''' created, and the result is then Unknown.
    ''' </summary>
    Public Shared Function GetTextAlignment(ByVal attrs() As AttributeType) As TextAlignmentType
        Dim style As CssStyleCollection
        style = CssStyleTools.Create
        Dim returnAlign As TextAlignmentType = TextAlignmentType.Unknown

        Try
            style.Value = AttributeType.GetAttributeValue(attrs, "style").ToLower()
        Catch ex As Exception

        End Try

        If style("text-align") = "left" Then
            returnAlign = TextAlignmentType.Left
        ElseIf style("text-align") = "center" Then
            returnAlign = TextAlignmentType.Center
        ElseIf style("text-align") = "right" Then
            returnAlign = TextAlignmentType.Right
        ElseIf style("text-align") = "justify" Then
            returnAlign = TextAlignmentType.Justify
        Else
            returnAlign = TextAlignmentType.Unknown
        End If

        Return returnAlign
    End Function

    ''' <summary>
    ''' Cells covered by another cell's span are skipped. The result is the shared alignment, or
    ''' Unknown for an empty list or mixed values: left, left gives Left, while left, right returns
    ''' Unknown as soon as the second cell is read.
    ''' </summary>
    Public Shared Function GetTextAlignment(ByVal cells As ArrayList) As TextAlignmentType
        Dim cell As GridCell
        Dim align As TextAlignmentType = TextAlignmentType.Unknown
        Dim foundOne As Boolean = False
        Dim newAlign As TextAlignmentType = TextAlignmentType.Unknown

        For Each cell In cells
            If cell.SpannedBy Is cell Then
                newAlign = GetTextAlignment(cell.Attributes)
                If foundOne AndAlso newAlign <> align Then
                    ' If more than one cell was selected and their alignments were mixed, set to "unknown"
                    Return TextAlignmentType.Unknown
                Else
                    ' If one cell was selected or the alignment is the same for each cell, use that value
                    align = newAlign
                    foundOne = True
                End If
            End If

        Next

        Return align
    End Function

    ''' <summary>
    ''' Same approach as the text-alignment reader, applied to vertical-align, with "sub" and "sup"
    ''' read as Subscript and Superscript.
    ''' </summary>
    Public Shared Function GetVerticalAlignment(ByVal attrs() As AttributeType) As VerticalAlignmentType
        Dim style As CssStyleCollection
        style = CssStyleTools.Create
        Dim returnAlign As VerticalAlignmentType = VerticalAlignmentType.Unknown

        Try
            style.Value = AttributeType.GetAttributeValue(attrs, "style").ToLower()
        Catch ex As Exception

        End Try

        If style("vertical-align") = "baseline" Then
            returnAlign = VerticalAlignmentType.Baseline
        ElseIf style("vertical-align") = "bottom" Then
            returnAlign = VerticalAlignmentType.Bottom
        ElseIf style("vertical-align") = "middle" Then
            returnAlign = VerticalAlignmentType.Middle
        ElseIf style("vertical-align") = "sub" Then
            returnAlign = VerticalAlignmentType.Subscript
        ElseIf style("vertical-align") = "sup" Then
            returnAlign = VerticalAlignmentType.Superscript
        ElseIf style("vertical-align") = "text-top" Then
            returnAlign = VerticalAlignmentType.TextTop
        ElseIf style("vertical-align") = "text-bottom" Then
            returnAlign = VerticalAlignmentType.TextBottom
        ElseIf style("vertical-align") = "top" Then
            returnAlign = VerticalAlignmentType.Top
        Else
            returnAlign = VerticalAlignmentType.Unknown
        End If

        Return returnAlign
    End Function

    ''' <summary>
    ''' Same rules as the ArrayList text-alignment overload: covered cells are skipped, and an empty
    ''' list or mixed values give Unknown.
    ''' </summary>
    Public Shared Function GetVerticalAlignment(ByVal cells As ArrayList) As VerticalAlignmentType
        Dim cell As GridCell
        Dim align As VerticalAlignmentType = VerticalAlignmentType.Unknown
        Dim foundOne As Boolean = False
        Dim newAlign As VerticalAlignmentType = VerticalAlignmentType.Unknown

        For Each cell In cells
            If cell.SpannedBy Is cell Then
                newAlign = GetVerticalAlignment(cell.Attributes)
                If foundOne AndAlso newAlign <> align Then
                    ' If more than one cell was selected and their alignments were mixed, set to "unknown"
                    Return VerticalAlignmentType.Unknown
                Else
                    ' If one cell was selected or the alignment is the same for each cell, use that value
                    align = newAlign
                    foundOne = True
                End If
            End If

        Next

        Return align
    End Function

    ''' <summary>
    ''' attrs is ByRef so the caller receives the updated array; it returns True only when the
    ''' stored style text has to change.
    ''' </summary>
    Public Shared Function SetTextAlignment(ByRef attrs() As AttributeType, ByVal align As TextAlignmentType) As Boolean
        Dim returnValue As Boolean = False

        Dim style As String = AttributeType.GetAttributeValue(attrs, "style")

        Dim alignValue As String = ""
        Select Case align
            Case TextAlignmentType.Center
                alignValue = "center"
            Case TextAlignmentType.Left
                alignValue = "left"
            Case TextAlignmentType.Justify
                alignValue = "justify"
            Case TextAlignmentType.Right
                alignValue = "right"
            ' Unknown, or any value outside the enum, leaves alignValue empty, which removes
            ' text-align instead of writing a value.
            Case TextAlignmentType.Unknown
                alignValue = ""
        End Select

        Dim computedstyle As CssStyleCollection
        computedstyle = CssStyleTools.Create

        Try
            computedstyle.Value = style
        Catch ex As Exception

        End Try

        If alignValue = "" Then
            computedstyle.Remove("text-align")
        Else
            computedstyle.Add("text-align", alignValue)
        End If

        ' The rebuilt style is compared as text with the stored value, and attrs is touched only
        ' when they differ. A style left empty removes the attribute instead of keeping style="".
        If computedstyle.Value <> AttributeType.GetAttributeValue(attrs, "style") Then

            returnValue = True

            If computedstyle.Value = "" Then
                AttributeType.RemoveAttribute(attrs, "style")
            Else
                AttributeType.AddOrUpdateAttribute(attrs, "style", computedstyle.Value)
            End If

        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Each cell not covered by another cell's span is updated, and SetAttributes is called only
    ''' for cells whose style changed; it returns True if at least one cell changed.
    ''' </summary>
    Public Shared Function SetTextAlignment(ByVal cells As ArrayList, ByVal align As TextAlignmentType) As Boolean
        Dim returnValue As Boolean = False
        Dim cell As GridCell
        Dim attrs() As AttributeType
        For Each cell In cells
            If cell.SpannedBy Is cell Then
                attrs = cell.Attributes
                If SetTextAlignment(attrs, align) Then
                    returnValue = True
                    cell.SetAttributes(attrs, False)
                End If
            End If
        Next

        Return returnValue
    End Function

    Public Shared Function SetVerticalAlignment(ByRef attrs() As AttributeType, ByVal align As VerticalAlignmentType) As Boolean
        Dim style As String = AttributeType.GetAttributeValue(attrs, "STYLE")
        Dim returnValue As Boolean

        Dim alignValue As String = ""
        ' Unknown has no case, so alignValue stays empty and vertical-align is removed.
        Select Case align
            Case VerticalAlignmentType.Baseline
                alignValue = "baseline"
            Case VerticalAlignmentType.Bottom
                alignValue = "bottom"
            Case VerticalAlignmentType.Middle
                alignValue = "middle"
            Case VerticalAlignmentType.Subscript
                alignValue = "sub"
            Case VerticalAlignmentType.Superscript
                alignValue = "sup"
            Case VerticalAlignmentType.TextTop
                alignValue = "text-top"
            Case VerticalAlignmentType.TextBottom
                alignValue = "text-bottom"
            Case VerticalAlignmentType.Top
                alignValue = "top"
        End Select

        Dim computedStyle As CssStyleCollection
        computedStyle = CssStyleTools.Create

        Try
            computedStyle.Value = style
        Catch ex As Exception

        End Try

        If alignValue = "" Then
            computedStyle.Remove("vertical-align")
        Else
            computedStyle.Add("vertical-align", alignValue)
        End If

        ' As with text alignment, the result stays False unless the stored style text actually
        ' changes.
        returnValue = False

        If computedStyle.Value <> AttributeType.GetAttributeValue(attrs, "style") Then

            returnValue = True

            If computedStyle.Value = "" Then
                AttributeType.RemoveAttribute(attrs, "style")
            Else
                AttributeType.AddOrUpdateAttribute(attrs, "style", computedStyle.Value)
            End If

        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Same flow as the ArrayList SetTextAlignment: only changed, uncovered cells are written back,
    ''' and it returns True if any changed.
    ''' </summary>
    Public Shared Function SetVerticalAlignment(ByVal cells As ArrayList, ByVal align As VerticalAlignmentType) As Boolean
        Dim returnValue As Boolean = False
        Dim cell As GridCell
        Dim attrs() As AttributeType
        For Each cell In cells
            If cell.SpannedBy Is cell Then
                attrs = cell.Attributes
                If SetVerticalAlignment(attrs, align) Then
                    returnValue = True
                    cell.SetAttributes(attrs, False)
                End If
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the width the text really covers, without the trailing space that MeasureString adds.
    ''' The text plus "|" is drawn so that its measured width ends at the right edge of a 32x1 white
    ''' bitmap, lifted by half the font height so the single pixel row crosses the glyphs. The scan
    ''' then walks left from column 31 and takes one off the width per column until it reaches a
    ''' dark pixel.
    ''' </summary>
    Public Shared Function MeasureDisplayStringWidth(ByVal graphics As System.Drawing.Graphics, ByVal text As String, ByVal font As System.Drawing.Font) As Integer

        Dim bitmap As System.Drawing.Bitmap
        Dim extra_margin As Integer = 32

        ' The bitmap takes its resolution from the given graphics, so its pixels match the
        ' measurement.
        bitmap = New System.Drawing.Bitmap(extra_margin, 1, graphics)

        Dim size_f As System.Drawing.SizeF = graphics.MeasureString(text, font)

        Dim graph As System.Drawing.Graphics
        graph = System.Drawing.Graphics.FromImage(bitmap)

        Dim old_w As Integer = Convert.ToInt32(size_f.Width)
        If (Nothing IsNot graph) Then
            graph.Clear(System.Drawing.Color.White)

            ' Define the location we want to write the text.
            Const yy As Integer = 0

            ' Draw the text.
            graph.DrawString(text + "|", font, System.Drawing.Brushes.Black, Convert.ToSingle(extra_margin - old_w), Convert.ToSingle((0 - font.Height) / 2))

            ' The decrement runs before the test, so the column holding the dark pixel is also
            ' subtracted: with a measured width of 50 and a first dark pixel at x = 29, columns
            ' 31, 30 and 29 are visited and 47 is returned.
            For x As Integer = extra_margin - 1 To 0 Step -1
                ' Move towards the left until the first non-white pixel is found;
                ' this gives the amount to cut off the end of the string.
                old_w = old_w - 1
                If (bitmap.GetPixel(x, yy).R <> System.Drawing.Color.White.R) Then
                    Exit For
                End If
            Next x
            graph.Dispose()
        End If
        bitmap.Dispose()
        Return old_w
    End Function

    ''' <summary>
    ''' Depth-first search that returns the parent itself if it has focus, or else the first focused
    ''' descendant in Controls order; it returns Nothing for a Nothing parent or when no control in
    ''' the tree has focus.
    ''' </summary>
    Public Shared Function FindFocusedControl(ByVal parentCtrl As System.Windows.Forms.Control) As System.Windows.Forms.Control
        If parentCtrl IsNot Nothing Then
            If parentCtrl.Focused Then
                Return parentCtrl
            End If
            If parentCtrl.Controls IsNot Nothing Then
                For Each ctrl As System.Windows.Forms.Control In parentCtrl.Controls
                    Dim resultCtrl As System.Windows.Forms.Control
                    resultCtrl = FindFocusedControl(ctrl)
                    If resultCtrl IsNot Nothing Then
                        Return resultCtrl
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The trimmed value is parsed as a Double, so " 12 " with "px" gives "12px" and "12.50" gives
    ''' "12.5px". Text that does not parse, such as "12px", empty text or Nothing, is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function AppendUnitForInteger(ByVal value As String, ByVal unit As String) As String
        Try
            Dim num As Double = Double.Parse(value.Trim())
            Return num & unit
        Catch e As Exception
            Return value
        End Try
    End Function

    ''' <summary>
    ''' The command goes out through the grid so that a handler can set ReturnObj. Convert.ToBoolean
    ''' turns an unset (Nothing) result into False, so the answer is False when no handler replies.
    ''' </summary>
    Public Shared Function IsProforma(ByVal grid As Grid) As Boolean
        Dim args As New DataGridCommand(CommandType.IsProforma, Nothing)
        grid.RaiseSendCommand(args)
        Return Convert.ToBoolean(args.ReturnObj)
    End Function

End Class
