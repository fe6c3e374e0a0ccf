Imports GalvaVik.Parser
Imports Xunit

Public Class ParserTests

    ''' <summary>
    ''' A tag without an identifier gives an empty string, which is why some expected lists end in a
    ''' comma.
    ''' </summary>
    Private Shared Function Ids(ByVal tags As ArrayList) As String
        Return String.Join(",", tags.Cast(Of Tag)().Select(Function(t) t.Identifier))
    End Function

    <Fact>
    Public Sub ToStringGivesBackMixedMarkupExactly()
        ' The markup mixes a directive, a comment, a doctype, an unquoted attribute, a stray "<",
        ' a void br, an unmatched </span>, a server expression inside a quoted attribute, a
        ' doubled apostrophe, script text holding "<" and "</div>", code inside a tag, an entity
        ' and an unclosed <td. ToString must give all of it back character for character.
        Dim markup As String = "<%@ Page Language=""VB"" %><!-- note --><!DOCTYPE html>" & vbCrLf &
            "<P class=x>a < b<br><GEN:FieldValue Name=""F1""/></span>" &
            "<asp:Label ID=""L1"" runat=""server"" Text=""<%# Eval(""Name"") %>"" Title='it''s'></asp:Label>" &
            "<script>if (a<b) x = '</div>';</script><div <%= attrs %>>&nbsp;<td" & vbCrLf
        Dim parser As New ASPXParser()
        parser.Parse(markup)
        Assert.Equal(markup, parser.ToString())
        ' Only the GEN and asp tags count; the ordinary HTML elements are left out.
        Assert.Equal("F1,L1", Ids(parser.GenAndAspInAllDomLevel))
        ' The attribute is found with the lower-case name "text", and its value keeps the inner
        ' quotes.
        Assert.Equal("<%# Eval(""Name"") %>", parser.GetTagById("L1").GetAttribute("text"))
    End Sub

    <Fact>
    Public Sub FindsGenAndAspTagsByLevelIdentifierAndParent()
        Dim parser As New ASPXParser()
        parser.Parse("<div><GEN:FieldValue Name=""A""/></div> <gen:TabContainer Name=""T""><gen:TabPanel Name=""P"">" &
                     "<b><asp:Button ID=""B1"" Name=""n"" runat=""server""/></b></gen:TabPanel></gen:TabContainer><gen:Spacer/>")
        ' A counts even though it sits inside a div, while P and B1 under T are left out. The
        ' last, empty entry is the Spacer, which has no Name.
        Assert.Equal("A,T,", Ids(parser.GenAndAspInCurrentDomLevel))
        Assert.Equal("A,T,P,B1,", Ids(parser.GenAndAspInAllDomLevel))
        Dim tabs As Tag = parser.GetTagById("T")
        Assert.Equal("TabContainer", tabs.LocalName)
        ' T's descendants are found through the plain b element as well.
        Assert.Equal("P,B1", Ids(parser.GetAllGenOrASPXTags(tabs)))
        Assert.Equal("P,B1", Ids(parser.GetAllGenOrAspxTagsFromParent("P")))
        ' An unknown parent identifier gives an empty list.
        Assert.Empty(parser.GetAllGenOrAspxTagsFromParent("none"))
        Dim button As Tag = parser.GetTagById("B1")
        ' Name keeps the prefix, unlike LocalName. B1's parent is the b element, and P is the
        ' parent of that.
        Assert.Equal("asp:Button", button.Name)
        Assert.Equal("P", button.Parent.Parent.Identifier)
        ' Entry 4 is the nameless Spacer.
        Assert.False(CType(parser.GenAndAspInAllDomLevel(4), Tag).HasIdentifier)
        ' The full value includes the child markup exactly as it was written.
        Assert.Equal("<gen:TabPanel Name=""P""><b><asp:Button ID=""B1"" Name=""n"" runat=""server""/></b></gen:TabPanel>",
                     parser.GetTagById("P").GetFullTagValueWithChild())
    End Sub

    <Fact>
    Public Sub RemoveAndInsertBeforeShowInToString()
        Dim parser As New ASPXParser()
        parser.Parse("<gen:A Name=""A""/> " & vbCrLf & "<div><gen:B Name=""B""><i>x</i></gen:B></div>")
        ' The whitespace after A is its next sibling; removing both leaves the rest untouched.
        Dim a As Tag = parser.GetTagById("A")
        ' The whitespace after A is a text node of its own.
        Assert.Equal(" " & vbCrLf, a.GetNextSibling().Value)
        ' True removes a node along with its children.
        parser.Remove(a.GetNextSibling(), True)
        parser.Remove(a, True)
        Assert.Equal("<div><gen:B Name=""B""><i>x</i></gen:B></div>", parser.ToString())
        ' Without its children, B's content takes its place.
        parser.Remove(parser.GetTagById("B"), False)
        Assert.Equal("<div><i>x</i></div>", parser.ToString())

        ' Nodes of another parse go in before a sibling, in order, as GridCell.InsertTagBefore does.
        parser.Parse("<asp:X ID=""X""/>!<gen:Y Name=""Y""/>")
        ' The children are copied into a list before the next Parse replaces the tree.
        Dim nodes As ArrayList = parser.GetRoot().ChildTags.ToArrayList()
        parser.Parse("<p><gen:A Name=""A""/><gen:C Name=""C""/></p>")
        Dim c As Tag = parser.GetTagById("C")
        For Each t As Tag In nodes
            ' Each node goes in before C, so X, "!" and Y keep their order and all stay ahead of
            ' C.
            c.Parent.ChildTags.InsertBefore(c, t)
        Next
        Assert.Equal("<p><gen:A Name=""A""/><asp:X ID=""X""/>!<gen:Y Name=""Y""/><gen:C Name=""C""/></p>", parser.ToString())
        ' A node moved in from another parse now reports this parser as its Parser.
        Assert.Same(parser, parser.GetTagById("Y").Parser)
        Assert.Equal("!", parser.GetTagById("Y").GetPrevSibling().Value)
    End Sub

End Class
