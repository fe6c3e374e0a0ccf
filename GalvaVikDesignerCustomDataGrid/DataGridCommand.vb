''' <summary>
''' A request the grid sends to its host through SendCommand. The host handles it synchronously
''' and puts its answer, if any, in ReturnObj before the handler returns.
''' </summary>
Public Class DataGridCommand

    Private _commandType As CommandType
    Private _param As Object
    Private _returnObj As Object

    ''' <summary>
    ''' param is whatever the command carries: an Object() array, a Tag, a String, the Grid or
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal type As CommandType, Optional ByVal param As Object = Nothing)
        _commandType = type
        _param = param
    End Sub

    Public ReadOnly Property CommandType() As CommandType
        Get
            Return _commandType
        End Get
    End Property

    Public ReadOnly Property Param() As Object
        Get
            Return _param
        End Get
    End Property

    Public Property ReturnObj() As Object
        Get
            Return _returnObj
        End Get
        Set(ByVal value As Object)
            _returnObj = value
        End Set
    End Property

End Class
