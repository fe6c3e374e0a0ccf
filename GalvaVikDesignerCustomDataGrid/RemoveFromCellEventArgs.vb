''' <summary>
''' Holds the tag array passed in and returns that same array unchanged.
''' </summary>
Public Class RemoveFromCellEventArgs

    Private _tags As Parser.Tag()

    Public Sub New(ByVal tags As Parser.Tag())
        _tags = tags
    End Sub

    Public ReadOnly Property Tag() As Parser.Tag()
        Get
            Return _tags
        End Get
    End Property
End Class
