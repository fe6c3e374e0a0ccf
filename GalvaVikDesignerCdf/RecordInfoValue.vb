''' <summary>
''' A record info property's value.
''' </summary>
Public Class RecordInfoValue
    Public Value As String

    Public Sub New(ByVal value As String)
        Me.Value = value
    End Sub
End Class
