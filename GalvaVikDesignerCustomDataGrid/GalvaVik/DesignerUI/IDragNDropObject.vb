' Contract for an object dragged onto the designer grid: it exposes its names, type, table, alias
' and field names, a payload, and says per row section type whether it can be dropped.
Imports GalvaVik.Designer.CustomDataGrid
Namespace Global.GalvaVik.DesignerUI

Public Interface IDragNDropObject

    ReadOnly Property Names() As String()
    ReadOnly Property ObjectType() As String
    Function CanDrop(ByVal SectionType As GalvaVik.Designer.RowSectionType) As Boolean
    ReadOnly Property GetGenTagPrototype() As String()

    ReadOnly Property TableName() As String
    ReadOnly Property TableAliasName() As String
    ReadOnly Property FieldName() As String

    ReadOnly Property Payload() As Object


End Interface

End Namespace
