''' <summary>
''' One level of application options: named PropertySpecs in the order added. A spec whose Value
''' is itself a PropertyTable is a group.
''' </summary>
Public Class PropertyTable

    Private ReadOnly _properties As New List(Of PropertySpec)

    ''' <summary>
    ''' The spec with this exact name, or Nothing when absent.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As PropertySpec
        Get
            For Each ps As PropertySpec In _properties
                If ps.Name = name Then Return ps
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Properties() As IEnumerable(Of PropertySpec)
        Get
            Return _properties
        End Get
    End Property

    Public Sub Add(ByVal spec As PropertySpec)
        _properties.Add(spec)
    End Sub

    Public Sub Remove(ByVal spec As PropertySpec)
        _properties.Remove(spec)
    End Sub
End Class

''' <summary>
''' One option (or group) of a PropertyTable. A spec of a string type keeps its value as text, so
''' a value set from another type (a Version, a number) reads back as a String.
''' </summary>
Public Class PropertySpec

    Private ReadOnly _name As String
    Private ReadOnly _typeName As String
    Private _value As Object
    Private _valueDescriptor As ValueDescriptor
    Private _browsable As Boolean = True
    Private _propertyOrder As Integer
    Private _valueChanged As Boolean

    Public Sub New(ByVal name As String, ByVal typeName As String)
        _name = name
        _typeName = typeName
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            Return _typeName
        End Get
    End Property

    Public Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            If Not IsNothing(value) AndAlso (_typeName = "" OrElse String.Equals(_typeName, "System.String", StringComparison.OrdinalIgnoreCase)) Then
                value = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
            End If
            _value = value
        End Set
    End Property

    ''' <summary>
    ''' The allowed values (a ValueList or a ValueRange), Nothing when free.
    ''' </summary>
    Public Property ValueDescriptor() As ValueDescriptor
        Get
            Return _valueDescriptor
        End Get
        Set(ByVal value As ValueDescriptor)
            _valueDescriptor = value
        End Set
    End Property

    Public Property Browsable() As Boolean
        Get
            Return _browsable
        End Get
        Set(ByVal value As Boolean)
            _browsable = value
        End Set
    End Property

    Public Property PropertyOrder() As Integer
        Get
            Return _propertyOrder
        End Get
        Set(ByVal value As Integer)
            _propertyOrder = value
        End Set
    End Property

    Public Property ValueChanged() As Boolean
        Get
            Return _valueChanged
        End Get
        Set(ByVal value As Boolean)
            _valueChanged = value
        End Set
    End Property
End Class

''' <summary>
''' Event data for PropertySpecEventHandler.
''' </summary>
Public Class PropertySpecEventArgs
    Inherits EventArgs
End Class
