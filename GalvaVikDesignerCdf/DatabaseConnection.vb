Namespace Global.BaseClasses.Configuration
    ''' <summary>
    ''' A database connection of the application, as far as the designer shows it: the name under
    ''' which its server is displayed.
    ''' </summary>
    Public Class DatabaseConnection
        Public Property DatabaseServerDisplayName() As String
    End Class
End Namespace
