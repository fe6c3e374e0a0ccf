' Stand-in for Actipro SyntaxEditor's HtmlDynamicSyntaxLanguage (not served by any registry): holds the language definition XML the designer file assigns.
Namespace Global.ActiproSoftware.SyntaxEditor

    ''' <summary>An HTML language for the editor, defined by an XML language definition.</summary>
    Public Class HtmlDynamicSyntaxLanguage

        Private _definitionXml As String = ""

        Public Property DefinitionXml() As String
            Get
                Return _definitionXml
            End Get
            Set(ByVal value As String)
                _definitionXml = value
            End Set
        End Property

    End Class

End Namespace
