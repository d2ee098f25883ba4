''' <summary>
''' The example program: the caller that hands the library its IUDPrimaryObjects.
''' </summary>
Public Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainForm)
    End Sub
End Module
