''' <summary>
''' Per-session named values, the sibling of ApplicationState: the desktop program is one session,
''' so the values are kept in memory.
''' </summary>
Public NotInheritable Class SessionState

    Private Shared ReadOnly _collection As New Hashtable

    Private Sub New()
    End Sub

    Public Shared Property Item(ByVal key As String) As Object
        Get
            Return _collection.Item(key)
        End Get
        Set(ByVal value As Object)
            _collection.Item(key) = value
        End Set
    End Property

    ''' <summary>
    ''' The value as text, Nothing when the key holds nothing.
    ''' </summary>
    Public Shared ReadOnly Property ItemAsString(ByVal key As String) As String
        Get
            Dim v As Object = Item(key)
            If IsNothing(v) Then Return Nothing
            Return v.ToString()
        End Get
    End Property
End Class
