''' <summary>
''' Entry point that runs a Conversion window as the main form and returns once it closes.
''' </summary>
Module Start
    Sub Main()
        Application.Run(New Conversion)
    End Sub
End Module
