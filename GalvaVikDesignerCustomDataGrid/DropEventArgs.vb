''' <summary>
''' Raised when a tree node is dropped on a cell. The host fills HTMLReturn with the markup to
''' insert (element 0 into the target cell, the others into the cells to its right) and may set
''' the page prolog and epilog, or Cancel.
''' </summary>
Public Class DropEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private _node As TreeNode
    Private _section As RowSectionType
    Private _htmlReturn As String()
    Private _prologVal As String = ""
    Private _epilogVal As String = ""

    Public Sub New(ByVal node As TreeNode, ByVal section As RowSectionType)
        _node = node
        _section = section
    End Sub

    Public ReadOnly Property Node() As TreeNode
        Get
            Return _node
        End Get
    End Property

    Public ReadOnly Property Section() As RowSectionType
        Get
            Return _section
        End Get
    End Property

    Public Property HTMLReturn() As String()
        Get
            Return _htmlReturn
        End Get
        Set(ByVal value As String())
            _htmlReturn = value
        End Set
    End Property

    Public Property PrologVal() As String
        Get
            Return _prologVal
        End Get
        Set(ByVal value As String)
            _prologVal = value
        End Set
    End Property

    Public Property EpilogVal() As String
        Get
            Return _epilogVal
        End Get
        Set(ByVal value As String)
            _epilogVal = value
        End Set
    End Property

End Class
