''' <summary>
''' Holds a cell rectangle (left and right columns, upper and bottom rows), one selected cell and a
''' layout name, with -1 marking any integer as unset. The default constructor arguments, Reset and
''' Equal(Nothing) all produce that same unset state, with an empty layout name. Equal overwrites
''' this instance from another one in place, so existing references to it see the new values, while
''' the copy constructor builds a separate instance by the same rules. Compare is the equality test
''' and needs all seven values to match. Size returns the layout name's length plus a fixed 32.
''' </summary>
Public Class Position
    ''' <summary>
    ''' Every coordinate field starts at -1, and the rest of the class treats -1 as "not set".
    ''' </summary>
    Private _LeftColumn As Integer = -1
    Private _UpperRow As Integer = -1
    Private _RightColumn As Integer = -1
    Private _BottomRow As Integer = -1
    Private _SelectedColumn As Integer = -1
    Private _SelectedRow As Integer = -1
    ''' <summary>
    ''' Both constructors assign this field ("" by default), so it is Nothing only if LayoutName is
    ''' later set to Nothing.
    ''' </summary>
    Private _layoutName As String

    Public Property LeftColumn() As Integer
        Get
            Return _LeftColumn
        End Get
        Set(ByVal value As Integer)
            _LeftColumn = value
        End Set
    End Property

    Public Property UpperRow() As Integer
        Get
            Return _UpperRow
        End Get
        Set(ByVal value As Integer)
            _UpperRow = value
        End Set
    End Property

    Public Property RightColumn() As Integer
        Get
            Return _RightColumn
        End Get
        Set(ByVal value As Integer)
            _RightColumn = value
        End Set
    End Property

    Public Property BottomRow() As Integer
        Get
            Return _BottomRow
        End Get
        Set(ByVal value As Integer)
            _BottomRow = value
        End Set
    End Property

    Public Property SelectedRow() As Integer
        Get
            Return _SelectedRow
        End Get
        Set(ByVal value As Integer)
            _SelectedRow = value
        End Set
    End Property

    Public Property SelectedColumn() As Integer
        Get
            Return _SelectedColumn
        End Get
        Set(ByVal value As Integer)
            _SelectedColumn = value
        End Set
    End Property

    Public Property LayoutName() As String
        Get
            Return _layoutName
        End Get
        Set(ByVal value As String)
            _layoutName = value
        End Set
    End Property

    ''' <summary>
    ''' Assigns rather than compares: it copies all seven values from p into this instance, or
    ''' resets them when p is Nothing; use Compare to test equality.
    ''' </summary>
    Public Sub [Equal](ByVal p As Position)
        If p Is Nothing Then
            _BottomRow = -1
            _layoutName = ""
            _LeftColumn = -1
            _UpperRow = -1
            _RightColumn = -1
            _SelectedColumn = -1
            _SelectedRow = -1
        Else
            _BottomRow = p.BottomRow
            _layoutName = p.LayoutName
            _LeftColumn = p.LeftColumn
            _UpperRow = p.UpperRow
            _RightColumn = p.RightColumn
            _SelectedColumn = p.SelectedColumn
            _SelectedRow = p.SelectedRow
        End If
    End Sub

    ''' <summary>
    ''' All arguments are positional in the order left, upper, right, bottom, selected column,
    ''' selected row, name, so New() with none gives the reset state and New(2, 0, 5, 3) leaves both
    ''' selection values and the name unset.
    ''' </summary>
    Public Sub New(Optional ByVal leftColumn As Integer = -1, Optional ByVal upperRow As Integer = -1, Optional ByVal rightColumn As Integer = -1, Optional ByVal bottomRow As Integer = -1, Optional ByVal selectedColumn As Integer = -1, Optional ByVal selectedRow As Integer = -1, Optional ByVal layoutName As String = "")
        _BottomRow = bottomRow
        _layoutName = layoutName
        _LeftColumn = leftColumn
        _UpperRow = upperRow
        _RightColumn = rightColumn
        _SelectedColumn = selectedColumn
        _SelectedRow = selectedRow
    End Sub

    ''' <summary>
    ''' Copy constructor with the same rules as Equal: a Nothing argument yields the reset state
    ''' instead of failing.
    ''' </summary>
    Public Sub New(ByVal p As Position)
        If p Is Nothing Then
            _BottomRow = -1
            _layoutName = ""
            _LeftColumn = -1
            _UpperRow = -1
            _RightColumn = -1
            _SelectedColumn = -1
            _SelectedRow = -1
        Else
            _BottomRow = p.BottomRow
            _layoutName = p.LayoutName
            _LeftColumn = p.LeftColumn
            _UpperRow = p.UpperRow
            _RightColumn = p.RightColumn
            _SelectedColumn = p.SelectedColumn
            _SelectedRow = p.SelectedRow
        End If
    End Sub

    ''' <summary>
    ''' p must not be Nothing because its properties are read without a check. Layout names compare
    ''' with the VB string "=" operator, under which Nothing and "" count as equal.
    ''' </summary>
    Public Function Compare(ByVal p As Position) As Boolean
        If _BottomRow = p.BottomRow Then
            If _layoutName = p.LayoutName Then
                If _LeftColumn = p.LeftColumn AndAlso _UpperRow = p.UpperRow AndAlso _RightColumn = p.RightColumn AndAlso _SelectedColumn = p.SelectedColumn AndAlso _SelectedRow = p.SelectedRow Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The layout name's length plus a fixed 32, with a Nothing name counting as 0; for example,
    ''' the name "Main" gives 4 + 32 = 36.
    ''' </summary>
    Public Function Size() As Integer
        Dim s As Integer = 0

        If _layoutName IsNot Nothing Then
            s += _layoutName.Length
        End If
        s += 32
        Return s
    End Function

    ''' <summary>
    ''' Produces the same state as Equal(Nothing) and as the default constructor.
    ''' </summary>
    Public Sub Reset()
        _BottomRow = -1
        _layoutName = ""
        _LeftColumn = -1
        _UpperRow = -1
        _RightColumn = -1
        _SelectedColumn = -1
        _SelectedRow = -1
    End Sub
End Class
