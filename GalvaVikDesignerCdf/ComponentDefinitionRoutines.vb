''' <summary>
''' Converts between the attribute groups the program works on and the generated classes that
''' XmlSerializer writes. Every piece a ComponentAttributeGroup holds is carried both ways, so a
''' compositor converted to XML and back holds the same attributes, passthrough values (with their
''' types), record info, queries, query definition, specified items, event bindings and
''' substitution variables. Empty lists are not written; a group read back starts with empty lists.
''' </summary>
Public Class ComponentDefinitionRoutines
    ''' <summary>
    ''' Key under which an attribute may hold a list rather than text; both directions use it, so a
    ''' list written as the SpecifiedItems element is put back under the same key.
    ''' </summary>
    Private Const SpecifiedItemsKey As String = "SpecifiedItems"

    ''' <summary>
    ''' Every member is Shared, so a private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The name of a ComponentType member, in any letter case. An unknown name throws
    ''' ArgumentException.
    ''' </summary>
    Public Shared Function ConvertToComponentType(ByVal type As String) As Generated.ComponentType
        ' Parsing ignores case, so any letter case of a member name gives that member; Enum.Parse
        ' also accepts a numeric string, and a Nothing argument throws ArgumentNullException.
        Return CType(System.Enum.Parse(GetType(Generated.ComponentType), type, True), Generated.ComponentType)
    End Function

    ''' <summary>
    ''' Each binding must be a ComponentDefinitionTypes.ProducerConsumerPair. An empty list gives
    ''' Nothing, so no EventBindings element is written.
    ''' </summary>
    Public Shared Function ConvertToXmlEventBindings(ByVal eventBindings As ArrayList) As Generated.EventBindingType()
        ' The list must not be Nothing, since Count is read first. With three bindings, the array
        ' below is declared with upper bound 2, giving three slots.
        If eventBindings.Count = 0 Then Return Nothing
        Dim result(eventBindings.Count - 1) As Generated.EventBindingType
        For index As Integer = 0 To eventBindings.Count - 1
            ' Any item of another type throws InvalidCastException here, before later items are
            ' read.
            Dim pair As ComponentDefinitionTypes.ProducerConsumerPair = CType(eventBindings(index), ComponentDefinitionTypes.ProducerConsumerPair)
            result(index) = New Generated.EventBindingType()
            result(index).Producer = pair.Producer
            result(index).Consumer = pair.Consumer
        Next
        Return result
    End Function

    ''' <summary>
    ''' Always an ArrayList of ProducerConsumerPair, empty when there are no bindings.
    ''' </summary>
    Public Shared Function ConvertFromXmlEventBindings(ByVal eventBindings As Generated.EventBindingType()) As IList
        Dim result As New ArrayList
        ' A missing EventBindings element leaves the list empty rather than Nothing, so
        ' ConvertToXmlEventBindings can read Count on the list after a round trip.
        If eventBindings IsNot Nothing Then
            For Each binding As Generated.EventBindingType In eventBindings
                result.Add(New ComponentDefinitionTypes.ProducerConsumerPair(binding.Producer, binding.Consumer))
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The Name attribute becomes the compositor's Name; a SpecifiedItems attribute holding a
    ''' list becomes its SpecifiedItems; every other attribute is written as text. A passthrough
    ''' type that is neither empty nor a PassThroughValueType member throws ArgumentException.
    ''' </summary>
    Public Shared Function ConvertToXmlCompositor(ByVal attributeGroup As ComponentAttributeGroup) As Generated.ContainedComponentType
        Dim compositor As New Generated.ContainedComponentType()

        Dim attributes As New ArrayList
        For Each entry As DictionaryEntry In attributeGroup.GetAttributes()
            Dim key As String = entry.Key.ToString()
            ' Name goes to the compositor's own Name field rather than to Attributes;
            ' ConvertFromXmlCompositor puts it back as the "Name" attribute.
            If key = "Name" Then
                compositor.Name = CStr(entry.Value)
            ElseIf key = SpecifiedItemsKey AndAlso TypeOf entry.Value Is IList Then
                compositor.SpecifiedItems = ConvertToXmlSpecifiedItems(CType(entry.Value, IList))
            Else
                ' Values pass through CStr, so each must convert to text or this throws.
                attributes.Add(NewNameValue(key, CStr(entry.Value)))
            End If
        Next
        ' An empty list becomes Nothing, so no empty Attributes element is written.
        compositor.Attributes = ToArrayOrNothing(Of Generated.NameValueType)(attributes)

        Dim passThroughValues As New ArrayList
        If attributeGroup.PassthroughList IsNot Nothing Then
            For Each entry As DictionaryEntry In attributeGroup.PassthroughList
                Dim value As PassthroughValue = CType(entry.Value, PassthroughValue)
                Dim xmlValue As New Generated.PassThroughAttributeType()
                xmlValue.Name = entry.Key.ToString()
                xmlValue.Value = value.Value
                ' An empty type leaves TypeSpecified False, so XmlSerializer writes no type and
                ' the read side gives back String.Empty. Unlike ConvertToComponentType, this parse
                ' is case-sensitive.
                If value.Type <> "" Then
                    xmlValue.Type = CType(System.Enum.Parse(GetType(Generated.PassThroughValueType), value.Type), Generated.PassThroughValueType)
                    xmlValue.TypeSpecified = True
                End If
                passThroughValues.Add(xmlValue)
            Next
        End If
        compositor.PassThroughValues = ToArrayOrNothing(Of Generated.PassThroughAttributeType)(passThroughValues)

        Dim recordInfo As New ArrayList
        For Each entry As DictionaryEntry In attributeGroup.GetSortedRecordInfoProperties()
            ' Only the Value of each RecordInfoValue is kept; the read side rebuilds it through
            ' SetRecordInfoProperty.
            recordInfo.Add(NewNameValue(entry.Key.ToString(), CType(entry.Value, RecordInfoValue).Value))
        Next
        compositor.RecordInfo = ToArrayOrNothing(Of Generated.NameValueType)(recordInfo)

        If attributeGroup.querys IsNot Nothing Then
            ' Unlike the other lists, an empty querys list gives a zero-length array here, not
            ' Nothing. Each item must be a Hashtable keyed ForeignKeyName, LeftQueryContent and
            ' RightQueryContent.
            Dim querys(attributeGroup.querys.Count - 1) As Generated.QueryType
            For index As Integer = 0 To attributeGroup.querys.Count - 1
                Dim query As Hashtable = CType(attributeGroup.querys(index), Hashtable)
                querys(index) = New Generated.QueryType()
                querys(index).ForeignKeyName = CStr(query("ForeignKeyName"))
                ' A missing side key reads as Nothing, which ConvertToXmlQueryContent passes on as
                ' Nothing, so that side is not written.
                querys(index).LeftQueryContent = ConvertToXmlQueryContent(CType(query("LeftQueryContent"), Hashtable))
                querys(index).RightQueryContent = ConvertToXmlQueryContent(CType(query("RightQueryContent"), Hashtable))
            Next
            compositor.Querys = querys
        End If

        If attributeGroup.QueryDefinition IsNot Nothing Then
            compositor.QueryDefinition = ConvertToXmlQueryDefinition(attributeGroup.QueryDefinition)
        End If

        ' eventBindings must be a list, not Nothing, because ConvertToXmlEventBindings reads its
        ' Count.
        compositor.EventBindings = ConvertToXmlEventBindings(attributeGroup.eventBindings)
        compositor.Substitutions = attributeGroup.SubstitutionVariables
        Return compositor
    End Function

    ''' <summary>
    ''' The group is built without a type check, so any type read from a file is kept; its parent
    ''' is set by the definition that adds it.
    ''' </summary>
    Public Shared Function ConvertFromXmlCompositor(ByVal compositor As Generated.ContainedComponentType) As ComponentAttributeGroup
        ' Casting Nothing to ComponentDefinition selects the constructor overload that takes a
        ' definition while passing no parent.
        Dim attributeGroup As New ComponentAttributeGroup(CType(Nothing, ComponentDefinition))

        If compositor.Name IsNot Nothing Then
            attributeGroup.CreateOrUpdateAttribute("Name", compositor.Name)
        End If
        If compositor.Attributes IsNot Nothing Then
            For Each attribute As Generated.NameValueType In compositor.Attributes
                attributeGroup.CreateOrUpdateAttribute(attribute.Name, attribute.Value)
            Next
        End If
        ' An item whose Name is Nothing comes back as plain text, matching
        ' ConvertToXmlSpecifiedItems, which writes text items without a name. A NameValuePair
        ' saved with a Nothing name therefore returns as text.
        If compositor.SpecifiedItems IsNot Nothing Then
            Dim items As New ArrayList
            For Each item As Generated.NameValueType In compositor.SpecifiedItems
                If item.Name Is Nothing Then
                    items.Add(item.Value)
                Else
                    items.Add(New ComponentDefinitionTypes.NameValuePair(item.Name, item.Value))
                End If
            Next
            ' The list is stored directly in the attribute dictionary, so ConvertToXmlCompositor's
            ' IList test recognises it on the next write.
            attributeGroup.GetAttributes().Item(SpecifiedItemsKey) = items
        End If

        If compositor.PassThroughValues IsNot Nothing Then
            For Each xmlValue As Generated.PassThroughAttributeType In compositor.PassThroughValues
                Dim type As String = String.Empty
                ' A type that was never specified stays String.Empty, which ConvertToXmlCompositor
                ' treats as having no type.
                If xmlValue.TypeSpecified Then
                    type = System.Enum.GetName(GetType(Generated.PassThroughValueType), xmlValue.Type)
                End If
                attributeGroup.SetProperty(xmlValue.Name, xmlValue.Value, type)
            Next
        End If

        If compositor.RecordInfo IsNot Nothing Then
            For Each info As Generated.NameValueType In compositor.RecordInfo
                attributeGroup.SetRecordInfoProperty(info.Name, info.Value)
            Next
        End If

        If compositor.Querys IsNot Nothing Then
            attributeGroup.querys = New ArrayList
            For Each xmlQuery As Generated.QueryType In compositor.Querys
                Dim query As New Hashtable
                ' ForeignKeyName is always added, even as Nothing, but a missing side leaves its
                ' key out; a lookup of that key on the next write yields Nothing, so the side
                ' stays absent.
                query.Add("ForeignKeyName", xmlQuery.ForeignKeyName)
                If xmlQuery.LeftQueryContent IsNot Nothing Then
                    query.Add("LeftQueryContent", ConvertFromXmlQueryContent(xmlQuery.LeftQueryContent))
                End If
                If xmlQuery.RightQueryContent IsNot Nothing Then
                    query.Add("RightQueryContent", ConvertFromXmlQueryContent(xmlQuery.RightQueryContent))
                End If
                attributeGroup.querys.Add(query)
            Next
        End If

        If compositor.QueryDefinition IsNot Nothing Then
            attributeGroup.QueryDefinition = ConvertFromXmlQueryDefinition(compositor.QueryDefinition)
        End If

        ' The cast holds because ConvertFromXmlEventBindings always builds an ArrayList, empty
        ' when the element was absent.
        attributeGroup.eventBindings = CType(ConvertFromXmlEventBindings(compositor.EventBindings), ArrayList)
        attributeGroup.SubstitutionVariables = compositor.Substitutions
        Return attributeGroup
    End Function

    ' A text item has only a Value; a NameValuePair has both.
    Private Shared Function ConvertToXmlSpecifiedItems(ByVal items As IList) As Generated.NameValueType()
        ' An empty list gives a zero-length array rather than Nothing; on reading, a non-Nothing
        ' array gives back an empty ArrayList under SpecifiedItems.
        Dim result(items.Count - 1) As Generated.NameValueType
        For index As Integer = 0 To items.Count - 1
            If TypeOf items(index) Is ComponentDefinitionTypes.NameValuePair Then
                Dim pair As ComponentDefinitionTypes.NameValuePair = CType(items(index), ComponentDefinitionTypes.NameValuePair)
                result(index) = NewNameValue(pair.Name, pair.Value)
            Else
                ' Every non-pair item goes through CStr and is saved with a Nothing name, which
                ' marks it as text for the read side.
                result(index) = NewNameValue(Nothing, CStr(items(index)))
            End If
        Next
        Return result
    End Function

    ' The Hashtable AddQuery builds for one side of a query: Type, Prefix and Suffix.
    Private Shared Function ConvertToXmlQueryContent(ByVal content As Hashtable) As Generated.QueryContentType
        If content Is Nothing Then Return Nothing
        Dim result As New Generated.QueryContentType()
        ' Type must be a member name in exact case; a missing Type reaches Enum.Parse as Nothing
        ' and throws ArgumentNullException.
        result.Type = CType(System.Enum.Parse(GetType(Generated.QueryContentTypeType), CStr(content("Type"))), Generated.QueryContentTypeType)
        result.Prefix = CStr(content("Prefix"))
        result.Suffix = CStr(content("Suffix"))
        Return result
    End Function

    Private Shared Function ConvertFromXmlQueryContent(ByVal content As Generated.QueryContentType) As Hashtable
        Dim result As New Hashtable
        ' GetName gives the member name text, the same form that Enum.Parse on the write side
        ' accepts.
        result.Add("Type", System.Enum.GetName(GetType(Generated.QueryContentTypeType), content.Type))
        result.Add("Prefix", content.Prefix)
        result.Add("Suffix", content.Suffix)
        Return result
    End Function

    ' Each where-clause is written under its key, with every entry of its dictionary as text, in
    ' key order.
    Private Shared Function ConvertToXmlQueryDefinition(ByVal queryDefinition As ComponentDefinitionTypes.QueryDefinition) As Generated.QueryDefinitionType
        Dim result As New Generated.QueryDefinitionType()
        result.Description = queryDefinition.Description

        Dim aliases As New ArrayList
        ' Each alias key is written as text and its table through CStr; the read side restores
        ' them through AddTableAlias.
        For Each entry As DictionaryEntry In queryDefinition.tableAliases
            Dim tableAlias As New Generated.TableAliasType()
            tableAlias.Name = entry.Key.ToString()
            tableAlias.Table = CStr(entry.Value)
            aliases.Add(tableAlias)
        Next
        result.TableAliases = ToArrayOrNothing(Of Generated.TableAliasType)(aliases)

        Dim clauses As New ArrayList
        For Each entry As DictionaryEntry In queryDefinition.whereClauses
            Dim clause As New Generated.WhereClauseType()
            ' The key is saved as text, so a clause whose key is not a string comes back keyed by
            ' that text.
            clause.Position = entry.Key.ToString()
            Dim entries As New ArrayList
            ' Ordinal comparison orders by character code, so keys "a", "B" and "C" are written as
            ' B, C, a. An empty dictionary gives Entries of Nothing, which reads back as an empty
            ' Hashtable.
            For Each clauseEntry As DictionaryEntry In New SortedList(CType(entry.Value, IDictionary), StringComparer.Ordinal)
                entries.Add(NewNameValue(clauseEntry.Key.ToString(), CStr(clauseEntry.Value)))
            Next
            clause.Entries = ToArrayOrNothing(Of Generated.NameValueType)(entries)
            clauses.Add(clause)
        Next
        result.WhereClauses = ToArrayOrNothing(Of Generated.WhereClauseType)(clauses)
        Return result
    End Function

    ' Clauses are put back under their saved keys, each as a Hashtable.
    Private Shared Function ConvertFromXmlQueryDefinition(ByVal xmlDefinition As Generated.QueryDefinitionType) As ComponentDefinitionTypes.QueryDefinition
        Dim result As New ComponentDefinitionTypes.QueryDefinition()
        result.Description = xmlDefinition.Description
        If xmlDefinition.TableAliases IsNot Nothing Then
            For Each tableAlias As Generated.TableAliasType In xmlDefinition.TableAliases
                result.AddTableAlias(tableAlias.Name, tableAlias.Table)
            Next
        End If
        If xmlDefinition.WhereClauses IsNot Nothing Then
            For Each clause As Generated.WhereClauseType In xmlDefinition.WhereClauses
                Dim clauseAttributes As New Hashtable
                If clause.Entries IsNot Nothing Then
                    For Each clauseEntry As Generated.NameValueType In clause.Entries
                        ' Hashtable.Add throws on a duplicate or Nothing name; names written from
                        ' a dictionary are unique.
                        clauseAttributes.Add(clauseEntry.Name, clauseEntry.Value)
                    Next
                End If
                ' Each clause's entries become a fresh Hashtable, whatever dictionary type was
                ' saved.
                result.whereClauses.Add(clause.Position, clauseAttributes)
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' A Nothing name marks a plain-text specified item.
    ''' </summary>
    Private Shared Function NewNameValue(ByVal name As String, ByVal value As String) As Generated.NameValueType
        Dim result As New Generated.NameValueType()
        result.Name = name
        result.Value = value
        Return result
    End Function

    Private Shared Function ToArrayOrNothing(Of T)(ByVal list As ArrayList) As T()
        ' Nothing rather than an empty array keeps XmlSerializer from writing an empty element;
        ' each reader treats a Nothing array as no entries.
        If list.Count = 0 Then Return Nothing
        ' ToArray builds an array typed as T, and throws InvalidCastException if any element is
        ' not a T.
        Return CType(list.ToArray(GetType(T)), T())
    End Function
End Class
