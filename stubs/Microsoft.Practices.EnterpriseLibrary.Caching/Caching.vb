' Stand-in for Microsoft.Practices.EnterpriseLibrary.Caching (only the members GalvaVik Designer calls), an in-memory cache.
Namespace Microsoft.Practices.EnterpriseLibrary.Caching

    Public Enum CacheItemPriority
        Normal
    End Enum

    ''' <summary>
    ''' A condition under which a cached item is no longer valid.
    ''' </summary>
    Public Interface ICacheItemExpiration
        Function HasExpired() As Boolean
    End Interface

    Public Class CacheItem
        Private ReadOnly _value As Object
        Private ReadOnly _expirations As ICacheItemExpiration()

        Friend Sub New(ByVal value As Object, ByVal expirations As ICacheItemExpiration())
            _value = value
            _expirations = expirations
        End Sub

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' True once any of the item's expirations reports expired.
        ''' </summary>
        Public ReadOnly Property HasExpired() As Boolean
            Get
                For Each e As ICacheItemExpiration In _expirations
                    If e.HasExpired() Then Return True
                Next
                Return False
            End Get
        End Property
    End Class

    Public Class CacheManager
        Private ReadOnly _items As New Dictionary(Of String, CacheItem)

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Nothing when the key is absent. An expired item is still returned.
        ''' </summary>
        Public Function GetItem(ByVal key As String) As CacheItem
            Dim item As CacheItem = Nothing
            _items.TryGetValue(key, item)
            Return item
        End Function

        Public Sub Add(ByVal key As String, ByVal value As Object)
            Add(key, value, CacheItemPriority.Normal, Nothing)
        End Sub

        ''' <summary>
        ''' Replaces any item held under the key.
        ''' </summary>
        Public Sub Add(ByVal key As String, ByVal value As Object, ByVal scavengingPriority As CacheItemPriority, _
                       ByVal refreshAction As Object, ByVal ParamArray expirations As ICacheItemExpiration())
            _items(key) = New CacheItem(value, expirations)
        End Sub

        Public Sub Remove(ByVal key As String)
            _items.Remove(key)
        End Sub
    End Class

    Public NotInheritable Class CacheFactory
        Private Shared ReadOnly _default As New CacheManager

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The one process-wide cache manager.
        ''' </summary>
        Public Shared Function GetCacheManager() As CacheManager
            Return _default
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

    ''' <summary>
    ''' Expires once the file's last write time differs from the one seen when it was created
    ''' (a deleted file counts as changed).
    ''' </summary>
    Public Class FileDependency
        Implements ICacheItemExpiration

        Private ReadOnly _fileName As String
        Private ReadOnly _lastWrite As DateTime

        Public Sub New(ByVal fullFileName As String)
            _fileName = fullFileName
            _lastWrite = System.IO.File.GetLastWriteTimeUtc(_fileName)
        End Sub

        Public Function HasExpired() As Boolean Implements ICacheItemExpiration.HasExpired
            Return System.IO.File.GetLastWriteTimeUtc(_fileName) <> _lastWrite
        End Function
    End Class

End Namespace
