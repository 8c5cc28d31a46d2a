Imports GarroTix.CubePlayer.Viewer
Imports Xunit

' The start test and these tests share the program's main window and its files: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as Sub Main sets it going, without its message loop: the idle handler that gives
''' back the forms of hidden dialogs joined, the main window created and its start-up sequence
''' run, so the classes under test find the main window they read. Closed, as the start test
''' closes it, when the tests that share it are done.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable

    Public ReadOnly MainWindow As FormMain

    Public Sub New()
        AddHandler Application.Idle, CType([Delegate].CreateDelegate(GetType(EventHandler), GetType(ModuleMain).GetMethod("GiveBackFormsOfHiddenDialogs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)), EventHandler)
        ModuleMain.mainForm = New FormMain()
        ModuleMain.mainForm.StartUpSequence(New String() {})
        MainWindow = ModuleMain.mainForm
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MainWindow.ShutDownWithNoMesage = True
        MainWindow.Close()
        MainWindow.Dispose()
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class
