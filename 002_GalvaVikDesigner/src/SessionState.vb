Imports System.Web

''' <summary>
''' Per-session named values, the sibling of ApplicationState: the web session when there is one,
''' otherwise one in-memory store for the desktop process.
''' </summary>
Public NotInheritable Class SessionState

    Private Shared ReadOnly _collection As New Hashtable

    Private Sub New()
    End Sub

    Public Shared Property Item(ByVal key As String) As Object
        Get
            If Not IsNothing(HttpContext.Current) AndAlso Not IsNothing(HttpContext.Current.Session) Then
                Return HttpContext.Current.Session.Item(key)
            End If
            SyncLock _collection
                Return _collection.Item(key)
            End SyncLock
        End Get
        Set(ByVal value As Object)
            If Not IsNothing(HttpContext.Current) AndAlso Not IsNothing(HttpContext.Current.Session) Then
                HttpContext.Current.Session.Item(key) = value
                Return
            End If
            SyncLock _collection
                _collection.Item(key) = value
            End SyncLock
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
