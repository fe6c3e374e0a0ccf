Imports System.IO

Namespace Global.BaseClasses.Utils

    ''' <summary>
    ''' Culture-independent case conversion, so keys compare the same on every machine.
    ''' </summary>
    Public NotInheritable Class StringUtils
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Nothing stays Nothing.
        ''' </summary>
        Public Shared Function InvariantUCase(ByVal s As String) As String
            If s Is Nothing Then Return Nothing
            Return s.ToUpperInvariant()
        End Function

        Public Shared Function InvariantLCase(ByVal s As String) As String
            If s Is Nothing Then Return Nothing
            Return s.ToLowerInvariant()
        End Function
    End Class

    Public NotInheritable Class FileUtils
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sets or clears the file's read-only attribute. A file that does not exist (yet) is
        ''' left alone.
        ''' </summary>
        Public Shared Sub SetFileReadOnly(ByVal path As String, ByVal [readOnly] As Boolean)
            If Not File.Exists(path) Then Return
            Dim attr As FileAttributes = File.GetAttributes(path)
            If [readOnly] Then
                attr = attr Or FileAttributes.ReadOnly
            Else
                attr = attr And Not FileAttributes.ReadOnly
            End If
            File.SetAttributes(path, attr)
        End Sub
    End Class

End Namespace
