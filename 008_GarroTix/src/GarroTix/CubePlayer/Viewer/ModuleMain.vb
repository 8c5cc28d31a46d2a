Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's start: creates the main window, runs its start-up sequence with the command-line
''' arguments (the splash screen is shown there) and then the window's message loop.
''' </summary>
Public Module ModuleMain

    ''' <summary>
    ''' The main window, set before its start-up sequence runs.
    ''' </summary>
    Public mainForm As FormMain

    ''' <summary>
    ''' No licence is read or written here, so the copy always runs unregistered.
    ''' </summary>
    Public IsRegistered As Boolean = False

    ''' <summary>
    ''' Read without a check by the edition code, so it always holds an object: with no licence,
    ''' the values of an unregistered copy.
    ''' </summary>
    Public Registration As New Registration()

    Public Sub Main(ByVal args() As String)
        System.Windows.Forms.Application.EnableVisualStyles()
        mainForm = New FormMain()
        mainForm.StartUpSequence(args)
        ' A start-up that ends the program (ForceExit) has already closed the window.
        If Not mainForm.IsDisposed Then System.Windows.Forms.Application.Run(mainForm)
    End Sub

End Module

End Namespace
