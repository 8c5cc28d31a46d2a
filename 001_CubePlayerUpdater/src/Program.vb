''' <summary>
''' The updater's start: the form reads "source|||destination" from the command line when it loads.
''' </summary>
Module Program
    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New CPUpdaterMainForm())
    End Sub
End Module
