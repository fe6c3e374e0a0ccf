Imports System.Web.UI

Namespace Global.GalvaVik.CSharpUtilities

    Public Class CssStyleTools

        ''' <summary>
        ''' An empty CSS style collection: set its Value to a style attribute's text to read and
        ''' change the properties one by one. CssStyleCollection has no public constructor, so it
        ''' is taken from a fresh AttributeCollection.
        ''' </summary>
        Public Shared Function Create() As CssStyleCollection
            Return New AttributeCollection(New StateBag()).CssStyle
        End Function

    End Class

End Namespace
