Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The Excel export's location dialog and its Browse... button: no caller disposes the dialog or
''' the form of its FolderBrowserDialog, which Mono makes the dialog's own under a window manager.
''' That form, left to the finalizer once both are collected, lays out the dialog on the finalizer
''' thread, where Mono throws and ends the program.
''' </summary>
<Collection("Program")>
Public Class BrowseDialogTests

    Private ReadOnly mvarProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture)
        mvarProgram = program
    End Sub

    <Fact>
    Public Sub BrowseThenCancel_LeavesNoFormToTheFinalizer()
        Dim dialog As WeakReference = Nothing
        Dim browser As WeakReference = Nothing
        Dim MyLoop As New ApplicationContext()
        Dim start As New Timer With {.Interval = 300}
        AddHandler start.Tick, Sub()
                                   start.Stop()
                                   dialog = ShowBrowseAndCancel(Sub(f) browser = New WeakReference(f, True))
                                   Dim collect As New Timer With {.Interval = 300}
                                   AddHandler collect.Tick, Sub()
                                                                collect.Stop()
                                                                GC.Collect()
                                                                GC.WaitForPendingFinalizers()
                                                                MyLoop.ExitThread()
                                                            End Sub
                                   collect.Start()
                               End Sub
        start.Start()
        ' In a message loop, as in the program; its own, so that its end closes no window.
        Application.Run(MyLoop)

        ' Collected; a finalizer that ran keeps the form it disposed reachable through a weak
        ' reference that tracks resurrection, until the next collection.
        Assert.False(dialog.IsAlive)
        Dim MyBrowser As Form = CType(browser.Target, Form)
        Assert.False(MyBrowser IsNot Nothing AndAlso MyBrowser.IsDisposed, "the folder browser's form was disposed by its finalizer")
    End Sub

    ''' <summary>
    ''' Shows the dialog as the export command does, clicks Browse..., cancels the folder browser
    ''' (handed to seen) and then the dialog; the dialog is held by nothing after.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function ShowBrowseAndCancel(ByVal seen As Action(Of Form)) As WeakReference
        Dim dialog As New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
        Dim cancelBrowser As New Timer With {.Interval = 300}
        AddHandler cancelBrowser.Tick, Sub()
                                           Dim browser As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal AndAlso f IsNot dialog)
                                           If browser Is Nothing Then Return
                                           cancelBrowser.Stop()
                                           seen(browser)
                                           browser.DialogResult = DialogResult.Cancel
                                       End Sub
        Dim browse As New Timer With {.Interval = 300}
        AddHandler browse.Tick, Sub()
                                    browse.Stop()
                                    cancelBrowser.Start()
                                    CType(dialog.Controls.Find("ButtonBrowse", True)(0), Button).PerformClick()
                                    CType(dialog.Controls.Find("ButtonCancel", True)(0), Button).PerformClick()
                                End Sub
        browse.Start()
        dialog.ShowDialog(mvarProgram.MainWindow)
        Return New WeakReference(dialog)
    End Function
End Class
