''' <summary>
''' Lists the six kinds of designer grid that GridLayout distinguishes.
''' </summary>
Public Enum GridType
    TableControlDataView
    RecordControlDataView
    Button
    SearchandFilter
    PageButton
    EmptyPanel
End Enum
