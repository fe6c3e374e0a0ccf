''' <summary>
''' Shared option enumerations, plus the delegate signature for handlers that receive a sender and a
''' PropertySpecEventArgs.
''' </summary>
Public Enum DetailTablesNumEnum
    Two
    None
    All
End Enum

Public Delegate Sub PropertySpecEventHandler(ByVal sender As Object, ByVal e As PropertySpecEventArgs)

Public Enum YESNOEnum
    Yes
    No
End Enum

Public Enum BoolEnum
    Yes
    No
End Enum
