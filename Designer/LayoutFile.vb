Imports System.IO
Imports System.Xml.Serialization
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid

''' <summary>
''' Writes an edited layout to a layout file, in the LayoutDefinition XML form that
''' LayoutDefinition.GetFromXML reads.
''' </summary>
Public Module LayoutFile

    ''' <summary>
    ''' The file gets the sections of definition in their order, each with the edited rows of its
    ''' row section (the first section of a row section takes them all). The table attributes,
    ''' Prolog and Epilog go to the first section, where BaseLayout.Join takes them from; the rest
    ''' of each section stays as it is in definition.
    ''' </summary>
    Public Sub Save(ByVal path As String, ByVal definition As LayoutDefinition, ByVal edited As DataLayout)
        Dim sections As New ArrayList
        Dim taken As New ArrayList
        For Each original As DataLayout In definition.DataLayout
            Dim section As DataLayout = original.Clone()
            Dim rowSection As RowSectionType = BaseLayout.ToRowSection(CType([Enum].Parse(GetType(SectionNameType), original.Name), SectionNameType))
            section.Row = If(taken.Contains(rowSection), Nothing, edited.GetRowsByType(rowSection))
            taken.Add(rowSection)
            If sections.Count = 0 Then
                section.TableAttributes = edited.TableAttributes
                section.Prolog = edited.Prolog
                section.Epilog = edited.Epilog
            End If
            sections.Add(section)
        Next
        Dim result As New LayoutDefinition()
        result.DataLayout = DirectCast(sections.ToArray(GetType(DataLayout)), DataLayout())
        Dim namespaces As New XmlSerializerNamespaces()
        namespaces.Add("", "")
        Using stream As New FileStream(path, FileMode.Create)
            Dim serializer As New XmlSerializer(GetType(LayoutDefinition))
            serializer.Serialize(stream, result, namespaces)
        End Using
    End Sub

End Module
