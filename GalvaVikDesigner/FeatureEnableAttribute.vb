''' <summary>
''' Marks a property as belonging to a feature that an edition may switch off (see
''' SharedUtils.IsFeatureEnable and HashData2).
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public NotInheritable Class FeatureEnableAttribute
    Inherits Attribute

    Private ReadOnly _featureName As String

    Public Sub New(ByVal featureName As String)
        _featureName = featureName
    End Sub

    Public ReadOnly Property FeatureName() As String
        Get
            Return _featureName
        End Get
    End Property
End Class
