''' <summary>
''' Key of a substitution binding: the variable's name and type. Two keys with the same name
''' and type (compared exactly) are equal, so either finds the binding in a Hashtable.
''' </summary>
Public Class TypeNameHashkey
    Private ReadOnly _name As String
    Private ReadOnly _type As String

    Public Sub New(ByVal name As String, ByVal type As String)
        _name = name
        _type = type
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Type() As String
        Get
            Return _type
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As TypeNameHashkey = TryCast(obj, TypeNameHashkey)
        If other Is Nothing Then Return False
        Return String.Equals(_name, other._name, StringComparison.Ordinal) AndAlso String.Equals(_type, other._type, StringComparison.Ordinal)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Dim nameHash As Integer = If(_name Is Nothing, 0, _name.GetHashCode())
        Dim typeHash As Integer = If(_type Is Nothing, 0, _type.GetHashCode())
        Return nameHash Xor (typeHash << 1)
    End Function
End Class
