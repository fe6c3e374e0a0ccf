Imports System.Xml.Serialization

''' <summary>
''' One HTML attribute of a table, row or cell (for example class="ttc"). The Shared helpers work
''' on attribute arrays, treat a Nothing array as empty and compare names case-insensitively.
''' </summary>
Public Class AttributeType
    <XmlAttribute()> Public Name As String
    <XmlAttribute()> Public AttributeValue As String

    ''' <summary>Deep copy; Nothing gives Nothing.</summary>
    Public Shared Function Clone(ByVal attributes() As AttributeType) As AttributeType()
        If attributes Is Nothing Then
            Return Nothing
        End If
        Dim result(attributes.Length - 1) As AttributeType
        For i As Integer = 0 To attributes.Length - 1
            If Not attributes(i) Is Nothing Then
                result(i) = New AttributeType()
                result(i).Name = attributes(i).Name
                result(i).AttributeValue = attributes(i).AttributeValue
            End If
        Next
        Return result
    End Function

    Private Shared Function IndexOf(ByVal attributes() As AttributeType, ByVal name As String) As Integer
        If Not attributes Is Nothing Then
            For i As Integer = 0 To attributes.Length - 1
                If Not attributes(i) Is Nothing AndAlso String.Equals(attributes(i).Name, name, StringComparison.OrdinalIgnoreCase) Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    Public Shared Function HasAttribute(ByVal attributes() As AttributeType, ByVal name As String) As Boolean
        Return IndexOf(attributes, name) >= 0
    End Function

    ''' <summary>The value of the first attribute of that name, or "" when there is none.</summary>
    Public Shared Function GetAttributeValue(ByVal attributes() As AttributeType, ByVal name As String) As String
        Dim i As Integer = IndexOf(attributes, name)
        If i < 0 OrElse attributes(i).AttributeValue Is Nothing Then
            Return ""
        End If
        Return attributes(i).AttributeValue
    End Function

    ''' <summary>The value as an Integer, or defaultValue when it is absent or not a whole number.</summary>
    Public Shared Function GetAttributeIntValue(ByVal attributes() As AttributeType, ByVal name As String, ByVal defaultValue As Integer) As Integer
        Dim result As Integer
        If Integer.TryParse(GetAttributeValue(attributes, name).Trim(), result) Then
            Return result
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Sets the value of the attribute in place when it exists, else appends a new one (a Nothing
    ''' array becomes a one-element array). The array is also returned.
    ''' </summary>
    Public Shared Function AddOrUpdateAttribute(ByRef attributes() As AttributeType, ByVal name As String, ByVal value As String) As AttributeType()
        Dim i As Integer = IndexOf(attributes, name)
        If i >= 0 Then
            attributes(i).AttributeValue = value
        Else
            Dim element As New AttributeType()
            element.Name = name
            element.AttributeValue = value
            If attributes Is Nothing Then
                attributes = New AttributeType() {element}
            Else
                ReDim Preserve attributes(attributes.Length)
                attributes(attributes.Length - 1) = element
            End If
        End If
        Return attributes
    End Function

    ''' <summary>Drops every attribute of that name into a new array, which is also returned. Nothing stays Nothing.</summary>
    Public Shared Function RemoveAttribute(ByRef attributes() As AttributeType, ByVal name As String) As AttributeType()
        If Not attributes Is Nothing Then
            Dim kept As New List(Of AttributeType)
            For Each element As AttributeType In attributes
                If element Is Nothing OrElse Not String.Equals(element.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    kept.Add(element)
                End If
            Next
            attributes = kept.ToArray()
        End If
        Return attributes
    End Function
End Class
