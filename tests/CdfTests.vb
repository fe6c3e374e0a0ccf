Imports System.Collections
Imports System.IO
Imports System.Text
Imports GalvaVik.Designer.Cdf
Imports Xunit

''' <summary>
''' Component definitions. Files are written to a temp folder.
''' </summary>
Public Class CdfTests
    Implements IDisposable

    ''' <summary>
    ''' Namespace written into the hand-built documents of the schema test, so each one differs from
    ''' a valid definition in its content rather than in its namespace.
    ''' </summary>
    Private Const Ns As String = "http://www.galvavik.com/designer"
    ''' <summary>
    ''' A GUID in "N" format is 32 hex digits with no hyphens. xUnit builds a new class instance for
    ''' every test, so each test gets its own empty folder.
    ''' </summary>
    Private ReadOnly _tmp As String = Path.Combine(Path.GetTempPath(), "gvcdf-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The folder must exist before PrintToFile and File.WriteAllText use it. Dispose deletes
        ' it recursively, along with the App/Orders tree and the layout files the tests write into
        ' it.
        Directory.CreateDirectory(_tmp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_tmp, True)
    End Sub

    ''' <summary>
    ''' The ParamArray holds name/value pairs laid out flat, so its length must be even; an odd
    ''' count indexes past the end at attrs(i + 1). For example, Group("fvName", "FieldValue",
    ''' "InsideControl", "OrdersTable", "Field", "Name") sets InsideControl=OrdersTable and
    ''' Field=Name.
    ''' </summary>
    Private Shared Function Group(ByVal name As String, ByVal type As String, ParamArray attrs() As String) As ComponentAttributeGroup
        Dim g As New ComponentAttributeGroup(name, type)
        For i As Integer = 0 To attrs.Length - 1 Step 2
            g.CreateOrUpdateAttribute(attrs(i), attrs(i + 1))
        Next
        Return g
    End Function

    Private Shared Function Names(ByVal groups As ComponentAttributeGroup()) As String
        ' Keeps the order the queried method returned, so an assertion on this string also checks
        ' order. GetPanels, for example, must give "OrderRecord,OrdersTable", which is not the
        ' order the panels were added.
        Return String.Join(",", Array.ConvertAll(groups, Function(g) g.Name))
    End Function

    ' A page holding one table panel that carries every piece a group can hold.
    Private Shared Function SamplePage() As ComponentDefinition
        Dim cd As New ComponentDefinition()
        cd.CreateOrUpdateSelfAttribute("Name", "OrdersPage")
        ' Written in lower case on purpose: after the round trip the test expects "Page", so the
        ' type name comes back in its canonical casing.
        cd.CreateOrUpdateSelfAttribute("Type", "page")
        cd.CreateOrUpdateSelfAttribute("Layout", "Orders/Orders.html")
        ' Holds a "<" and a line feed, so the round trip shows that markup characters and newlines
        ' in attribute text survive saving and loading.
        cd.CreateOrUpdateSelfAttribute("GenClassCustomCode", "If a < b Then" & vbLf & "  x = 1")
        cd.CreateOrUpdateSelfAttribute("ReadOnly", "True")
        ' A page-level event binding from btnGo to OrdersTable; after reload its Consumer must
        ' still read OrdersTable.
        cd.setEventBindingsInSelf(New ArrayList From {New ComponentDefinitionTypes.ProducerConsumerPair("btnGo", "OrdersTable")})

        ' PageSize is given an empty value so the reload can show that an empty attribute comes
        ' back as "" and is not dropped.
        Dim table As ComponentAttributeGroup = Group("OrdersTable", "Table", "Table", "Orders", "PageSize", "")
        ' CssClass is stored with an explicit passthrough type. Title is stored without one, so
        ' after reload its Type reads "" while its value keeps the angle brackets.
        table.AddOrModifyProperty("CssClass", "grid", Cdf.Generated.PassThroughValueType.InlineHtmlEncoded)
        table.AddOrModifyProperty("Title", "<Orders>")
        table.AddOrModifyRecordInfoProperty("Key", "OrderID")
        ' The attribute-group test reads the arguments back in this order: GetQueryFK gives the
        ' first, GetQueryLeftPrefix the second, GetQueryLeftSuffix the third and
        ' GetQueryControlName the fourth.
        table.AddQuery("FK_Orders_Customers", "Orders", "CustomerID", "CustRecord", "txtCustomerID")
        Dim qd As New ComponentDefinitionTypes.QueryDefinition()
        qd.Description = "open orders"
        qd.AddTableAlias("o", "Orders")
        ' The alias "o" must be added (previous line) before a where clause refers to it. The
        ' query test shows that an unknown alias makes AddWhereClause throw ArgumentException.
        qd.AddWhereClause(1, New Hashtable From {{"TableAlias", "o"}, {"Field", "Status"}, {"Operator", "!="}})
        table.QueryDefinition = qd
        table.eventBindings.Add(New ComponentDefinitionTypes.ProducerConsumerPair("OrdersTable", "OrderRecord"))
        ' Bindings are keyed by TypeNameHashkey(name, type). The empty second Hashtable means no
        ' variable has a file attached.
        Dim bindings As New Hashtable From {{New TypeNameHashkey("Region", "String"), "North"}}
        table.SubstitutionVariables = table.CreateSubstitutionVariables(bindings, New Hashtable)
        cd.AddCompositor("OrdersTable", table)

        cd.AddCompositor("fvStatus", Group("fvStatus", "FieldValue", "InsideControl", "OrdersTable", "Field", "Status"))
        ' The list mixes a plain string and a NameValuePair; the reload checks that each entry
        ' keeps its own kind.
        cd.CreateOrUpdateFVEnumerations("fvStatus", New ArrayList From {"Open", New ComponentDefinitionTypes.NameValuePair("Closed", "C")})
        ' The page text is passed True and the saved file must hold it in a CDATA section. The
        ' layout text is passed False.
        cd.SetPageDefinition("<p>page & more</p>", True)
        cd.SetLayoutDefinition("<table/>", False)
        cd.SetVersion(New Version(2, 5, 1))
        Return cd
    End Function

    <Fact>
    Public Sub DefinitionFile_SavesLoadsAndKeepsEveryPiece()
        Dim cd As ComponentDefinition = SamplePage()
        ' The XML string is captured before saving, so comparing it with the reloaded definition's
        ' XML checks that every piece SamplePage set survives the file round trip unchanged.
        Dim xml As String = cd.ToStrXml()
        ' The App\Orders folders do not exist yet, so PrintToFile must create them. The path is
        ' also what Layout "Orders/Orders.html" resolves to under _tmp\App, which the SessionState
        ' block at the end relies on.
        Dim path As String = IO.Path.Combine(_tmp, "App", "Orders", "Orders.xml")
        cd.PrintToFile(path)

        Dim text As String = File.ReadAllText(path)
        Assert.Contains("<![CDATA[<p>page & more</p>]]>", text)
        Assert.Contains("encoding=""UTF-8""", text)
        ' IsFileOK accepts a saved definition and rejects both a file with a different root
        ' element and a file that does not exist.
        Assert.True(ComponentDefinition.IsFileOK(New FileInfo(path)))
        File.WriteAllText(IO.Path.Combine(_tmp, "other.xml"), "<Layout/>")
        Assert.False(ComponentDefinition.IsFileOK(New FileInfo(IO.Path.Combine(_tmp, "other.xml"))))
        Assert.False(ComponentDefinition.IsFileOK(New FileInfo(IO.Path.Combine(_tmp, "none.xml"))))

        ' The path constructor loads the file, and the definition then remembers that path for
        ' GetCdfPath.
        Dim loaded As New ComponentDefinition(path)
        Assert.Equal(xml, loaded.ToStrXml())
        Assert.Equal("<p>page & more</p>", loaded.GetPageDefinition())
        Assert.Equal("<table/>", loaded.GetLayoutDefinition())
        Assert.Equal("2.5.1", loaded.GetVersionInString())
        Assert.Equal(New Version(2, 5, 1), loaded.GetVersion())
        ' "page" was saved, and the loaded type reads "Page".
        Assert.Equal("Page", loaded.GetSelfAttribute("Type"))
        Assert.Equal("If a < b Then" & vbLf & "  x = 1", loaded.GetSelfAttribute("GenClassCustomCode"))
        Assert.Equal("OrdersTable", CType(loaded.GetEventBindingsForSelf()(0), ComponentDefinitionTypes.ProducerConsumerPair).Consumer)

        Dim table As ComponentAttributeGroup = loaded.GetCompositor("OrdersTable")
        Assert.Equal("", table.GetAttribute("PageSize"))
        Assert.Equal("InlineHtmlEncoded", table.GetProperty("CssClass").Type)
        Assert.Equal("", table.GetProperty("Title").Type)
        Assert.Equal("<Orders>", table.GetPropertyString("Title"))
        Assert.Equal("OrderID", table.GetRecordInfoAttribute("Key"))
        Assert.Equal("FK_Orders_Customers", table.GetQueryFK())
        Assert.Equal("CustRecord", table.GetQueryControlName())
        Assert.Equal("open orders", table.QueryDefinition.Description)
        Assert.Equal("!=", table.QueryDefinition.GetWhereClause(1)("Operator"))
        Assert.True(table.QueryDefinition.TableAliasExists("o"))
        Assert.Equal("OrderRecord", CType(table.eventBindings(0), ComponentDefinitionTypes.ProducerConsumerPair).Consumer)
        Assert.Equal("North", table.SubstitutionVariables(0).Value)
        Dim items As ArrayList = loaded.GetFVEnumerations("fvStatus")
        Assert.Equal("Open", items(0))
        Assert.Equal("C", CType(items(1), ComponentDefinitionTypes.NameValuePair).Value)

        ' Layout file beside the definition: .html wins over .htm; none gives Nothing.
        Assert.Equal(path, loaded.GetCdfPath())
        ' No layout file sits beside Orders.xml yet, so there is no layout path.
        Assert.Null(loaded.GetLayoutPath())
        File.WriteAllText(IO.Path.ChangeExtension(path, ".htm"), "")
        Assert.Equal(IO.Path.ChangeExtension(path, ".htm"), loaded.GetLayoutPath())
        ' Once both Orders.htm and Orders.html exist, the .html file is chosen.
        File.WriteAllText(IO.Path.ChangeExtension(path, ".html"), "")
        Assert.Equal(IO.Path.ChangeExtension(path, ".html"), loaded.GetLayoutPath())
        ' Path.ChangeExtension with Nothing strips the extension, which gives the full path ending
        ' in \Orders\Orders.
        Assert.Equal(IO.Path.ChangeExtension(path, Nothing), loaded.GetLayoutPathWithoutExt())

        ' Without a stored path the definition's path comes from its Layout under the application folder.
        Dim oldApp As Object = SessionState.Item("AppDirectory")
        ' SessionState is process-wide, so the Finally block puts the previous AppDirectory back
        ' even when an assertion fails, and later tests keep seeing their own value.
        Try
            SessionState.Item("AppDirectory") = IO.Path.Combine(_tmp, "App")
            ' cd was never loaded from a file, so its path is built from its Layout. _tmp\App plus
            ' Orders/Orders.html with the extension switched to .xml gives the same path the file
            ' was saved to.
            Assert.Equal(path, cd.GetCdfPath())
            ' The .html file written above beside the derived path is found.
            Assert.Equal(IO.Path.ChangeExtension(path, ".html"), cd.GetLayoutPath())
        Finally
            SessionState.Item("AppDirectory") = oldApp
        End Try
    End Sub

    <Fact>
    Public Sub FromXml_ValidatesAgainstSchema_AndCloneIsIndependent()
        Dim cd As ComponentDefinition = SamplePage()
        Dim xml As String = cd.ToStrXml()

        Dim fromBytes As New ComponentDefinition()
        ' FromXml returns "" on success. Here it reads UTF-16 bytes, while the refused cases below
        ' are UTF-8, and the result must match the source XML exactly.
        Assert.Equal("", fromBytes.FromXml(Encoding.Unicode.GetBytes(xml)))
        Assert.Equal(xml, fromBytes.ToStrXml())

        ' Unknown content that XmlSerializer would skip, a foreign root and a definition without Self are refused.
        For Each bad As String In New String() {
                "<ComponentDefinition xmlns=""" & Ns & """><Self><Name>x</Name><Colour>red</Colour></Self></ComponentDefinition>",
                "<LayoutDefinition xmlns=""" & Ns & """/>",
                "<ComponentDefinition xmlns=""" & Ns & """><Version>1.0</Version></ComponentDefinition>"}
            ' Each document must raise InvalidOperationException: one with an extra element inside
            ' Self, one with a different root, and one with no Self at all.
            Assert.Throws(Of InvalidOperationException)(Sub() fromBytes.FromXml(Encoding.UTF8.GetBytes(bad)))
        Next
        ' The failed loads leave the definition as the earlier successful load filled it.
        Assert.Equal(xml, fromBytes.ToStrXml())

        ' The clone must be deep. Changing a compositor attribute or the record info on the copy
        ' leaves the original's values untouched.
        Dim copy As ComponentDefinition = cd.Clone()
        Assert.Equal(xml, copy.ToStrXml())
        copy.UpdateCompositorAttribute("OrdersTable", "Table", "Archive")
        copy.GetCompositor("OrdersTable").AddOrModifyRecordInfoProperty("Key", "ArchiveID")
        Assert.Equal("Orders", cd.GetCompositorAttribute("OrdersTable", "Table"))
        Assert.Equal("OrderID", cd.GetCompositor("OrdersTable").GetRecordInfoAttribute("Key"))

        Dim blank As New ComponentDefinition()
        blank.SetPageDefinition("<b>x</b>", False)
        Assert.Equal("<b>x</b>", blank.GetPageDefinition())
        Assert.Null(blank.GetLayoutDefinition())
        ' XML with no compositors is refused with ArgumentException. The sample page gives 2
        ' entries, one for each AddCompositor call in SamplePage: OrdersTable and fvStatus.
        Assert.Throws(Of ArgumentException)(Sub() blank.GetSubComponentAttributeGroups(blank.ToStrXml()))
        Dim sub1 As IDictionary = New ComponentDefinition().GetSubComponentAttributeGroups(xml)
        Assert.Equal(2, sub1.Count)
        Assert.Equal("<p>page & more</p>", New ComponentDefinition().GetCompDefFromXMLStr(xml).GetPageDefinition())
    End Sub

    ' A table and a record panel with field values, labels, buttons and filters.
    Private Shared Function PanelPage() As ComponentDefinition
        Dim cd As New ComponentDefinition()
        ' The dictionary key matches each group's own name. AddCompositor refuses a key that
        ' already exists.
        cd.AddCompositor("OrdersTable", Group("OrdersTable", "Table"))
        cd.AddCompositor("OrderRecord", Group("OrderRecord", "Record"))
        cd.AddCompositor("fvName", Group("fvName", "FieldValue", "InsideControl", "OrdersTable", "Field", "Name"))
        cd.AddCompositor("fvTotal", Group("fvTotal", "FieldValue", "InsideControl", "OrderRecord", "Field", "Total"))
        ' The FieldSort type is what GetFieldLabels and GetFieldLabel return for the Name field of
        ' OrdersTable.
        cd.AddCompositor("lblName", Group("lblName", "FieldSort", "InsideControl", "OrdersTable", "Field", "Name"))
        cd.AddCompositor("btnAdd", Group("btnAdd", "ImageButton", "InsideControl", "OrdersTable"))
        ' With InsideItemTemplate True, btnEdit counts as a row button, not a panel button.
        cd.AddCompositor("btnEdit", Group("btnEdit", "ImageButton", "InsideControl", "OrdersTable", "InsideItemTemplate", "True"))
        cd.AddCompositor("btnQuick", Group("btnQuick", "ImageButton", "InsideControl", "OrdersTable"))
        ' ControlToUpdate points btnQuick at fvName, whose Field is Name. That makes it the
        ' quick-add button for Name, and it is then absent from GetPanelButtons, which returns
        ' only btnAdd.
        cd.CreateOrUpdateCompositorPassthroughAttribute("btnQuick", "ControlToUpdate", "fvName")
        cd.AddCompositor("sfOrders", Group("sfOrders", "SearchFilter", "InsideControl", "OrdersTable"))
        cd.AddCompositor("ffName", Group("ffName", "FieldFilter", "InsideControl", "OrdersTable", "FieldDisplayStyle", "TextBox"))
        ' The table, the field and the operator are passthrough values, and GetFilter matches all
        ' three, so the same filter looked up with operator "<" gives Nothing.
        cd.CreateOrUpdateCompositorPassthroughAttribute("ffName", "InternalUse:Table", "Orders")
        cd.CreateOrUpdateCompositorPassthroughAttribute("ffName", "Field", "Name")
        cd.CreateOrUpdateCompositorPassthroughAttribute("ffName", "FilterOperator", "=", Cdf.Generated.PassThroughValueType.InlineUnencoded)
        Return cd
    End Function

    <Fact>
    Public Sub Compositors_EditSelectAndPanelQueries()
        Dim cd As ComponentDefinition = PanelPage()

        Assert.Equal("OrderRecord,OrdersTable", Names(cd.GetPanels()))
        Assert.Equal("fvName", Names(cd.GetFieldValues("OrdersTable")))
        ' An empty panel name gives an empty array, not Nothing.
        Assert.Empty(cd.GetFieldValues(""))
        Assert.Equal("fvTotal", cd.GetFieldValue("OrderRecord", "Total").Name)
        ' fvTotal lives in OrderRecord, so looking it up in OrdersTable gives Nothing.
        Assert.Null(cd.GetFieldValue("OrdersTable", "Total"))
        Assert.Equal("lblName", Names(cd.GetFieldLabels("OrdersTable")))
        Assert.Equal("lblName", cd.GetFieldLabel("OrdersTable", "Name").Name)
        Assert.Equal("btnAdd", Names(cd.GetPanelButtons("OrdersTable")))
        Assert.Equal("btnEdit", Names(cd.GetRowButtons("OrdersTable")))
        Assert.Equal("btnQuick", cd.GetQuickAddButton("OrdersTable", "Name").Name)
        Assert.Equal("sfOrders", Names(cd.GetSearchFilters("OrdersTable")))
        Assert.Equal("ffName", cd.GetFilter("OrdersTable", "Name", "=").Name)
        Assert.Null(cd.GetFilter("OrdersTable", "Name", "<"))
        Assert.Equal("ffName", Names(cd.GetFilters("OrdersTable")))
        ' OrdersTable holds seven groups: fvName, lblName, btnAdd, btnEdit, btnQuick, sfOrders and
        ' ffName. fvTotal belongs to OrderRecord.
        Assert.Equal(7, cd.GetInsideControls("OrdersTable").Length)
        Assert.Equal("OrderRecord", cd.GetFirstRecordPanel().Name)
        Assert.Equal("OrdersTable", cd.GetFirstTablePanel().Name)
        Assert.True(cd.HasTableControl() AndAlso cd.HasRecordControl())
        Assert.False(New ComponentDefinition().HasTableControl() OrElse New ComponentDefinition().HasRecordControl())

        ' Select by attribute and by passthrough value; Nothing selects all.
        Dim byType As IList = cd.SelectCompositors(New ArrayList From {New ComponentDefinitionTypes.NameValuePair("Type", "ImageButton")})
        ' Three groups have type ImageButton: btnAdd, btnEdit and btnQuick.
        Assert.Equal(3, byType.Count)
        ' Every pair must match, and a name that is not an attribute is compared against
        ' passthrough values, so only btnQuick passes both pairs.
        Dim byProperty As IList = cd.SelectCompositors(New ArrayList From {
            New ComponentDefinitionTypes.NameValuePair("Type", "ImageButton"), New ComponentDefinitionTypes.NameValuePair("ControlToUpdate", "fvName")})
        Assert.Equal("btnQuick", CType(byProperty(0), ComponentAttributeGroup).Name)
        ' Nothing as the filter returns all ten compositors PanelPage adds.
        Assert.Equal(10, cd.SelectCompositors(Nothing).Count)

        ' Rename re-keys the group; update, remove and replace.
        Assert.True(cd.RenameCompositor("fvName", "fvFullName"))
        Assert.False(cd.IsCompositorExisting("fvName"))
        Assert.Equal("fvFullName", cd.GetCompositor("fvFullName").Name)
        ' Renaming onto a name already in use (lblName) throws, and the group keeps its current
        ' name.
        Assert.Throws(Of ArgumentException)(Function() cd.RenameCompositor("fvFullName", "lblName"))
        Assert.Equal("fvFullName", cd.GetCompositor("fvFullName").Name)
        Assert.True(cd.UpdateCompositorAttribute("fvFullName", "Field", "FullName"))
        ' After Field changes, lookup by the new field name finds the group.
        Assert.Equal("fvFullName", cd.GetFieldValue("OrdersTable", "FullName").Name)
        Assert.True(cd.RemoveCompositor("btnAdd"))
        ' Removing, reading or adding by a missing or duplicate key throws ArgumentException
        ' instead of returning False or Nothing.
        Assert.Throws(Of ArgumentException)(Sub() cd.RemoveCompositor("btnAdd"))
        Assert.Throws(Of ArgumentException)(Sub() cd.GetCompositor("btnAdd"))
        Assert.Throws(Of ArgumentException)(Sub() cd.AddCompositor("btnEdit", Group("btnEdit", "Button")))
        Dim page As New ComponentAttributeGroup(cd)
        page.CreateOrUpdateAttribute("Type", "Page")
        ' A group of type Page is refused as a compositor.
        Assert.Throws(Of ArgumentException)(Sub() cd.AddCompositor("pg", page))
        ' Unlike AddCompositor, this replaces the group already held under btnEdit.
        cd.AddOrUpdateCompositor("btnEdit", Group("btnEdit", "LinkButton"))
        Assert.Equal("LinkButton", cd.GetCompositorAttribute("btnEdit", "Type"))
        ' The lower-case name with ignoreCase True removes Field, and the FilterOperator
        ' passthrough stays.
        Assert.True(cd.RemoveCompositorPassthroughAttribute("ffName", "field", True))
        Assert.False(cd.IsCompositorPassThroughAttributeExisting("ffName", "Field"))
        Assert.Equal("=", cd.GetCompositorPassthroughAttribute("ffName", "FilterOperator"))
    End Sub

    <Fact>
    Public Sub ImageAndFileUploadFields_AreFoundByFieldName()
        Dim cd As New ComponentDefinition()
        cd.AddCompositor("fvLogo", Group("fvLogo", "FieldValue", "InsideControl", "P", "Field", "Logo", "FieldDisplayStyle", "Image"))
        cd.AddCompositor("fvPhoto", Group("fvPhoto", "FieldValue", "InsideControl", "P", "Field", "Photo", "FieldDisplayStyle", "Image"))
        cd.AddCompositor("fvDoc", Group("fvDoc", "FieldValue", "InsideControl", "P", "Field", "Doc", "FieldDisplayStyle", "FileUpload"))
        cd.AddCompositor("fvReport", Group("fvReport", "FieldValue", "InsideControl", "P", "Field", "Report", "FieldDisplayStyle", "FileUpload"))
        Assert.Equal("fvPhoto", cd.GetImageField("P", "Photo").Name)
        Assert.Equal("fvReport", cd.GetFileUploadField("P", "Report").Name)
        ' Each panel holds two groups of each style, so lookup must go by field name. Doc is a
        ' FileUpload field, and asking for it as an image gives Nothing.
        Assert.Null(cd.GetImageField("P", "Doc"))
    End Sub

    <Fact>
    Public Sub SearchButtons_AreThoseOfTheGivenPanel()
        Dim cd As New ComponentDefinition()
        For Each panel As String In New String() {"P1", "P2"}
            cd.AddCompositor("btnSearch" & panel, Group("btnSearch" & panel, "Button", "InsideControl", panel))
            cd.CreateOrUpdateCompositorPassthroughAttribute("btnSearch" & panel, "Button-CommandName", "Search")
        Next
        cd.AddCompositor("btnPage", Group("btnPage", "ImageButton"))
        cd.AddCompositor("btnSaveP1", Group("btnSaveP1", "Button", "InsideControl", "P1"))
        cd.CreateOrUpdateCompositorPassthroughAttribute("btnSaveP1", "Button-CommandName", "Save")
        ' Only P1's button whose CommandName is Search is returned. P2's search button, P1's Save
        ' button and the button outside any panel are left out.
        Assert.Equal("btnSearchP1", Names(cd.GetSearchButtons("P1")))
    End Sub

    <Fact>
    Public Sub AttributeGroup_AttributesPassthroughRecordInfoQueriesAndClone()
        Dim g As New ComponentAttributeGroup("fvCity", "fieldvalue")
        ' The lower-case type comes back as "FieldValue". An unknown type such as Gadget makes the
        ' constructor throw.
        Assert.Equal("FieldValue", g.GetAttribute("Type"))
        Assert.ThrowsAny(Of Exception)(Function() New ComponentAttributeGroup("x", "Gadget"))
        ' UpdateAttribute returns False for an attribute that is missing; CreateOrUpdateAttribute
        ' adds it.
        Assert.False(g.UpdateAttribute("Field", "City"))
        Assert.True(g.CreateOrUpdateAttribute("Field", "City"))
        Assert.Equal("City", g.FieldName)
        Assert.Equal("", g.TableName)
        ' The passthrough key is in lower case, and TableName still reads its value.
        g.AddOrModifyProperty("internaluse:table", "Customers", True)
        Assert.Equal("Customers", g.TableName)
        Assert.True(g.RemoveAttribute("Field"))
        ' With the Field attribute removed, FieldName reads the Field passthrough instead.
        g.AddOrModifyProperty("Field", "Town", Cdf.Generated.PassThroughValueType.InlineUnencoded)
        Assert.Equal("Town", g.FieldName)
        ' After Field is removed, only Name and Type remain in the attribute list, and passthrough
        ' values do not appear in it.
        Assert.Equal("Name,Type", String.Join(",", Array.ConvertAll(g.GetAttributeList().ToArray(), Function(p) CType(p, ComponentDefinitionTypes.NameValuePair).Name)))

        ' Passthrough values: a Nothing type keeps the stored one, ignoreCase finds other casing.
        g.AddOrModifyProperty("Field", "City", CType(Nothing, String))
        ' The stored InlineUnencoded type survives the update. A case-sensitive
        ' GetProperty("field") finds nothing, while the ignoreCase forms find it.
        Assert.Equal("InlineUnencoded", g.GetRawPassthroughAttributeValueWithType("field", True).Type)
        Assert.Null(g.GetProperty("field"))
        Assert.True(g.IsPropertyExists("FIELD", True))
        ' The test expects ArgumentException when SetProperty names the Field passthrough that
        ' already exists.
        Assert.Throws(Of ArgumentException)(Sub() g.SetProperty("Field", "x", "InlineUnencoded"))
        g.CreateOrUpdatePassthroughAttribute("Width", "10")
        ' A passthrough created without a type reports Type "".
        Assert.Equal("", g.GetProperty("Width").Type)
        g.RemoveProperty("width", True)
        Assert.False(g.IsPropertyExists("Width"))

        ' Record info.
        Assert.False(g.ModifyRecordInfoProperty("Key", "x"))
        g.AddOrModifyRecordInfoProperty("Key", "CityID")
        Assert.Equal("CityID", g.GetRecordInfoAttribute("KEY", True))
        Assert.True(g.IsRecordInfoPropertyExists("key", True))
        g.RemoveRecordInfoProperty("key", True)
        Assert.Empty(g.GetRecordInfoPropertyNames())
        ' A missing record-info key reads as "".
        Assert.Equal("", g.GetRecordInfoAttribute("Key"))

        ' Queries.
        Assert.False(g.HasQuerys())
        ' With no queries the control name is "".
        Assert.Equal("", g.GetQueryControlName())
        g.AddQuery("FK1", "Cities", "CountryID", "CountryRecord", "ddlCountry")
        g.AddQuery("FK2", "Cities", "RegionID", "RegionRecord", "ddlRegion")
        Assert.Equal("FK1", g.GetQueryFK())
        Assert.Equal("Cities", g.GetQueryLeftPrefix())
        ' The left suffixes of all queries are returned in the order the queries were added.
        Assert.Equal(New String() {"CountryID", "RegionID"}, g.GetQueryLeftSuffix())
        g.RenameDriverInQuery("CountryRecord", "NationRecord")
        Assert.Equal("NationRecord", g.GetQueryControlName())
        ' Both updates apply to every query. Each left suffix becomes "ID", and each query's
        ' RightQueryContent Hashtable gets Suffix "ddl".
        g.UpdateQueryLeftSuffix("ID")
        g.UpdateQueryRightSuffix("ddl")
        Assert.Equal(New String() {"ID", "ID"}, g.GetQueryLeftSuffix())
        Assert.Equal("ddl", CType(CType(g.GetQuerys()(1), Hashtable)("RightQueryContent"), Hashtable)("Suffix"))
        g.RemoveQuerys()
        Assert.False(g.HasQuerys())

        ' Clone copies attributes (a list as a list) and typed passthrough values, not record info.
        g.AddOrModifyRecordInfoProperty("Key", "CityID")
        ' GetAttributes returns the group's own dictionary, so this adds a list-valued attribute
        ' directly.
        g.GetAttributes().Add("SpecifiedItems", New ArrayList From {"Paris"})
        Dim c As ComponentAttributeGroup = g.Clone()
        Assert.Equal("fvCity", c.Name)
        Assert.Equal(New ArrayList From {"Paris"}, c.GetAttributes()("SpecifiedItems"))
        Assert.Equal("InlineUnencoded", c.GetProperty("Field").Type)
        Assert.Empty(c.GetSortedRecordInfoProperties())
        ' Changing the clone's type leaves the original's type as it was.
        c.CreateOrUpdateAttribute("Type", "Label")
        Assert.Equal("FieldValue", g.GetAttribute("Type"))
    End Sub

    <Fact>
    Public Sub CreateOrUpdateAttribute_EnumOverloadsReturnTrue()
        Dim g As New ComponentAttributeGroup("pg", "Pagination")
        ' Both enum overloads return True and store the enum member's name as text, for example
        ' "NextPage".
        Assert.True(g.CreateOrUpdateAttribute("PaginationType", Cdf.Generated.PaginationType.NextPage))
        Assert.True(g.CreateOrUpdateAttribute("FieldValueStyle", Cdf.Generated.FieldValueStyleType.Image))
        Assert.Equal("NextPage", g.GetAttribute("PaginationType"))
    End Sub

    <Fact>
    Public Sub ComponentTypeRules_AndSubstitutionVariables()
        ' type, FieldDisplayStyle, securable, producer, consumer, passthrough allowed
        Dim cases As Object()() = {
            New Object() {"Table", Nothing, True, True, True, True},
            New Object() {"FieldValue", "DropDownList", True, False, False, True},
            New Object() {"FieldValue", "LinkButton", True, True, False, True},
            New Object() {"FieldValue", Nothing, False, False, False, True},
            New Object() {"FieldLabel", Nothing, False, False, True, True},
            New Object() {"CategoryFilter", Nothing, False, True, True, True},
            New Object() {"Label", Nothing, True, False, False, True},
            New Object() {"Text", Nothing, False, False, False, False},
            New Object() {"Page", Nothing, True, False, True, False}}
        For Each c As Object() In cases
            ' The group has no owning definition; the rules depend only on its Type and
            ' FieldDisplayStyle.
            Dim g As New ComponentAttributeGroup(CType(Nothing, ComponentDefinition))
            g.CreateOrUpdateAttribute("Type", CStr(c(0)))
            If c(1) IsNot Nothing Then g.CreateOrUpdateAttribute("FieldDisplayStyle", CStr(c(1)))
            ' Concatenating Nothing gives an empty string, so a label reads like "Table/".
            Dim label As String = c(0) & "/" & c(1)
            Assert.True(CBool(c(2)) = g.IsSecurable(), label & " securable")
            Assert.True(CBool(c(3)) = g.IsEventProducer(), label & " producer")
            Assert.True(CBool(c(4)) = g.IsEventConsumer(), label & " consumer")
            Assert.True(CBool(c(5)) = g.IsPassthroughAttributesAllowed(), label & " passthrough")
            ' Record info is allowed for exactly the same types as passthrough values, so both
            ' checks use column 5.
            Assert.True(CBool(c(5)) = g.IsRecordInfoAttributeAllow(), label & " record info")
        Next

        ' The file is never created; only its FullName is expected back as the variable's
        ' Filevalue.
        Dim logo As New FileInfo(Path.Combine(_tmp, "logo.png"))
        Dim info As New SubstitutionVariableInformation("Table", "Customers", "Main", "Customers")
        info.ServerName = "db01"
        info.DatabaseName = "Shop"
        Dim bindings As New Hashtable
        bindings(New TypeNameHashkey("Customer", "Table")) = info
        bindings(New TypeNameHashkey("Logo", "File")) = "logo.png"
        ' TypeNameHashkey compares by value, so an equal key replaces the earlier entry and the
        ' table stays at 2 entries.
        bindings(New TypeNameHashkey("Logo", "File")) = "logo2.png"
        Assert.Equal(2, bindings.Count)
        Dim vars() As Cdf.Generated.SubstitutionsTypeVariable =
            New ComponentAttributeGroup("t", "Table").CreateSubstitutionVariables(bindings, New Hashtable From {{"Logo", logo}})
        Dim byName As New Hashtable
        For Each v As Cdf.Generated.SubstitutionsTypeVariable In vars
            byName(v.Name) = v
        Next
        Dim customer As Cdf.Generated.SubstitutionsTypeVariable = CType(byName("Customer"), Cdf.Generated.SubstitutionsTypeVariable)
        Assert.Equal({"Table", "Customers", "db01", "Shop", "Customers", Nothing}, {customer.Type, customer.Value, customer.Server, customer.Database, customer.Table, customer.Filevalue})
        Dim logoVar As Cdf.Generated.SubstitutionsTypeVariable = CType(byName("Logo"), Cdf.Generated.SubstitutionsTypeVariable)
        Assert.Equal({"File", "logo2.png", logo.FullName}, {logoVar.Type, logoVar.Value, logoVar.Filevalue})
        ' Empty bindings give an empty array.
        Assert.Empty(New ComponentAttributeGroup("t", "Table").CreateSubstitutionVariables(New Hashtable, New Hashtable))

        ' Server display name: own value, else the connection's, else the server name.
        Assert.Equal("db01", info.ServerDisplayName)
        ' With no display name of its own, the connection's DatabaseServerDisplayName takes
        ' precedence over the server name.
        info.Connection = New BaseClasses.Configuration.DatabaseConnection() With {.DatabaseServerDisplayName = "Main server"}
        Assert.Equal("Main server", info.ServerDisplayName)
        info.ServerDisplayName = "Shop DB"
        Assert.Equal("Shop DB", info.ServerDisplayName)
    End Sub

    <Fact>
    Public Sub QueryDefinition_WhereClausesByPositionAndTableAliases()
        Dim qd As New ComponentDefinitionTypes.QueryDefinition()
        qd.AddTableAlias("c", "Customers")
        qd.AddTableAlias("c", "Cities")
        ' A second alias under the same key does not replace the first.
        Assert.Equal("Customers", qd.GetAllTableAliases()("c"))
        Assert.Throws(Of ArgumentException)(Sub() qd.AddWhereClause(1, New Hashtable From {{"TableAlias", "o"}}))

        ' Eleven clauses make positions run into two digits, so the renumbering below must order
        ' them by number. F11 ends up at position 10.
        For i As Integer = 1 To 11
            qd.AddWhereClause(i, New Hashtable From {{"TableAlias", "c"}, {"Field", "F" & i}})
        Next
        ' Position is stored as a string.
        Assert.Equal("2", qd.GetWhereClause(2)("Position"))
        Assert.Throws(Of ArgumentException)(Sub() qd.AddWhereClause(2, New Hashtable))

        ' The clauses after the removed one move up one place each, in the order of their positions.
        qd.RemoveWhereClause(2)
        Assert.Equal(10, qd.whereClauses.Count)
        Assert.Equal("F3", qd.GetWhereClause(2)("Field"))
        Assert.Equal("2", qd.GetWhereClause(2)("Position"))
        Assert.Equal("F11", qd.GetWhereClause(10)("Field"))
        ' Position 11 no longer exists, so reading or removing it throws.
        Assert.Throws(Of ArgumentException)(Sub() qd.GetWhereClause(11))
        Assert.Throws(Of ArgumentException)(Sub() qd.RemoveWhereClause(11))

        ' The Position in the given table is ignored; the clause keeps position 1 and takes the
        ' new Field.
        qd.UpdateWhereClause(1, New Hashtable From {{"Field", "G"}, {"Position", "9"}})
        Assert.Equal("1", qd.GetWhereClause(1)("Position"))
        Assert.Equal("G", qd.GetWhereClause(1)("Field"))
        Assert.Throws(Of ArgumentException)(Sub() qd.UpdateWhereClause(11, New Hashtable))

        Assert.True(qd.TableAliasExists("c"))
        qd.RemoveTableAlias("c")
        Assert.False(qd.TableAliasExists("c"))
        ' Removing an alias that is already gone throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() qd.RemoveTableAlias("c"))
    End Sub
End Class
