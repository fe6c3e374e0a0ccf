' Row that holds the attribute array for its markup row and the text shown in its section-header
' cells. Attributes come in through SetRowControl or SetAttributes, which pass them through
' ClonedAttributes. They go out through GetRowControl via AttributeType.Clone.
Imports Parser

Public Class CustomDataGridViewRow
    Inherits DataGridViewRow

    Private _aboveLayoutName As String = ""
    Private _belowLayoutName As String = ""

    Public Sub New()
        MyBase.New()
        HeaderCell = New CustomDataGridViewRowHeaderCell()
    End Sub

    Public Sub SetRowControl(ByVal rowCtrl As RowControl)
        ' Passes False for ignoreId, so the incoming id replaces the row's own id.
        SetAttributes(rowCtrl.RowAttributes, False)
    End Sub

    Public Function GetRowControl() As RowControl
        Dim rowCt As New RowControl()
        rowCt.RowAttributes = AttributeType.Clone(_attributes)
        Return rowCt
    End Function

    ''' <summary>
    ''' A Nothing argument resets the row to an empty array. With ignoreId, the row keeps its
    ''' current id, or drops any incoming id when it has none.
    ''' </summary>
    Public Sub SetAttributes(ByVal attributes As AttributeType(), ByVal ignoreId As Boolean)
        If attributes Is Nothing Then
            _attributes = New ArrayList().ToArray(GetType(AttributeType))
        Else
            Dim rowCtrl As RowControl = New RowControl
            rowCtrl.RowAttributes = attributes
            attributes = rowCtrl.ClonedAttributes()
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

    Private _attributes As AttributeType()
    Public ReadOnly Property Attributes() As AttributeType()
        Get
            Return _attributes
        End Get
    End Property

    ''' <summary>
    ''' Read by CustomDataGridViewCell.GetFormattedValue for the header cells in columns 0, 6, 12
    ''' and so on.
    ''' </summary>
    Private _sectionHeaderText As String = ""
    Public Property SectionHeaderText() As String
        Get
            Return _sectionHeaderText
        End Get
        Set(ByVal value As String)
            _sectionHeaderText = value
        End Set
    End Property
End Class
