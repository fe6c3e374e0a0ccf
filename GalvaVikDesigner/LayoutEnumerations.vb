' Defines two layout enumerations: the kinds of row section, and the section names grouped under
' the three rows marked below.
Imports System

<System.Serializable()> _
<System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Enum RowSectionType
    Header
    Repeater
    Totals
    Others
End Enum ' RowSectionType

Public Enum SectionNameType

    'row1
    SearchandFilter
    Button

    'row2
    AboveNonRepeater
    Repeater
    BelowNonRepeater

    'row3
    PageButtons
    EmptyPanel
End Enum ' SectionNameType
