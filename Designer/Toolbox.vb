Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI

''' <summary>
''' One control of the toolbox: the gen: tag it drops, named as Cdf's ComponentType names the
''' control, and the row sections it may go in (none given: any section).
''' </summary>
Public Class ToolboxControl
    Implements IDragNDropObject

    Private _type As ComponentType
    Private _sections() As RowSectionType

    Public Sub New(ByVal type As ComponentType, ByVal ParamArray sections() As RowSectionType)
        _type = type
        _sections = sections
    End Sub

    ''' <summary>The names the prototype gives its tags; a drop replaces them with unused ones.</summary>
    Public ReadOnly Property Names() As String() Implements IDragNDropObject.Names
        Get
            Return New String() {_type.ToString() & "1"}
        End Get
    End Property

    Public ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
        Get
            Return _type.ToString()
        End Get
    End Property

    Public Function CanDrop(ByVal SectionType As RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
        Return _sections.Length = 0 OrElse Array.IndexOf(_sections, SectionType) >= 0
    End Function

    Public ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
        Get
            Return New String() {"<GEN:" & _type.ToString() & " Name=""" & Names(0) & """/>"}
        End Get
    End Property

    ' The toolbox's controls are bound to no table or field; the layout's owner sets those later.
    Public ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
        Get
            Return _type
        End Get
    End Property

End Class

''' <summary>
''' The tree of controls beside the grid. A control is dragged from it onto a cell; the grid then
''' raises NewControlDropping, which Fill answers.
''' </summary>
Public Class Toolbox
    Inherits TreeView

    Public Sub New()
        Dock = DockStyle.Left
        Width = 160
        HideSelection = False
        ' A field value belongs to a record, a sort to the column headings, a statistic to the totals,
        ' filters and page buttons to the panels outside a table.
        Add("Fields", New ToolboxControl(ComponentType.FieldValue, RowSectionType.Repeater), _
                      New ToolboxControl(ComponentType.FieldLabel), _
                      New ToolboxControl(ComponentType.FieldSort, RowSectionType.Header), _
                      New ToolboxControl(ComponentType.FieldStatistic, RowSectionType.Totals), _
                      New ToolboxControl(ComponentType.Selection, RowSectionType.Repeater))
        Add("Filters", New ToolboxControl(ComponentType.FieldFilter, RowSectionType.Others), _
                       New ToolboxControl(ComponentType.SearchFilter, RowSectionType.Others), _
                       New ToolboxControl(ComponentType.Pagination, RowSectionType.Others))
        Add("Buttons", New ToolboxControl(ComponentType.Button), _
                       New ToolboxControl(ComponentType.LinkButton), _
                       New ToolboxControl(ComponentType.ImageButton))
        Add("Content", New ToolboxControl(ComponentType.Label), _
                       New ToolboxControl(ComponentType.Literal), _
                       New ToolboxControl(ComponentType.Image), _
                       New ToolboxControl(ComponentType.HyperLink))
        ExpandAll()
    End Sub

    Private Sub Add(ByVal group As String, ByVal ParamArray controls() As ToolboxControl)
        Dim groupNode As TreeNode = Nodes.Add(group)
        For Each control As ToolboxControl In controls
            groupNode.Nodes.Add(control.ObjectType).Tag = control
        Next
    End Sub

    Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
        MyBase.OnItemDrag(e)
        Dim node As TreeNode = DirectCast(e.Item, TreeNode)
        If TypeOf node.Tag Is IDragNDropObject Then DoDragDrop(node, DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Answers the grid's NewControlDropping: the dragged control's markup, each tag named with a
    ''' name no tag or id of the layout uses, or Cancel (and no markup) where the control may not go.
    ''' </summary>
    Public Shared Sub Fill(ByVal e As DropEventArgs, ByVal commands As GridCommands)
        Dim item As IDragNDropObject = TryCast(e.Node.Tag, IDragNDropObject)
        If item Is Nothing OrElse Not item.CanDrop(e.Section) Then
            e.Cancel = True
            Return
        End If
        Dim html As New List(Of String)
        For Each markup As String In item.GetGenTagPrototype
            html.Add(commands.FreshNames(markup))
        Next
        e.HTMLReturn = html.ToArray()
    End Sub

End Class
