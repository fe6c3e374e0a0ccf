Imports System.Xml.Serialization

''' <summary>
''' The layout of one section (Name is a SectionNameType member name): table attributes, the
''' markup before and after the table, and the rows with their cells.
''' </summary>
Public Class DataLayout
    <XmlAttribute()> Public Name As String
    <XmlAttribute()> Public PanelControlName As String
    <XmlArrayItem("Attribute")> Public TableAttributes() As AttributeType
    Public Prolog As New TextBlockType()
    <XmlElement("Row")> Public Row() As RowControl
    Public Epilog As New TextBlockType()

    ''' <summary>Deep copy: rows, cells, attributes, Prolog and Epilog are new objects.</summary>
    Public Function Clone() As DataLayout
        Dim copy As New DataLayout()
        copy.Name = Name
        copy.PanelControlName = PanelControlName
        copy.TableAttributes = AttributeType.Clone(TableAttributes)
        If Prolog Is Nothing Then copy.Prolog = Nothing Else copy.Prolog.Value = Prolog.Value
        If Epilog Is Nothing Then copy.Epilog = Nothing Else copy.Epilog.Value = Epilog.Value
        If Not Row Is Nothing Then
            ReDim copy.Row(Row.Length - 1)
            For i As Integer = 0 To Row.Length - 1
                If Not Row(i) Is Nothing Then
                    copy.Row(i) = New RowControl()
                    copy.Row(i).Section = Row(i).Section
                    copy.Row(i).RowAttributes = Row(i).ClonedAttributes()
                    If Not Row(i).Cell Is Nothing Then
                        ReDim copy.Row(i).Cell(Row(i).Cell.Length - 1)
                        For j As Integer = 0 To Row(i).Cell.Length - 1
                            If Not Row(i).Cell(j) Is Nothing Then
                                copy.Row(i).Cell(j) = New ColumnControl()
                                copy.Row(i).Cell(j).Value = Row(i).Cell(j).Value
                                copy.Row(i).Cell(j).CellAttributes = Row(i).Cell(j).ClonedAttributes()
                            End If
                        Next
                    End If
                End If
            Next
        End If
        Return copy
    End Function

    ''' <summary>The rows of one section type, in order; an empty array when there are none.</summary>
    Public Function GetRowsByType(ByVal section As RowSectionType) As RowControl()
        Dim rows As New List(Of RowControl)
        If Not Row Is Nothing Then
            For Each r As RowControl In Row
                If Not r Is Nothing AndAlso r.Section = section Then
                    rows.Add(r)
                End If
            Next
        End If
        Return rows.ToArray()
    End Function

    ''' <summary>Number of grid rows the layout occupies, rowspans included.</summary>
    Public Function GetNumOfBlockInRow() As Integer
        Dim numRows, numCols As Integer
        MeasureBlocks(Row, numRows, numCols)
        Return numRows
    End Function

    ''' <summary>Number of grid columns the layout occupies, colspans and rowspans from above included.</summary>
    Public Function GetNumOfBlockInCol() As Integer
        Dim numRows, numCols As Integer
        MeasureBlocks(Row, numRows, numCols)
        Return numCols
    End Function

    ''' <summary>Number of grid rows the rows of one section type occupy, rowspans included.</summary>
    Public Function GetNumOfBlockInRowForSection(ByVal section As RowSectionType) As Integer
        Dim numRows, numCols As Integer
        MeasureBlocks(GetRowsByType(section), numRows, numCols)
        Return numRows
    End Function

    ''' <summary>
    ''' Places the cells as an HTML table does: each cell takes the first column of its row that
    ''' no rowspan from a row above covers, and covers RowSpan x CellSpan slots. Every row counts,
    ''' and a rowspan reaching past the last row adds rows.
    ''' </summary>
    Private Shared Sub MeasureBlocks(ByVal rows() As RowControl, ByRef numRows As Integer, ByRef numCols As Integer)
        numRows = 0
        numCols = 0
        If rows Is Nothing Then
            Return
        End If
        Dim taken As New HashSet(Of Long)
        numRows = rows.Length
        For r As Integer = 0 To rows.Length - 1
            If rows(r) Is Nothing OrElse rows(r).Cell Is Nothing Then
                Continue For
            End If
            Dim c As Integer = 0
            For Each cell As ColumnControl In rows(r).Cell
                If cell Is Nothing Then
                    Continue For
                End If
                Do While taken.Contains(CLng(r) << 32 Or c)
                    c += 1
                Loop
                Dim rowSpan As Integer = Math.Max(cell.RowSpan, 1)
                Dim cellSpan As Integer = Math.Max(cell.CellSpan, 1)
                For m As Integer = r To r + rowSpan - 1
                    For n As Integer = c To c + cellSpan - 1
                        taken.Add(CLng(m) << 32 Or n)
                    Next
                Next
                numRows = Math.Max(numRows, r + rowSpan)
                c += cellSpan
                numCols = Math.Max(numCols, c)
            Next
        Next
    End Sub
End Class
