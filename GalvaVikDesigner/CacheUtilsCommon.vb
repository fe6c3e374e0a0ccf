' Reads files and parses XML strings for callers, keeping file text in a shared Enterprise Library
' cache. GetFile builds a lower-cased key from the path and asks GetData for a cached value.
' GetData drops expired entries. On a miss, GetFile reads the file again and caches the text only
' for a few source and markup extensions. Those entries carry a file dependency, so changing the
' file on disk expires them. GetXmlDocument bypasses the cache and parses a fresh document on each
' call.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Web.HttpContext
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports Microsoft.Practices.EnterpriseLibrary

Public NotInheritable Class CacheUtilsCommon

    Private Shared _CM As Caching.CacheManager
    Private Shared ReadOnly Lock As Object = New Object
    Private Sub New()
        'do not allow instance creation
    End Sub

    ''' <summary>
    ''' Creates the cache manager from the factory's default configuration on first use, then reuses
    ''' that shared instance.
    ''' </summary>
    Private Shared ReadOnly Property CM() As Caching.CacheManager
        Get
            If IsNothing(_CM) Then
                _CM = Caching.CacheFactory.GetCacheManager()
            End If
            Return _CM
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for an expired item but leaves it in the cache. Only GetData removes expired
    ''' entries.
    ''' </summary>
    Private Shared Function GetItem(ByVal key As String, ByVal bCheckExpirations As Boolean) As Caching.CacheItem
        Dim cacheItem As Caching.CacheItem = CM.GetItem(key)
        If bCheckExpirations Then
            'Check to see if the data in the cache for the key has expired
            If HasExpired(cacheItem) Then
                Return Nothing
            End If
        End If
        Return cacheItem
    End Function

    ''' <summary>
    ''' Any missing key, expired item or stored Nothing ends up returning Nothing, so callers treat
    ''' Nothing as a cache miss.
    ''' </summary>
    Private Shared Function GetData(ByVal key As String, ByVal bCheckExpirations As Boolean) As Object
        Dim cacheItem As Caching.CacheItem = CM.GetItem(key)
        If bCheckExpirations Then
            'Check to see if the data in the cache for the key has expired
            If HasExpired(cacheItem) Then
                'Remove the old item from the cache
                ' remove will raise an exception if not found in the cache
                Try
                    CM.Remove(key)
                Catch ex As Exception
                End Try
                Return Nothing
            End If
        End If
        If IsNothing(cacheItem) Then
            Return Nothing
        End If
        Return cacheItem.Value
    End Function

    Private Shared Function RemoveItem(ByVal key As String) As Boolean
        If Not IsNothing(GetItem(key, False)) Then
            CM.Remove(key)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A missing item counts as not expired, so callers must still check it for Nothing.
    ''' </summary>
    Private Shared Function HasExpired(ByVal citem As Caching.CacheItem) As Boolean
        'cache item can be nothing
        If IsNothing(citem) Then
            Return False
        End If

        If citem.HasExpired Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "  Xml Loading Utils"

    'since call root key is referring to xml definition - do xmldocument 
    'and keyonly - currently rootnode is passed 
    Private Shared Function CreateKeyForXmlDocument(ByVal definitionString As String) As String
        Return "XmlDocument:" + definitionString
    End Function

    Private Shared Function GetCachedXmlDocument(ByVal key As String) As XmlDocument
        Return CType(GetData(key, True), XmlDocument)
    End Function

    Private Shared Sub AddCacheItem(ByVal key As String, ByVal item As XmlDocument)
        CM.Add(key, item)
    End Sub

    Private Shared Function CreateXmlDocument(ByVal xmlString As String) As XmlDocument
        Dim doc As XmlDocument = New XmlDocument
        ' Clearing the resolver stops the parser from fetching external DTDs or entities the XML
        ' refers to.
        doc.XmlResolver = Nothing
        doc.LoadXml(xmlString)
        Return doc
    End Function
    ''' <summary>
    ''' The flag is ignored, and each call returns a new, independent document.
    ''' </summary>
    Public Shared Function GetXmlDocument(ByVal xmlString As String, ByVal bGetClonedNode As Boolean) As XmlDocument
        Return CreateXmlDocument(xmlString)

    End Function
#End Region

#Region " File Loading Utils "

    ''' <summary>
    ''' Paths that differ only in letter case share one entry. For example, "C:\App\Page.ASPX" gives
    ''' the key "File:c:\app\page.aspx".
    ''' </summary>
    Private Shared Function CreateKeyForFile(ByVal filePath As String) As String
        Return "File:" + StringUtils.InvariantLCase(filePath)
    End Function

    Private Shared Function GetCachedFile(ByVal key As String) As String
        Return CType(GetData(key, True), String)
    End Function

    Private Shared Sub AddCacheItem(ByVal key As String, ByVal item As String, ByVal filepath As String)
        ' The dependency needs an absolute path, so a relative path is resolved against the
        ' process's current directory.
        filepath = Path.GetFullPath(filepath)
        Dim dependency As Caching.Expirations.FileDependency = New Caching.Expirations.FileDependency(filepath)
        Dim expirations() As Caching.ICacheItemExpiration = New Caching.ICacheItemExpiration() {dependency}
        CM.Add(key, item, Caching.CacheItemPriority.Normal, Nothing, expirations)
    End Sub

    Private Shared Function CreateFileContent(ByVal filePath As String) As String
        Return SharedUtils.GetFileContent(filePath)
    End Function

    Public Shared Function GetFile(ByVal filePath As String) As String
        Dim content As String
        Dim key As String = CreateKeyForFile(filePath)
        content = GetCachedFile(key)
        ' Only Nothing counts as a miss, so an empty file's cached "" is still served from the
        ' cache.
        If IsNothing(content) Then
            content = CreateFileContent(filePath)
            Dim keyExtension As String = Path.GetExtension(filePath).ToLower
            ' The extension is lower-cased first, so ".VB" matches. Any other extension is read
            ' from disk on every call.
            Select Case keyExtension
                Case ".vb", ".cs", ".aspx", ".ascx", ".xml"
                    AddCacheItem(key, content, filePath)
            End Select

        End If
        Return content
    End Function

    ''' <summary>
    ''' Expired entries are removed too, because RemoveItem looks up the key without checking
    ''' expiration.
    ''' </summary>
    Public Shared Sub RemoveFile(ByVal filePath As String)
        Dim key As String = CreateKeyForFile(filePath)
        RemoveItem(key)
    End Sub


#End Region

End Class
