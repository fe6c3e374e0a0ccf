''' <summary>
''' A passthrough property's value with its type, the name of a PassThroughValueType member or
''' an empty string for an untyped value.
''' </summary>
Public Class PassthroughValue
    Public Value As String
    Public Type As String

    Public Sub New(ByVal value As String, ByVal type As String)
        Me.Value = value
        Me.Type = type
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
