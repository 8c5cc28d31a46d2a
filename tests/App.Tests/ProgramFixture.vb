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
        Dim watchdog As New Threading.Thread(AddressOf CloseUnansweredDialogs) With {.IsBackground = True}
        watchdog.Start()
    End Sub

    ''' <summary>
    ''' A modal window that no test answers within two minutes is written to the error output and
    ''' closed on its own thread, so the run goes on with its test instead of waiting on it until
    ''' the host is stopped, which ends the run with every test after it left unrun.
    ''' </summary>
    Private Shared Sub CloseUnansweredDialogs()
        Dim shown As New Dictionary(Of Form, Stopwatch)
        Do
            Threading.Thread.Sleep(5000)
            Try
                Dim modal As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToArray()
                For Each f As Form In shown.Keys.Except(modal).ToList()
                    shown.Remove(f)
                Next
                For Each f As Form In modal
                    If Not shown.ContainsKey(f) Then shown.Add(f, Stopwatch.StartNew())
                    If shown(f).Elapsed.TotalSeconds < 120 Then Continue For
                    Dim texts As IEnumerable(Of String) = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))
                    Console.Error.WriteLine("Unanswered dialog closed: {0} ""{1}"" {2}", f.GetType().FullName, f.Text, String.Join(" | ", texts.Concat(f.Controls.Cast(Of Control)().Select(Function(c) c.Text)).Where(Function(t) Not String.IsNullOrEmpty(t))))
                    shown.Remove(f)
                    f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                Next
            Catch ex As Exception
                ' The forms changed while they were read (or one closed on its own): read again at the next turn.
            End Try
        Loop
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
