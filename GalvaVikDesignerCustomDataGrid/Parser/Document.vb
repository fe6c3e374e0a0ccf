Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' The root of a parsed markup tree. Its children are the top-level nodes of the markup.
    ''' </summary>
    Public Class Document
        Inherits Tag

        ''' <summary>
        ''' Elements that never have content or an end tag, so Build never leaves them open; matched
        ''' without regard to case, so "BR" counts too.
        ''' </summary>
        Private Shared ReadOnly VoidElements As New HashSet(Of String)(New String() {"area", "base", "br", "col", "embed", "hr", "img", "input", "keygen", "link", "meta", "param", "source", "track", "wbr"}, StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal html As String, ByVal parser As ASPXParser)
            ' The document's own value and EndText are both empty, so its markup is exactly that
            ' of its children; a Nothing input parses as empty text.
            MyBase.New(NodeKind.Document, "#document", "", Nothing, parser)
            Build(If(html, ""))
        End Sub

        ''' <summary>
        ''' Reads the markup into a tree. An end tag closes the nearest open element of its name and
        ''' any left open inside it; an end tag that matches none stays as a node of its own, and
        ''' anything that is not well-formed markup is text. Every character lands in exactly one
        ''' node, in order.
        ''' </summary>
        Private Sub Build(ByVal s As String)
            ' Stack of open elements, innermost last; the document stays at index 0 and is never
            ' popped, because the end-tag search below stops above it.
            Dim open As New List(Of Tag)
            open.Add(Me)
            Dim pos As Integer = 0
            ' Start of the pending text that belongs to no node yet; it lags behind pos when a "<"
            ' turned out not to start markup.
            Dim textStart As Integer = 0
            While pos < s.Length
                Dim lt As Integer = s.IndexOf("<"c, pos)
                If lt < 0 Then Exit While
                Dim node As Tag = Nothing
                Dim nodeEnd As Integer = ReadMarkup(s, lt, node)
                If nodeEnd < 0 Then
                    ' A "<" that starts nothing stays in the pending text: for "a < b", ReadName
                    ' at index 3 gives "", so the whole string ends up as one text node.
                    pos = lt + 1
                    Continue While
                End If
                Dim current As Tag = open(open.Count - 1)
                ' Pending text goes in before the new node, under the element open at that point,
                ' which keeps the characters in source order.
                If lt > textStart Then current.ChildTags.Add(New Tag(NodeKind.Text, "#text", s.Substring(textStart, lt - textStart), Nothing, Parser))
                pos = nodeEnd
                textStart = nodeEnd

                If node Is Nothing Then
                    ' An end tag: close the nearest open element of that name.
                    Dim endName As String = ReadName(s, lt + 2)
                    Dim i As Integer = open.Count - 1
                    ' For "<div><span>x</div>", i stops at the div (1). The span keeps an empty
                    ' EndText and is closed along with it, so the output still repeats the input.
                    While i > 0 AndAlso Not String.Equals(open(i).Name, endName, StringComparison.OrdinalIgnoreCase)
                        i -= 1
                    End While
                    If i > 0 Then
                        open(i).EndText = s.Substring(lt, nodeEnd - lt)
                        open.RemoveRange(i, open.Count - i)
                    Else
                        ' No open element has that name, so its text is kept as a leaf under the
                        ' current element rather than dropped.
                        current.ChildTags.Add(New Tag(NodeKind.Other, "#endtag", s.Substring(lt, nodeEnd - lt), Nothing, Parser))
                    End If
                    Continue While
                End If

                current.ChildTags.Add(node)
                ' Self-closing start tags and void elements get no children; every other element
                ' stays open until an end tag or the end of input.
                If node.Kind = NodeKind.Element AndAlso Not node.Value.EndsWith("/>") AndAlso Not VoidElements.Contains(node.Name) Then
                    If node.Name.Equals("script", StringComparison.OrdinalIgnoreCase) OrElse node.Name.Equals("style", StringComparison.OrdinalIgnoreCase) Then
                        ' Script and style content is text up to the element's end tag.
                        Dim closing As Integer = s.IndexOf("</" & node.Name, pos, StringComparison.OrdinalIgnoreCase)
                        ' With no end tag, the rest of the input is that element's text and the
                        ' element stays open with an empty EndText.
                        If closing < 0 Then closing = s.Length
                        If closing > pos Then node.ChildTags.Add(New Tag(NodeKind.Text, "#text", s.Substring(pos, closing - pos), Nothing, Parser))
                        pos = closing
                        textStart = closing
                    End If
                    open.Add(node)
                End If
            End While
            ' Text after the last markup goes under the innermost element still open, not under
            ' the document.
            If s.Length > textStart Then open(open.Count - 1).ChildTags.Add(New Tag(NodeKind.Text, "#text", s.Substring(textStart), Nothing, Parser))
        End Sub

        ''' <summary>
        ''' Reads the markup construct starting with the "&lt;" at start. Returns the index just past
        ''' it, or -1 when none starts there. node is the new node, or Nothing for an end tag.
        ''' </summary>
        Private Function ReadMarkup(ByVal s As String, ByVal start As Integer, ByRef node As Tag) As Integer
            Dim closeAt As Integer
            ' The longer openings are tested first: "<%--" before "<%", and "<!--" before "<!".
            If At(s, start, "<%--") Then
                closeAt = s.IndexOf("--%>", start + 4, StringComparison.Ordinal)
                Return OtherNode(s, start, If(closeAt < 0, -1, closeAt + 4), "#code", node)
            ElseIf At(s, start, "<%") Then
                Return OtherNode(s, start, SkipCode(s, start), "#code", node)
            ElseIf At(s, start, "<!--") Then
                ' The search starts past "<!--", so "<!-->" does not close itself.
                closeAt = s.IndexOf("-->", start + 4, StringComparison.Ordinal)
                Return OtherNode(s, start, If(closeAt < 0, -1, closeAt + 3), "#comment", node)
            ElseIf At(s, start, "<!") OrElse At(s, start, "<?") Then
                closeAt = s.IndexOf(">"c, start + 2)
                Return OtherNode(s, start, If(closeAt < 0, -1, closeAt + 1), "#declaration", node)
            ElseIf At(s, start, "</") Then
                ' "</" must be followed by a name, so "</ >" is text; the end tag then runs to the
                ' first ">", and whatever lies between is kept only in its text.
                If ReadName(s, start + 2) = "" Then Return -1
                closeAt = s.IndexOf(">"c, start + 2)
                node = Nothing
                Return If(closeAt < 0, -1, closeAt + 1)
            End If

            Dim name As String = ReadName(s, start + 1)
            ' "<1" and "< " are not tags; ReadName allows ":", so "gen:Tab" is read as one name.
            If name = "" OrElse Not Char.IsLetter(name(0)) Then Return -1
            Dim attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim pos As Integer = start + 1 + name.Length
            While pos < s.Length
                Dim c As Char = s(pos)
                ' A "/" anywhere between attributes is skipped, which lets "<br/>" and "<a /
                ' href=x>" reach their ">".
                If Char.IsWhiteSpace(c) OrElse c = "/"c Then
                    pos += 1
                ElseIf c = ">"c Then
                    ' The element's value is the whole start tag, attributes included, up to and
                    ' including its ">".
                    node = New Tag(NodeKind.Element, name, s.Substring(start, pos + 1 - start), attributes, Parser)
                    Return pos + 1
                ElseIf At(s, pos, "<%") Then
                    ' Server code written straight into a tag, as in "<div <%= x %>>", is skipped
                    ' whole; an unclosed block makes the tag text.
                    pos = SkipCode(s, pos)
                    If pos < 0 Then Return -1
                Else
                    Dim attrStart As Integer = pos
                    ' A leading "=" gives an empty name, but the value branch still moves pos on,
                    ' so the loop always makes progress.
                    While pos < s.Length AndAlso Not Char.IsWhiteSpace(s(pos)) AndAlso "=>/".IndexOf(s(pos)) < 0
                        pos += 1
                    End While
                    Dim attrName As String = s.Substring(attrStart, pos - attrStart)
                    Dim attrValue As String = ""
                    Dim afterName As Integer = pos
                    While pos < s.Length AndAlso Char.IsWhiteSpace(s(pos))
                        pos += 1
                    End While
                    If pos < s.Length AndAlso s(pos) = "="c Then
                        pos += 1
                        While pos < s.Length AndAlso Char.IsWhiteSpace(s(pos))
                            pos += 1
                        End While
                        ' "=" at the end of input leaves the tag unfinished, so it becomes text.
                        If pos >= s.Length Then Return -1
                        Dim valueStart As Integer = pos
                        If s(pos) = """"c OrElse s(pos) = "'"c Then
                            ' A quoted value ends at its quote; server code inside it may hold either quote.
                            Dim quote As Char = s(pos)
                            pos += 1
                            While pos < s.Length AndAlso s(pos) <> quote
                                If At(s, pos, "<%") Then
                                    pos = SkipCode(s, pos)
                                    If pos < 0 Then Return -1
                                Else
                                    pos += 1
                                End If
                            End While
                            If pos >= s.Length Then Return -1
                            ' The stored value leaves out the quotes: for title="a b" it is "a b".
                            attrValue = s.Substring(valueStart + 1, pos - valueStart - 1)
                            pos += 1
                        Else
                            ' An unquoted value runs to whitespace or ">", so any "/" stays in it:
                            ' href=a/b gives "a/b".
                            While pos < s.Length AndAlso Not Char.IsWhiteSpace(s(pos)) AndAlso s(pos) <> ">"c
                                pos += 1
                            End While
                            attrValue = s.Substring(valueStart, pos - valueStart)
                        End If
                    Else
                        ' There is no "=", so the attribute has the value "" ("<input disabled>"),
                        ' and the whitespace that was skipped is read again by the outer loop.
                        pos = afterName
                    End If
                    ' When a name repeats, with case ignored, the first value is kept.
                    If Not attributes.ContainsKey(attrName) Then attributes.Add(attrName, attrValue)
                End If
            End While
            ' The input ended before ">", so Build keeps the "<" as text.
            Return -1
        End Function

        Private Function OtherNode(ByVal s As String, ByVal start As Integer, ByVal nodeEnd As Integer, ByVal name As String, ByRef node As Tag) As Integer
            ' -1 means the construct was never closed, and the caller then treats its "<" as text.
            If nodeEnd < 0 Then Return -1
            node = New Tag(NodeKind.Other, name, s.Substring(start, nodeEnd - start), Nothing, Parser)
            Return nodeEnd
        End Function

        Private Shared Function SkipCode(ByVal s As String, ByVal pos As Integer) As Integer
            ' The search starts after "<%", so "<%>" is not closed by its own "%".
            Dim closeAt As Integer = s.IndexOf("%>", pos + 2, StringComparison.Ordinal)
            Return If(closeAt < 0, -1, closeAt + 2)
        End Function

        Private Shared Function At(ByVal s As String, ByVal pos As Integer, ByVal text As String) As Boolean
            ' Case-sensitive ordinal comparison, true when text occurs at pos.
            Return String.CompareOrdinal(s, pos, text, 0, text.Length) = 0
        End Function

        ''' <summary>A tag name: letters, digits and ":-_." from pos on.</summary>
        Private Shared Function ReadName(ByVal s As String, ByVal pos As Integer) As String
            Dim nameEnd As Integer = pos
            ' Returns "" when pos is at the end or not on a name character; for "</gen:Tab >" read
            ' from index 2 it gives "gen:Tab".
            While nameEnd < s.Length AndAlso (Char.IsLetterOrDigit(s(nameEnd)) OrElse ":-_.".IndexOf(s(nameEnd)) >= 0)
                nameEnd += 1
            End While
            Return s.Substring(pos, nameEnd - pos)
        End Function

    End Class

End Namespace
