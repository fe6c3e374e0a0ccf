''' <summary>
''' Raised by the cell editor when an edit changes the identified gen: or asp: tags of a cell.
''' </summary>
Public Class ChangeOnQEEventArgs
    Inherits EventArgs

End Class
