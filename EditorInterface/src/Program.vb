''' <summary>
''' Program entry point: it turns on visual styles and then runs MainWindow until that window
''' closes.
''' </summary>
Module Program

    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainWindow)
    End Sub

End Module
