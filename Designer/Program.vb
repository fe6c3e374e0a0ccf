Imports System.Windows.Forms

''' <summary>
''' Starts the designer: Designer.exe [layout file [grid type]].
''' </summary>
Public Module Program

    <STAThread()> _
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Application.Run(New MainForm(args))
    End Sub

End Module
