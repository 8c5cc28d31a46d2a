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
    ' Each modal window's first and last look that saw it (ms of mvarClock), held weakly: a closed
    ' window is collected as without the watch (the browse dialog test counts on it).
    Private ReadOnly mvarSeen As New Runtime.CompilerServices.ConditionalWeakTable(Of Form, Long())
    Private ReadOnly mvarClock As Stopwatch = Stopwatch.StartNew()
    Private mvarLastLook As Long

    Public Sub New()
        AddHandler Application.Idle, CType([Delegate].CreateDelegate(GetType(EventHandler), GetType(ModuleMain).GetMethod("GiveBackFormsOfHiddenDialogs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)), EventHandler)
        ModuleMain.mainForm = New FormMain()
        ModuleMain.mainForm.StartUpSequence(New String() {})
        MainWindow = ModuleMain.mainForm
        Dim MyWatch As New Threading.Thread(AddressOf WatchModalWindows) With {.IsBackground = True}
        MyWatch.Start()
    End Sub

    ''' <summary>
    ''' A modal window that no test answers within two minutes is written to the error output and
    ''' closed, so the run goes on with its test instead of waiting on it until the host is
    ''' stopped, which ends the run with every test after it left unrun. The program's own thread
    ''' looks every five seconds, from whichever message loop it is in.
    ''' </summary>
    Private Sub WatchModalWindows()
        Do Until MainWindow.IsDisposed
            Threading.Thread.Sleep(5000)
            Try
                MainWindow.BeginInvoke(New MethodInvoker(AddressOf CloseUnansweredDialogs))
            Catch ex As Exception
                ' The main window is closing at the run's end.
            End Try
        Loop
    End Sub

    Private Sub CloseUnansweredDialogs()
        Dim MyNow As Long = mvarClock.ElapsedMilliseconds
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToArray()
            Dim MySeen As Long() = mvarSeen.GetValue(f, Function(x) New Long() {MyNow, MyNow})
            ' Not seen at the last look: shown again since.
            If MySeen(1) < mvarLastLook Then MySeen(0) = MyNow
            MySeen(1) = MyNow
            If MyNow - MySeen(0) < 120000 Then Continue For
            Dim MyTexts As IEnumerable(Of String) = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))
            Console.Error.WriteLine("Unanswered dialog closed: {0} ""{1}"" {2}", f.GetType().FullName, f.Text, String.Join(" | ", MyTexts.Concat(f.Controls.Cast(Of Control)().Select(Function(c) c.Text)).Where(Function(t) Not String.IsNullOrEmpty(t))))
            mvarSeen.Remove(f)
            f.Close()
        Next
        mvarLastLook = MyNow
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MainWindow.ShutDownWithNoMesage = True
        ' As the workspace tests do: the control panel's changes are not offered for saving.
        GetType(FormMain).GetField("SkipSavingStartPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(MainWindow, True)
        MainWindow.Close()
        MainWindow.Dispose()
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class
